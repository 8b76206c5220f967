Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Partial Public Class frmDbTableFldTypes

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Holds the single table FS_Table_Row (Field_Name, Field_Type, Unique_Index) that DataGrid1 is
    ''' bound to; AddRow fills it, the saved-file merge overwrites its types, and cmdSave_Click
    ''' reads it back after the user edits the grid.
    ''' </summary>
    Dim ds_fstable As New DataSet("FS_TableFieldsType") 'dataset to save the information into the table
    ''' <summary>
    ''' Holds the five-column FS_Table_Row table that cmdSave_Click rebuilds and writes to the
    ''' per-table XML file; its column order is what LoadTableFields relies on when it reads saved
    ''' values by position.
    ''' </summary>
    Dim ds_savetable As New DataSet("FS_TableFieldsType") 'dataset to save the information into the table
    Dim ds_connect As New DataSet("FSI_Connections") 'dataset to save the information into the table
    ''' <summary>
    ''' Path of the saved connections file that the Load handler, LoadCombo and LoadTableFields all
    ''' read; RootDirectory must already be set when the form is constructed, because this field is
    ''' initialised then.
    ''' </summary>
    Dim XML_Connection As String = RootDirectory & "\SetFiles\FSI_Connection.xml" 'folder to save the info
    'name of the table whose fields are currently loaded in the grid
    Dim LoadedTableName As String = ""

    ''' <summary>
    ''' Order matters: ds_connect must be read before LoadComboDB uses it, and CreateFieldsList must
    ''' create the FS_Table_Row tables before any table is picked, because AddRow, SaveAddRow and
    ''' DeleteInfoTemp look them up by name. Any failure stops the remaining steps and shows one
    ''' message.
    ''' </summary>
    Private Sub frmFieldsType_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ds_connect.ReadXml(XML_Connection)
            LoadComboDB()
            ' Setting the index from -1 to 0 raises cmbDbTable_SelectedIndexChanged, which already
            ' runs LoadCombo for the first connection in file order.
            If cmbDbTable.Items.Count >= 1 Then
                cmbDbTable.SelectedIndex = 0
            End If
            LoadCombo()
            CreateFieldsList()
            ' Mono's DataGrid ends its list's edit when it loses the focus and throws when it has no
            ' list, so the grid is bound to the still empty field list from the start.
            DataGrid1.DataSource = ds_fstable
            DataGrid1.DataMember = "FS_Table_Row"
            CheckAppend.Checked = False 'set checkbox of append to false
            CheckAppendOnly.Checked = False 'set checkbox of append to false
        Catch ex As Exception
            MsgBox("FieldsType_Load: " & ex.Message)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Finds the connection whose name matches the chosen entry in cmbDbTable, shows its
    ''' description, opens it and lists its tables and views in cmbTables. Connection errors are
    ''' reported and leave cmbTables empty.
    ''' </summary>
    Public Sub LoadCombo()

        Dim con As OleDbConnection 'connection 
        Dim str_connect As String 'connection string
        Dim ds As New DataSet("FSI_Connection") 'dataset to read the XML
        Dim tb As DataTable 'datatable to read the information into the xml
        Dim row As DataRow 'row of the xml table

        ds.ReadXml(XML_Connection) 'read the dataset and verify if the xml file exist
        tb = ds.Tables("Connections") 'verify the information into the xml table

        row = tb.NewRow 'select a new row to verify several items

        ' Connections rows are read by position: 0 is the name shown in cmbDbTable, 1 the
        ' description, 2 a flag whose text "False" means column 3 is used as the connection string
        ' directly; any other value sends column 3 through Decript first. If several rows share a
        ' name, the last one wins.
        For Each row In tb.Rows
            If row(0) = cmbDbTable.Text Then
                If row(2) = "False" Then
                    str_connect = CStr(row(3))
                    LblDesc.Text = CStr(row(1))
                Else
                    str_connect = Decript(CStr(row(3)))
                    LblDesc.Text = CStr(row(1))
                End If
            End If
        Next 'end the item into FSI_Connection XML file

        con = New OleDbConnection(str_connect) 'connect to FSI_Connection Database as the XML file
        Try
            con.Open() 'open the database connection
            ' The Tables schema rowset has TABLE_NAME in column 2; passing Nothing as restrictions
            ' returns every table type, views included.
            Dim dt As DataTable = con.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, Nothing) 'information about the connection
            cmbTables.Items.Clear() 'Clean source combobox
            For Each row In dt.Rows 'Load all rows within the database file given into the combobox of tables or views

                ' Names starting with "MSys" and names containing "APP" are hidden. InStr compares
                ' case-sensitively under the default binary compare, so "Orders_APP" is skipped
                ' but "Orders_app" is listed.
                If Not Mid(CStr(row(2)), 1, 4) = "MSys" And InStr(CStr(row(2)), "APP") = 0 Then
                    cmbTables.Items.Add(row(2))
                End If

            Next
            con.Close()

        Catch ex As Exception
            cmbTables.Items.Clear()
            MsgBox("LoadCombo: " & ex.Message)
        Finally
            con.Close() 'close connection
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the field grid for the table chosen in cmbTables: it reads column types from the
    ''' database, maps them to the five allowed type names, then overlays any types, unique flags
    ''' and append options saved earlier for that table. The caller must empty FS_Table_Row first,
    ''' as cmbTables_SelectedIndexChanged does, or rows accumulate.
    ''' </summary>
    Public Sub LoadTableFields()


        Dim conn As OleDbConnection
        Dim str_connect As String 'connection string
        Dim ds As New DataSet("FSI_Connection") 'dataset to read the XML
        ' tb_temp is the grid's own table, so the merge further down edits the rows the user sees.
        Dim tb_temp As DataTable = ds_fstable.Tables("FS_Table_Row") 'datatable to read the information into the xml
        Dim row_temp As DataRow = tb_temp.NewRow ' add a new row to the xml table
        Dim tb As DataTable 'datatable to read the information into the xml
        Dim row As DataRow 'row of the xml table

        ds.ReadXml(XML_Connection) 'read the dataset and verify if the xml file exist
        tb = ds.Tables("Connections") 'verify the information into the xml table
        row = tb.NewRow ' add a new row to the xml table

        For Each row In tb.Rows
            If row(0) = cmbDbTable.Text Then
                If row(2) = "False" Then
                    str_connect = CStr(row(3))
                    LblDesc.Text = CStr(row(1))
                Else
                    str_connect = Decript(CStr(row(3)))
                    LblDesc.Text = CStr(row(1))
                End If
            End If
        Next 'end the item into FSI_Connection XML file

        conn = New OleDbConnection(str_connect) 'connect to FSI_Connection Database as the XML file
        Try
            conn.Open()

            '//////////////// work something
            Dim TableName As String = cmbTables.Text
            Dim Fieldlength As String
            Dim Fieldtype As String
            Dim icolumn As Integer

            'only tables listed from the database schema are queried
            If Not cmbTables.Items.Contains(TableName) Then
                ' Exit Sub inside Try still runs the Finally block, so the connection is closed.
                Exit Sub
            End If

            Dim SelectSQL As String = "SELECT * FROM [" & TableName & "]"

            Dim oDAdapt As New OleDbDataAdapter(SelectSQL, conn)

            Dim oDSet As New DataSet

            ' FillSchema gives the DataTable its columns with their provider types even when the
            ' table holds no rows.
            oDAdapt.FillSchema(oDSet, SchemaType.Source, TableName)

            oDAdapt.Fill(oDSet, TableName)

            Dim OTable As DataTable = oDSet.Tables(TableName)


            For icolumn = 0 To OTable.Columns.Count - 1

                Fieldtype = OTable.Columns(icolumn).DataType.ToString
                ' Only these .NET types keep a distinct name; every other type falls back to
                ' "String". For example, an Int16 or Boolean column is listed as String, while
                ' both Int32 and Int64 become Integer.
                Select Case Fieldtype
                    Case "System.String"
                        Fieldtype = "String"
                    Case "System.Int64"
                        Fieldtype = "Integer"
                    Case "System.Int32"
                        Fieldtype = "Integer"
                    Case "System.DateTime"
                        Fieldtype = "Date"
                    Case "System.Decimal"
                        Fieldtype = "Decimal"
                    Case "System.Double"
                        Fieldtype = "Double"
                    Case Else
                        Fieldtype = "String"
                End Select

                ' Every column starts with Unique_Index False; a saved file can change that in the
                ' merge below.
                AddRow(OTable.Columns(icolumn).ToString, Fieldtype, False)

            Next

            '///////////////// change if exist file

            OTable = Nothing
            Dim myfile As String = "ffff"
            Dim FileInf As New System.IO.FileInfo(myfile)

            ' Same path that cmdSave_Click writes, so a save is picked up the next time this table
            ' is loaded.
            Dim XMLTableType As String = RootDirectory & "\DataType\TableType\" & TableName & ".xml"

            Dim MyDataSet As New DataSet("DataSet_Type")

            FileInf = New IO.FileInfo(XMLTableType)
            If FileInf.Exists Then
                MyDataSet.ReadXml(XMLTableType)
            End If

            Dim tbtype As New DataTable("DataSetFile")
            Dim drowT As DataRow
            Dim ckAppend As String = "no"
            Dim ckAppendOnly As String = "no"

            ' Saved rows are matched by Field_Name in column 0 and their type and unique flag in
            ' columns 1 and 2 replace the defaults; columns in the file that no longer exist in
            ' the table are ignored. The append options come from the last matching saved row;
            ' cmdSave_Click writes the same options on every row.
            If FileInf.Exists Then
                'save information into the XML 
                For Each drowT In tb_temp.Rows 'verify into the table if the value was into the grid, if yes write X into file
                    For Each tbtype In MyDataSet.Tables
                        For Each row In tbtype.Rows
                            If drowT("Field_Name") = row(0) Then
                                drowT("Field_Type") = row(1)
                                drowT("Unique_Index") = row(2)
                                ckAppend = row("CreateAppTable")
                                ckAppendOnly = row("CreateAppTableOnly")
                            End If
                        Next
                    Next
                Next

            End If

            '////////////

            CheckAppend.Checked = False 'set checkbox of append to false
            CheckAppendOnly.Checked = False 'set checkbox of append to false

            ' ckAppend and ckAppendOnly start as "no", so a table without a saved file, or one
            ' where no field matches, shows both boxes cleared.
            If ckAppend = "yes" Then
                CheckAppend.Checked = True
            Else
                CheckAppend.Checked = False 'set checkbox of append to false
            End If

            If ckAppendOnly = "yes" Then
                CheckAppendOnly.Checked = True
            Else
                CheckAppendOnly.Checked = False 'set checkbox of append to false
            End If
            ' Binding to the dataset with DataMember set lets grid edits go straight into
            ' FS_Table_Row, where cmdSave_Click reads them.
            DataGrid1.DataSource = ds_fstable
            DataGrid1.DataMember = "FS_Table_Row"
            DataGrid1.Refresh()
            LoadedTableName = TableName
            conn.Close()
            oDSet.Clear()
            ds.Clear()

            '//////////////

        Catch ex As Exception
            MsgBox("LoadTableFields: " & ex.Message)
        Finally
            ' Close may be called on an already closed connection without error, so closing here
            ' and in the Try block is harmless.
            conn.Close()
            ds.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Clearing the grid rows first keeps fields from the previously chosen table from staying in
    ''' the list.
    ''' </summary>
    Private Sub cmbTables_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTables.SelectedIndexChanged

        LoadedTableName = ""
        DeleteInfoTemp()
        LoadTableFields()
    End Sub

    ''' <summary>
    ''' Creates the grid table and the save table with matching names and first three columns. It
    ''' must run only once, because a second table with the same name cannot be added to a dataset,
    ''' and that error ends up in the message box.
    ''' </summary>
    Public Sub CreateFieldsList()

        Dim datatable As New DataTable("FS_Table_Row") 'create a new data table
        Dim datatable2 As New DataTable("FS_Table_Row") 'create a new data table

        Try

            datatable.Columns.Add("Field_Name", GetType(System.String)) 'create a new column
            datatable.Columns.Add("Field_Type", GetType(System.String)) 'create a new column
            datatable.Columns.Add("Unique_Index", GetType(System.Boolean)) 'create a new column
            ds_fstable.Tables.Add(datatable) 'add the table

            datatable2.Columns.Add("Field_Name", GetType(System.String)) 'create a new column
            datatable2.Columns.Add("Field_Type", GetType(System.String)) 'create a new column
            datatable2.Columns.Add("Unique_Index", GetType(System.Boolean)) 'create a new column
            datatable2.Columns.Add("CreateAppTable", GetType(System.String))
            datatable2.Columns.Add("CreateAppTableOnly", GetType(System.String))

            ds_savetable.Tables.Add(datatable2) 'add the table
        Catch ex As Exception
            MsgBox("CreateFieldsList: " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' The third argument is typed String, so the Boolean False passed by LoadTableFields arrives
    ''' as its text form before it is stored in the Boolean Unique_Index column.
    ''' </summary>
    Public Sub AddRow(ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String)

        Dim table As DataTable = ds_fstable.Tables("FS_Table_Row")
        Dim drow As DataRow = table.NewRow

        Try
            drow("Field_Name") = Value1
            drow("Field_Type") = Value2
            drow("Unique_Index") = Value3
            table.Rows.Add(drow)

        Catch ex As Exception
            MsgBox("AddRow: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Argument order differs from column order: Value3 and Value4 are the two append options, and
    ''' Value5 is the unique flag.
    ''' </summary>
    Public Sub SaveAddRow(ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String, ByVal Value4 As String, ByVal Value5 As String)

        Dim table As DataTable = ds_savetable.Tables("FS_Table_Row")
        Dim drow As DataRow = table.NewRow

        Try
            drow("Field_Name") = Value1
            drow("Field_Type") = Value2
            drow("Unique_Index") = Value5
            drow("CreateAppTable") = Value3
            drow("CreateAppTableOnly") = Value4
            table.Rows.Add(drow)

        Catch ex As Exception
            MsgBox("SaveAddRow: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Empties the grid table before another table's fields are loaded.
    ''' </summary>
    Public Sub DeleteInfoTemp()
        Dim table As DataTable = ds_fstable.Tables("FS_Table_Row")
        Dim i As Integer

        Try

            ' Walking backwards keeps the remaining indexes valid, because deleting a row that has
            ' not been accepted yet removes it from the collection at once.
            For i = table.Rows.Count - 1 To 0 Step -1
                table.Rows(i).Delete()
            Next
            ' Commits the deletes, so rows that had been accepted earlier are also removed and not
            ' just marked as deleted.
            ds_fstable.AcceptChanges()

        Catch ex As Exception
            MsgBox("DeleteInfoTemp: " & ex.ToString)
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub frmDbTableFldTypes_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            ds_fstable.Dispose()
            ds_savetable.Dispose()
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Checks every grid type first, then rebuilds the save table from the grid and writes it to
    ''' the per-table XML file, replacing any earlier file for that table.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click

        'define datatables for the fields that will be use in the datagrid
        Dim datatable As DataTable = ds_fstable.Tables("FS_Table_Row")
        Dim datarow As DataRow = datatable.NewRow ' add a new row to the datatable


        Dim datatablesave As DataTable = ds_savetable.Tables("FS_Table_Row")
        Dim datarowsave As DataRow = datatablesave.NewRow ' add a new row to the datatable

        'get the name of the table into a variable
        If LoadedTableName = "" Then
            MsgBox("Select a table before saving")
            Exit Sub
        End If
        Dim Filesave As String = RootDirectory & "\DataType\TableType\" & LoadedTableName & ".xml"

        Try


            ' Known type names are first rewritten to their canonical spelling, so " integer "
            ' becomes "Integer". A type not found in the allowed list stops the save before
            ' anything is written, but earlier rows stay normalised in the grid.
            For Each datarow In datatable.Rows 'verify into the table if the value was into the grid, if yes write X into file


                If LCase(Trim(datarow(1))) = "string" Then datarow(1) = "String"
                If LCase(Trim(datarow(1))) = "integer" Then datarow(1) = "Integer"
                If LCase(Trim(datarow(1))) = "decimal" Then datarow(1) = "Decimal"
                If LCase(Trim(datarow(1))) = "double" Then datarow(1) = "Double"
                If LCase(Trim(datarow(1))) = "date" Then datarow(1) = "Date"

                If InStr(",string,integer,decimal,date,double,", "," & LCase(Trim(datarow(1))) & ",") = 0 Then
                    MsgBox("The type of field: " & datarow(0) & " must be String, Integer, Decimal, Date, Double")
                    Exit Sub
                End If

            Next

            'start from an empty save table so earlier saves are not written again
            datatablesave.Rows.Clear()

            For Each datarow In datatable.Rows

                Dim ckAppend As String = ""
                Dim ckAppendOnly As String = ""

                ' Both checkbox states are repeated on every saved row as "yes" or "no", which is
                ' how LoadTableFields reads them back from whichever row matches.
                If CheckAppend.Checked Then
                    ckAppend = "yes"
                Else
                    ckAppend = "no"
                End If

                If CheckAppendOnly.Checked Then
                    ckAppendOnly = "yes"
                Else
                    ckAppendOnly = "no"
                End If

                SaveAddRow(CStr(datarow("Field_Name")), CStr(datarow("Field_Type")), ckAppend, ckAppendOnly, CStr(datarow("Unique_Index")))

            Next

            ds_savetable.AcceptChanges()
            ' The dataset name becomes the root element and each row an FS_Table_Row element; the
            ' file is written into the DataType\TableType folder under RootDirectory.
            ds_savetable.WriteXml(Filesave)

            MsgBox("The Table fields types have been saved")

        Catch ex As Exception
            MsgBox("Save: " & ex.Message)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Fills cmbDbTable with the first column of each Connections row in file order; it depends on
    ''' the Load handler having read ds_connect before this call.
    ''' </summary>
    Public Sub LoadComboDB()

        Dim strfilename As String
        Dim row_temp As DataRow 'row of the xml table
        Dim datatable_temp As DataTable 'datatable to read the information into the xml

        Try
            datatable_temp = ds_connect.Tables("Connections")
            row_temp = datatable_temp.NewRow ' add a new row to the xml table

            For Each row_temp In datatable_temp.Rows 'data into the table "Connections".xml"
                strfilename = row_temp(0)
                cmbDbTable.Items.Add(strfilename)
            Next 'end the item into FSI_Connection XML file
        Catch ex As Exception
            MsgBox("LoadComboDB: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Choosing another connection reloads its table list and clears the chosen table text; the
    ''' grid keeps its rows until another table is picked.
    ''' </summary>
    Private Sub cmbDbTable_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDbTable.SelectedIndexChanged
        LoadCombo()
        cmbTables.Text = ""
    End Sub


End Class
