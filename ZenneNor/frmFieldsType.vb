Public Class frmFieldsType
    ''' <summary>
    ''' Holds the in-memory Tmp_LV table, created by CreateFieldsList, that backs the grid and is
    ''' read back by the save button.
    ''' </summary>
    Dim ds_temp As New DataSet
    ''' <summary>
    ''' Loaded from FieldsType.xml when the form loads and written back whole on save; it must
    ''' contain a FieldsType table with table name, field list and type list in columns 0, 1 and 2.
    ''' </summary>
    Dim ds_fields As New DataSet("FS_FieldsType")
    Dim XML_FieldsType As String = RootDirectory & "\SetFiles\FieldsType.xml"
    ''' <summary>
    ''' Used only to fill the connection list; LoadCombo and LoadTableFields re-read
    ''' FSI_Connection.xml into their own DataSets.
    ''' </summary>
    Dim ds_connect As New DataSet("FSI_Connections")
    Dim XML_Connection As String = RootDirectory & "\SetFiles\FSI_Connection.xml"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub frmFieldsType_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ds_connect.ReadXml(XML_Connection)
            ds_fields.ReadXml(XML_FieldsType)

            LoadComboDB()
            ' Setting the index raises cmbDbTable_SelectedIndexChanged, which already runs
            ' LoadCombo once before the explicit call below.
            If cmbDbTable.Items.Count >= 1 Then
                cmbDbTable.SelectedIndex = 0
            End If
            Call LoadCombo()
            ' Tmp_LV has to exist before a table is picked, because DeleteInfoTemp and AddRow both
            ' look it up by name.
            Call CreateFieldsList()
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Finds the connection whose name matches cmbDbTable, shows its description and lists the
    ''' tables of that database in cmbTables.
    ''' </summary>
    Public Sub LoadCombo()
        Dim ds_dsn As New DataSet("FSI_Connection")
        Dim ConnectionDb As OleDb.OleDbConnection
        ds_dsn.ReadXml(XML_Connection)
        Dim tablaC As DataTable = ds_dsn.Tables("Connections")
        Dim rowC As DataRow = tablaC.NewRow
        Dim ConnectionString As String

        ' Column 0 is the connection name; column 3 is used as it stands when column 2 is the
        ' string False and goes through Decript otherwise. If several rows share a name, the last
        ' one wins.
        For Each rowC In tablaC.Rows
            If rowC.Item(0) = (cmbDbTable.Text) Then
                If rowC.Item(2) = "False" Then
                    ConnectionString = rowC.Item(3)
                    LblDesc.Text = rowC.Item(1)
                Else
                    ConnectionString = Decript(rowC.Item(3))
                    LblDesc.Text = rowC.Item(1)
                End If
            End If
        Next

        ConnectionDb = New OleDb.OleDbConnection(ConnectionString)

        Dim oTable As DataTable
        Dim row As DataRow

        Try
            ConnectionDb.Open()
            ' In the OleDb tables schema, column 2 is TABLE_NAME; rows whose name starts with MSys
            ' are left out of the list.
            oTable = ConnectionDb.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, Nothing)
            cmbTables.Items.Clear()

            For Each row In oTable.Rows
                If Mid(row.Item(2), 1, 4) <> "MSys" Then
                    cmbTables.Items.Add(row(2))
                End If
            Next
            ConnectionDb.Close()

        Catch ex As Exception
            cmbTables.Items.Clear()
            MsgBox(ex.Message)
        Finally
            ConnectionDb.Close()

        End Try
    End Sub

    ''' <summary>
    ''' Reads the chosen table's columns and fills Tmp_LV with one row per column: the column name
    ''' and a simple type.
    ''' </summary>
    Public Sub LoadTableFields()
        Dim ds_dsn As New DataSet("FSI_Connection")
        Dim tablaLV As DataTable = ds_temp.Tables("Tmp_LV")
        Dim ConnectionDb As OleDb.OleDbConnection
        ds_dsn.ReadXml(XML_Connection)
        Dim tablaC As DataTable = ds_dsn.Tables("Connections")
        Dim rowC As DataRow = tablaC.NewRow
        Dim i As Integer
        Dim ConnectionString As String

        For Each rowC In tablaC.Rows
            If rowC.Item(0) = (cmbDbTable.Text) Then
                If rowC.Item(2) = "False" Then
                    ConnectionString = rowC.Item(3)
                    LblDesc.Text = rowC.Item(1)
                Else
                    ConnectionString = Decript(rowC.Item(3))
                    LblDesc.Text = rowC.Item(1)
                End If
            End If
        Next
        ConnectionDb = New OleDb.OleDbConnection(ConnectionString)

        Try
            ConnectionDb.Open()
            Dim tableToGet As String = cmbTables.Text
            ' Only names already in the list are queried, so typed text that matches no table
            ' returns here without touching the grid; Finally still closes the connection.
            If Not cmbTables.Items.Contains(tableToGet) Then
                Exit Sub
            End If

            Dim cmdText As String = "SELECT * FROM [" & tableToGet & "]"
            Dim da As New OleDb.OleDbDataAdapter(cmdText, ConnectionDb)
            Dim ds As New DataSet
            'fill the table schema
            da.FillSchema(ds, SchemaType.Source, tableToGet)
            'fill the table data 
            da.Fill(ds, tableToGet)
            ' FillSchema supplies the column types even when the table has no rows.
            Dim dt As DataTable = ds.Tables(tableToGet)

            Dim dataType As String
            ' Only String, Int32, Decimal and DateTime are mapped; any other type keeps its full
            ' .NET name, e.g. a Boolean column shows System.Boolean, and the save refuses it until
            ' the user types an allowed type.
            For i = 0 To dt.Columns.Count - 1
                dataType = dt.Columns(i).DataType.ToString()
                If dataType = "System.String" Then
                    dataType = "varchar"
                End If
                If dataType = "System.Int32" Then
                    dataType = "integer"
                End If
                If dataType = "System.Decimal" Then
                    dataType = "decimal"
                End If
                If dataType = "System.DateTime" Then
                    dataType = "date"
                End If
                Call AddRow(dt.Columns(i).ToString, dataType)
            Next i
            dt = Nothing
            ' The grid edits Tmp_LV rows directly, so the save button reads the user's changes
            ' from the same table.
            DataGrid1.DataSource = ds_temp
            DataGrid1.DataMember = "Tmp_LV"
            DataGrid1.Refresh()
            ConnectionDb.Close()
            ds.Clear()
            ds_dsn.Clear()

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ConnectionDb.Close()
            ds_dsn.Clear()

        End Try
    End Sub

    Private Sub cmbTables_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTables.SelectedIndexChanged
        ' The old rows are removed first; without this, the columns of each table picked would
        ' pile up in the grid.
        Call DeleteInfoTemp()
        Call LoadTableFields()
    End Sub
    Public Sub CreateFieldsList()
        Dim tablaTS As New DataTable("Tmp_LV")

        Try
            tablaTS.Columns.Add("Field_Name", GetType(String))
            tablaTS.Columns.Add("Field_Type", GetType(String))
            ds_temp.Tables.Add(tablaTS)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Public Sub AddRow(ByVal Value1 As String, ByVal Value2 As String)
        Dim tablaTS As DataTable = ds_temp.Tables("Tmp_LV")
        Dim rowTS As DataRow = tablaTS.NewRow
        Try
            rowTS("Field_Name") = Value1
            rowTS("Field_Type") = Value2

            tablaTS.Rows.Add(rowTS)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Walks backwards because deleting a newly added row takes it out of the collection, which
    ''' would shift later indexes.
    ''' </summary>
    Public Sub DeleteInfoTemp()
        Dim tablaLV As DataTable = ds_temp.Tables("Tmp_LV")
        Try
            Dim i As Integer
            For i = tablaLV.Rows.Count - 1 To 0 Step -1
                tablaLV.Rows(i).Delete()
            Next
            ' Rows that had been accepted are only marked Deleted by Delete; AcceptChanges removes
            ' them for good.
            ds_temp.AcceptChanges()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub frmFieldsType_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            ds_fields.Dispose()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Writes the grid's types for the selected table into FieldsType.xml, replacing that table's
    ''' entry or adding a new one.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim tablaLV As DataTable = ds_fields.Tables("FieldsType")
        Dim rowLV As DataRow = tablaLV.NewRow
        Dim tablaTS As DataTable = ds_temp.Tables("Tmp_LV")
        Dim rowTS As DataRow = tablaTS.NewRow
        Dim Fields As String
        Dim Types As String
        Dim AddFieldsType, ExistingRegistry As Boolean
        Try

            ' Every row is checked before anything is built, so one bad type stops the whole save
            ' and leaves the file untouched. Lowercasing is written back into the row and shows in
            ' the grid.
            For Each rowTS In tablaTS.Rows
                rowTS(1) = LCase(rowTS(1))
                ' InStr returns 0 when the trimmed type is not a whole entry of the comma list.
                If (InStr(",varchar,integer,decimal,date,", "," & Trim(rowTS(1)) & ",")) = 0 Then
                    MsgBox("The type of field: " & rowTS(0) & " must be varchar, integer, decimal, date")
                    Exit Sub
                End If
            Next

            ' Builds two parallel lists in grid order, e.g. ID integer and Total decimal give
            ' ID,Total and integer,decimal.
            For Each rowTS In tablaTS.Rows
                Fields = Fields & Trim(rowTS(0)) & ","
                Types = Types & Trim(LCase(rowTS(1))) & ","
            Next

            ' Drops the trailing comma. With an empty grid the length is -1, Mid raises, and the
            ' handler shows the message without saving.
            Fields = Mid(Fields, 1, Len(Fields) - 1)
            Types = Mid(Types, 1, Len(Types) - 1)

            ExistingRegistry = False

            ' Every stored row whose column 0 equals the table name gets the new lists.
            For Each rowLV In tablaLV.Rows
                If rowLV.Item(0) = (cmbTables.Text) Then
                    rowLV.Item(1) = Fields
                    rowLV.Item(2) = Types
                    ExistingRegistry = True
                End If
            Next

            If Not ExistingRegistry Then
                Call AddRowLV(cmbTables.Text, Fields, Types)
            End If

            ' WriteXml writes all rows of ds_fields, so every other table's saved entry is kept in
            ' the file.
            ds_fields.AcceptChanges()
            ds_fields.WriteXml(XML_FieldsType)

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Fills the FieldsType columns by position: table name, field list, type list.
    ''' </summary>
    Public Sub AddRowLV(ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String)
        Dim tablaLV As DataTable = ds_fields.Tables("FieldsType")
        Dim rowLV As DataRow = tablaLV.NewRow
        Try
            rowLV(0) = Value1
            rowLV(1) = Value2
            rowLV(2) = Value3
            tablaLV.Rows.Add(rowLV)

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Adds each connection name from column 0 without clearing the list first, so it relies on
    ''' being called once, from Load.
    ''' </summary>
    Public Sub LoadComboDB()
        Dim NameConnection As String
        Try
            Dim tabla_connect As DataTable = ds_connect.Tables("Connections")
            Dim row_connect As DataRow
            row_connect = tabla_connect.NewRow
            For Each row_connect In tabla_connect.Rows
                NameConnection = row_connect(0)
                cmbDbTable.Items.Add(NameConnection)
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the table list for the new connection and blanks the table text; the grid keeps its
    ''' rows until another table is picked.
    ''' </summary>
    Private Sub cmbDbTable_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDbTable.SelectedIndexChanged

        Call LoadCombo()
        cmbTables.Text = ""
    End Sub
End Class
