Public Class frmAppendTable
    ''' <summary>
    ''' Holds the in-memory Tmp_LV table that DataGrid1 shows and edits; this DataSet is never read
    ''' from or written to disk.
    ''' </summary>
    Dim ds_temp As New DataSet
    ''' <summary>
    ''' Loaded from XML_FieldsType on form load and written back by cmdSave_Click. Its FieldsType
    ''' table keeps one row per source table, read by position: table name, comma-joined field
    ''' names, comma-joined types, append flag, comma-joined unique-index fields.
    ''' </summary>
    Dim ds_fields As New DataSet("FS_FieldsType")
    Dim XML_FieldsType As String = RootDirectory & "\SetFiles\FieldsTypeAppend.xml"

    ''' <summary>
    ''' Used only to fill cmbDbTable; LoadCombo, LoadTableFields and cmdSave_Click each re-read
    ''' XML_Connection into a DataSet of their own.
    ''' </summary>
    Dim ds_connect As New DataSet("FSI_Connections")
    Dim XML_Connection As String = RootDirectory & "\SetFiles\FSI_Connection.xml"

    ''' <summary>
    ''' Order matters here. Setting SelectedIndex to 0 raises cmbDbTable_SelectedIndexChanged, which
    ''' already runs LoadCombo, so LoadCombo runs twice. CreateFieldsList must run before the user
    ''' picks a table, because DeleteInfoTemp and AddRow look up Tmp_LV by name. Any exception stops
    ''' the rest of the load and is shown as a message.
    ''' </summary>
    Private Sub frmFieldsType_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ds_connect.ReadXml(XML_Connection)
            ds_fields.ReadXml(XML_FieldsType)

            LoadComboDB()
            If cmbDbTable.Items.Count >= 1 Then
                cmbDbTable.SelectedIndex = 0
            End If
            LoadCombo()
            CreateFieldsList()
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds cmbTables from the OLE DB schema of the connection named in cmbDbTable, listing
    ''' only tables that can serve as sources.
    ''' </summary>
    Sub LoadCombo()

        Dim ds_Connections As New DataSet("FSI_Connection")
        ds_Connections.ReadXml(XML_Connection)

        Dim DT_conn As DataTable = ds_Connections.Tables("Connections")
        Dim Dat_Row_conn As DataRow
        Dat_Row_conn = DT_conn.NewRow

        Dim aux_ConnectionString As String
        For Each Dat_Row_conn In DT_conn.Rows
            ' Connections rows are read by position: 0 is the name shown in cmbDbTable and 1 the
            ' description shown in LblDesc. Column 2 is a flag: the text "False" means column 3 is
            ' used as the connection string as is, otherwise column 3 goes through Decript first.
            ' If several rows share the name, the last one wins.
            If Dat_Row_conn(0) = cmbDbTable.Text Then
                If Dat_Row_conn(2) = "False" Then
                    aux_ConnectionString = Dat_Row_conn(3)
                    LblDesc.Text = Dat_Row_conn(1)
                Else
                    aux_ConnectionString = Decript(Dat_Row_conn(3))
                    LblDesc.Text = Dat_Row_conn(1)
                End If
            End If
        Next

        Dim objConnectionOLD As New OleDb.OleDbConnection(aux_ConnectionString)

        Try
            objConnectionOLD.Open()
            ' With no restrictions the schema table lists every table and view; in its rows column
            ' 2 is TABLE_NAME and column 3 is TABLE_TYPE.
            Dim DT As DataTable = objConnectionOLD.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, Nothing)
            cmbTables.Items.Clear()
            For Each DR As DataRow In DT.Rows
                ' Skips names with the MSys prefix, temporary objects starting with "~", and any
                ' name containing "_APP", so append tables are never offered as sources.
                If Mid(DR(2), 1, 4) = "MSys" Then
                    'MSysAccessObjects, MSysAccessXML, MSysModules, MSysModules2, MSysObjects
                ElseIf Mid(DR(2), 1, 1) = "~" Then
                    ' ~TMPCLP120010435
                ElseIf InStr(DR(2), "_APP") Then
                    'do nothing
                Else
                    ' Also drops entries whose type contains SYSTEM, such as "SYSTEM TABLE"; UCase
                    ' makes the test case-insensitive.
                    If InStr(UCase(DR(3)), "SYSTEM") = 0 Then
                        cmbTables.Items.Add(DR(2))
                    End If
                End If
            Next
            objConnectionOLD.Close()

        Catch ex As Exception
            MsgBox(ex.Message)

        Finally

            objConnectionOLD.Close()

        End Try


    End Sub

   
    ''' <summary>
    ''' Fills Tmp_LV with one row per column of the table chosen in cmbTables. It proposes a type
    ''' from the column's .NET type and ticks the unique-index box for fields saved earlier. AddRow
    ''' only appends, so DeleteInfoTemp must empty Tmp_LV first.
    ''' </summary>
    Sub LoadTableFields()

        Dim ds_Connections As New DataSet("FSI_Connection")
        Dim DT_temp As DataTable = ds_temp.Tables("Tmp_LV")

        ds_Connections.ReadXml(XML_Connection)
        Dim DT_conn As DataTable = ds_Connections.Tables("Connections")
        Dim Dat_Row_conn As DataRow
        Dat_Row_conn = DT_conn.NewRow

        Dim DT_Fields As DataTable = ds_fields.Tables("FieldsType")
        Dim Dat_Row_Fields As DataRow
        Dat_Row_Fields = DT_conn.NewRow
        Dim aux_matriz As String
        'recover checks and unique index from XML file
        For Each Dat_Row_Fields In DT_Fields.Rows
            ' The saved row for this table restores the append checkbox and the comma list of
            ' unique fields. When no row matches, CheckAppend keeps its current state and
            ' aux_matriz stays Nothing.
            If Dat_Row_Fields(0) = cmbTables.Text Then
                CheckAppend.Checked = Dat_Row_Fields(3)
                aux_matriz = Dat_Row_Fields(4)
            End If
        Next
        ' The unique-field list is handed to Delim_Det; the loop below then reads DDet starting at
        ' index 1.
        Delim_Det(aux_matriz, ",")

        Dim aux_ConnectionString As String
        For Each Dat_Row_conn In DT_conn.Rows
            If Dat_Row_conn(0) = cmbDbTable.Text Then
                If Dat_Row_conn(2) = "False" Then
                    aux_ConnectionString = Dat_Row_conn(3)
                    LblDesc.Text = Dat_Row_conn(1)
                Else
                    aux_ConnectionString = Decript(Dat_Row_conn(3))
                    LblDesc.Text = Dat_Row_conn(1)
                End If
            End If
        Next

        Dim objConnectionOLD As New OleDb.OleDbConnection(aux_ConnectionString)
        Dim i As Integer
        Dim Table As DataTable
        Dim X As Integer
        Dim aux1 As String
        Dim aux2 As Boolean
        Dim TableName As String
        Dim StrSql As String
        Try
            objConnectionOLD.Open()
            TableName = cmbTables.Text

            Dim cmdBuilder As New OleDb.OleDbCommandBuilder
            ' QuoteIdentifier wraps the table name in the provider's quote characters, so names
            ' with spaces or reserved words still form a valid SELECT.
            StrSql = "SELECT * FROM " & cmdBuilder.QuoteIdentifier(TableName, objConnectionOLD)
            'getting the columns name of the table 
            Dim daTemp As New OleDb.OleDbDataAdapter(StrSql, objConnectionOLD)
            Dim dsTemp As New DataSet()
            ' FillSchema sets each column's DataType from the source, and the type mapping below
            ' depends on it.
            daTemp.FillSchema(dsTemp, SchemaType.Source, TableName)
            daTemp.Fill(dsTemp, TableName)
            Table = dsTemp.Tables(TableName)

            For i = 0 To Table.Columns.Count - 1
                aux1 = Table.Columns.Item(i).DataType.ToString

                ' Only four .NET types are mapped. Any other, e.g. System.Int16 or System.Double,
                ' is left as its full type name and must be edited in the grid before
                ' cmdSave_Click accepts it. Example: an Int32 column ID becomes "integer".
                If aux1 = "System.String" Then aux1 = "varchar"
                If aux1 = "System.Int32" Then aux1 = "integer"
                If aux1 = "System.Decimal" Then aux1 = "decimal"
                If aux1 = "System.DateTime" Then aux1 = "date"
                aux2 = False
                ' DDet(0) is never compared; a field is ticked when its name exactly equals any
                ' later entry.
                For X = 1 To UBound(DDet)
                    If DDet(X) = Table.Columns.Item(i).ToString Then aux2 = True
                Next
                AddRow(Table.Columns.Item(i).ToString, aux1, aux2)
            Next i
            Table = Nothing
            ' Binding to the DataSet with DataMember Tmp_LV makes grid edits land directly in the
            ' rows that cmdSave_Click reads.
            DataGrid1.DataSource = ds_temp
            DataGrid1.DataMember = "Tmp_LV"
            DataGrid1.Refresh()

            objConnectionOLD.Close()
            dsTemp.Clear()
            ds_Connections.Clear()
        Catch ex As Exception
            MsgBox(ex.Message)

        Finally

            objConnectionOLD.Close()
            ds_Connections.Clear()
        End Try
    End Sub


    ''' <summary>
    ''' Clearing before loading keeps the grid limited to the newly chosen table's columns.
    ''' </summary>
    Private Sub cmbTables_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTables.SelectedIndexChanged
        DeleteInfoTemp()
        LoadTableFields() 'fill datagrid1 with context of the tables selected on cmbTables

    End Sub

    ''' <summary>
    ''' Creates the three-column grid table. A second call would find a table named Tmp_LV already
    ''' in ds_temp, so adding it again fails and the error is only shown.
    ''' </summary>
    Sub CreateFieldsList()
        Dim DT As New DataTable("Tmp_LV")
        Try
            DT.Columns.Add("Field_Name", GetType(System.String))
            DT.Columns.Add("Field_Type", GetType(System.String))
            DT.Columns.Add("Unique_Index_Append_Table", GetType(System.Boolean))
            ds_temp.Tables.Add(DT)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Values go into Field_Name, Field_Type and the unique-index flag, in that order.
    ''' </summary>
    Sub AddRow(ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As Boolean)
        Dim dt As DataTable = ds_temp.Tables("Tmp_LV")
        Dim DR As DataRow
        DR = dt.NewRow
        Try
            DR("Field_Name") = Value1
            DR("Field_Type") = Value2
            DR("Unique_Index_Append_Table") = Value3
            dt.Rows.Add(DR)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Public Sub DeleteInfoTemp()
        Dim dt As DataTable = ds_temp.Tables("Tmp_LV")
        Dim i As Integer
        Dim dr As DataRow
        Try
            ' Rows added by AddRow are still in the Added state, so Delete removes them from the
            ' collection at once; walking from the last index down keeps the remaining indexes
            ' valid.
            For i = dt.Rows.Count - 1 To 0 Step -1
                dr = dt.Rows(i)
                dr.Delete()
            Next
            ' AcceptChanges removes any rows that were only marked Deleted, leaving Tmp_LV empty.
            ds_temp.AcceptChanges()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub frmAppendTable_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            ds_fields.Dispose()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Saves the grid into FieldsType for the selected table. When the append box is ticked, it
    ''' first checks the connection for an existing table named like the selection plus "_APP" and
    ''' lets the user cancel. It then validates types and unique flags, joins them into comma lists,
    ''' updates or adds the row, and rewrites XML_FieldsType.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim dt_Fields As DataTable = ds_fields.Tables("FieldsType")
        Dim Dat_Row_Fields As DataRow
        Dat_Row_Fields = dt_Fields.NewRow

        Dim DT_temp As DataTable = ds_temp.Tables("Tmp_LV")
        Dim Dat_Row_temp As DataRow
        Dat_Row_temp = DT_temp.NewRow

        Dim ds_conn As New DataSet("FSI_Connection")
        ds_conn.ReadXml(XML_Connection)
        Dim DT_conn As DataTable = ds_conn.Tables("Connections")
        Dim Dat_Row_conn As DataRow
        Dat_Row_conn = DT_conn.NewRow

        If CheckAppend.Checked Then
            Dim aux_ConnectionString As String
            For Each Dat_Row_conn In DT_conn.Rows
                If Dat_Row_conn(0) = cmbDbTable.Text Then
                    If Dat_Row_conn(2) = "False" Then
                        aux_ConnectionString = Dat_Row_conn(3)
                        LblDesc.Text = Dat_Row_conn(1)
                    Else
                        aux_ConnectionString = Decript(Dat_Row_conn(3))
                        LblDesc.Text = Dat_Row_conn(1)
                    End If
                End If
            Next
            Dim objConnectionOLD As New OleDb.OleDbConnection(aux_ConnectionString)

            Try
                objConnectionOLD.Open()
                Dim DT As DataTable = objConnectionOLD.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, Nothing)

                For Each DR As DataRow In DT.Rows
                    If InStr(DR(2), "_APP") Then
                        ' Example: selecting Orders matches only an existing Orders_APP. Choosing
                        ' No returns before anything is written.
                        If DR(2) = cmbTables.Text & "_APP" Then
                            If MsgBox("Warning! The append table already exists. If the fields types or the index fields are changed then data export into the append table might not work. " & _
                                "Please check the log file: < .\ZenneNor\log\Database_Create_Table_App.log> after you export the data into the append table." & _
                                " Do you want to save?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                Return '  no hace nada
                            End If
                        End If
                    End If
                Next
                objConnectionOLD.Close()
                MsgBox("The Append Table Properties have been saved ")
            Catch ex As Exception
                MsgBox(ex.Message)
            Finally
                objConnectionOLD.Close()
            End Try
        Else
            'do nothing: cmdsave new table whitout append table
        End If

        Try
            Dim aux_campos_new As String
            Dim aux_campos_dbType As String
            Dim aux_unique_Campos As String
            Dim aux_booleam As Boolean

            aux_booleam = False
            ' Types are lowercased in place in Tmp_LV, so the grid and the saved list both hold
            ' lowercase names. The first invalid type stops the save with a message naming the
            ' field.
            For Each Dat_Row_temp In DT_temp.Rows
                Dat_Row_temp(1) = LCase(Dat_Row_temp(1))
                If InStr(",varchar,integer,decimal,date,", "," & Trim(Dat_Row_temp(1)) & ",") = 0 Then
                    MsgBox("The type of field: " & Dat_Row_temp(0) & " must be varchar, integer, decimal, date")
                    Return
                End If
                If Dat_Row_temp(2) = True Then aux_booleam = True
            Next
            ' An append table needs at least one unique-index field; without the append box, the
            ' unique flags are optional.
            If CheckAppend.Checked = True And aux_booleam = False Then
                MsgBox("Error. Please check at least one field as unique index for append table")
                Return
            End If

            ' Example: rows (ID, integer, ticked) and (Name, varchar, unticked) give "ID,Name",
            ' "integer,varchar" and "ID" once the trailing commas are cut below.
            For Each Dat_Row_temp In DT_temp.Rows
                aux_campos_new = aux_campos_new & Trim(Dat_Row_temp(0)) & ","
                aux_campos_dbType = aux_campos_dbType & Trim(LCase(Dat_Row_temp(1))) & ","
                If Dat_Row_temp(2) = True Then
                    aux_unique_Campos = aux_unique_Campos & Trim(Dat_Row_temp(0)) & ","
                End If
            Next
            aux_campos_new = Mid(aux_campos_new, 1, Len(aux_campos_new) - 1)
            aux_campos_dbType = Mid(aux_campos_dbType, 1, Len(aux_campos_dbType) - 1)
            ' With no ticked fields, the unique list is saved as an empty string.
            If Len(aux_unique_Campos) > 0 Then
                aux_unique_Campos = Mid(aux_unique_Campos, 1, Len(aux_unique_Campos) - 1)
            Else
                aux_unique_Campos = ""
            End If
            Dim aux_bol As Boolean = False
            'modify tables
            For Each Dat_Row_Fields In dt_Fields.Rows
                ' Every FieldsType row with the same table name is overwritten; AddRowLV is called
                ' only when none matched.
                If Dat_Row_Fields(0) = cmbTables.Text Then
                    Dat_Row_Fields(1) = aux_campos_new
                    Dat_Row_Fields(2) = aux_campos_dbType
                    Dat_Row_Fields(3) = CheckAppend.Checked
                    Dat_Row_Fields(4) = aux_unique_Campos
                    aux_bol = True
                End If
            Next
            If aux_bol = False Then
                AddRowLV(cmbTables.Text, aux_campos_new, aux_campos_dbType, CheckAppend.Checked, aux_unique_Campos)
            End If

            ' AcceptChanges before WriteXml leaves no pending changes in ds_fields, and WriteXml
            ' replaces the whole settings file with the DataSet's current contents.
            ds_fields.AcceptChanges()
            ds_fields.WriteXml(XML_FieldsType)
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Values are set by position and must follow the FieldsType column order that cmdSave_Click
    ''' and LoadTableFields use.
    ''' </summary>
    Sub AddRowLV(ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String, ByVal Value4 As Boolean, ByVal Value5 As String)
        Dim dt As DataTable = ds_fields.Tables("FieldsType")
        Dim DR As DataRow
        DR = dt.NewRow
        Try
            DR(0) = Value1
            DR(1) = Value2
            DR(2) = Value3
            DR(3) = Value4
            DR(4) = Value5
            dt.Rows.Add(DR)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the name column of every connection in file order, so index 0, which the load selects,
    ''' is the first saved connection.
    ''' </summary>
    Sub LoadComboDB()
        Dim aux_Area As String
        Try
            Dim dt As DataTable = ds_connect.Tables("Connections")
            Dim Dat_Row As DataRow
            Dat_Row = dt.NewRow
            For Each Dat_Row In dt.Rows
                aux_Area = Dat_Row.Item(0)
                cmbDbTable.Items.Add(aux_Area)
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub cmbDbTable_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDbTable.SelectedIndexChanged
        LoadCombo()
        cmbTables.Text = ""
    End Sub

   
End Class
