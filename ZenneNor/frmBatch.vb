Public Class frmBatch
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Holds the saved batch lines in its BatchLines table, read from XML_BatchList on load.
    ''' Every line repeats its batch's header settings, so one batch is all the rows sharing the
    ''' same name in column 0.
    ''' </summary>
    Dim ds As DataSet = New DataSet("FS_BatchList")
    ''' <summary>
    ''' Working copy behind the grid. Its Tmp_LV table holds only the five per-line values of
    ''' the batch now shown, and Save copies these into BatchLines.
    ''' </summary>
    Dim ds_temp As DataSet = New DataSet
    ''' <summary>
    ''' Connection list read from XML_Connection. Column 0 of its Connections table is the name
    ''' offered in both database combos and checked on Save.
    ''' </summary>
    Private ds_connect As DataSet = New DataSet("FSI_Connections")
    Private XML_Connection As String = RootDirectory & "\SetFiles\FSI_Connection.xml"

    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Order matters here. Both XML files must be read and Tmp_LV must exist before the batch
    ''' combo is filled. Setting SelectedIndex raises SelectedIndexChanged, which loads the
    ''' first batch into Tmp_LV.
    ''' </summary>
    Private Sub frmListValues_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ds.ReadXml(XML_BatchList)
            ds_connect.ReadXml(XML_Connection)
            CreateListOfValueTable()
            LoadListCombo()
            ' SelectedIndex = 0 needs at least one batch name in the combo. When it throws,
            ' the Catch shows the error, and the grid width and connection combos are not set.
            cmbListVal.SelectedIndex = 0
            DataGrid1.PreferredColumnWidth = 1000
            LoadCombo()
        Catch excpt As Exception
            MsgBox(excpt.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the empty Tmp_LV table with the five string columns that AddRow fills and the
    ''' grid shows. It must run only once per ds_temp, because a DataSet refuses a second table
    ''' with the same name.
    ''' </summary>
    Public Sub CreateListOfValueTable()

        Dim Tmp_LV As New DataTable("Tmp_LV")

        Try

            ' String comparisons in this table's filters and sorts ignore case.
            Tmp_LV.CaseSensitive = False

            Dim column As DataColumn
            column = New DataColumn("BatchLineID", GetType(Integer))
            column.AutoIncrement = True
            column.AutoIncrementSeed = 1
            column.AllowDBNull = False
            column.Unique = True

            Tmp_LV.Columns.Add("Output_Type", GetType(String))
            Tmp_LV.Columns.Add("Input_File", GetType(String))
            Tmp_LV.Columns.Add("Setting_Used", GetType(String))
            Tmp_LV.Columns.Add("Output_Options", GetType(String))
            Tmp_LV.Columns.Add("Save_As_File", GetType(String))
            ds_temp.Tables.Add(Tmp_LV)

        Catch excpt As Exception
            MsgBox(excpt.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Copies every BatchLines row whose batch name equals the combo text into Tmp_LV and fills
    ''' the header controls from it. Header columns are read by position: 6 Input_Folder, 7
    ''' Output_Folder, 8 Settings_XML, 9 Archive_Folder, 10 Active_Batch, 11 Delete_Files, 12
    ''' Sequence, 13 DBOutput, 14 CreateTable, 15 DbRecord, 16 DbTable, 17 RunAsService. So the
    ''' XML's column order must match. Callers empty Tmp_LV first; otherwise the lines would be
    ''' appended a second time.
    ''' </summary>
    Public Sub LoadListVal()

        Dim LV_Loc As DataTable = ds_temp.Tables("Tmp_LV")
        Dim BatchLines As DataTable = ds.Tables("BatchLines")
        Dim dr As DataRow = BatchLines.NewRow

        Try
            Dim BatchLine As DataRow
            For Each BatchLine In BatchLines.Rows
                ' Each matching row overwrites the header controls, so with several lines the
                ' last row's values are the ones shown. A name with no rows leaves the
                ' controls as they were.
                If BatchLine(0) = cmbListVal.Text Then
                    AddRow(BatchLine(1), BatchLine(2), BatchLine(3), BatchLine(4), BatchLine(5))
                    txtInputFolder.Text = BatchLine(6)
                    txtOutputFolder.Text = BatchLine(7)
                    txtSettings.Text = BatchLine(8)
                    txtArchive.Text = BatchLine(9)
                    CheckActive.Checked = BatchLine(10)
                    CheckDelFiles.Checked = BatchLine(11)
                    txtSeq.Text = BatchLine(12)
                    CheckDBOutput.Checked = BatchLine(13)
                    CheckTable.Checked = BatchLine(14)
                    cmbDbOutput.Text = BatchLine(15)
                    cmbDbTable.Text = BatchLine(16)
                    CheckService.Checked = BatchLine(17)
                End If
            Next

        Catch excpt As Exception
            MsgBox(excpt.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Appends one grid line to Tmp_LV. The values stay only in memory until Save copies them
    ''' into BatchLines.
    ''' </summary>
    Public Sub AddRow(ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String, ByVal Value4 As String, ByVal Value5 As String)

        Dim LV_Loc As DataTable = ds_temp.Tables("Tmp_LV")
        Dim dr As DataRow = LV_Loc.NewRow
        Try

            dr("Output_Type") = Value1
            dr("Input_File") = Value2
            dr("Setting_Used") = Value3
            dr("Output_Options") = Value4
            dr("Save_As_File") = Value5
            LV_Loc.Rows.Add(dr)

        Catch excpt As Exception
            MsgBox(excpt.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Builds one BatchLines row from a grid line plus the current header controls, so every
    ''' line of a batch is stored with the header values on screen at Save time. Check boxes go
    ''' in as Boolean values, and the script writers later compare them with the text "True" or
    ''' "False".
    ''' </summary>
    Public Sub AddRowDS(ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String, ByVal Value4 As String, ByVal Value5 As String)

        Dim LV_Loc As DataTable = ds.Tables("BatchLines")
        Dim dr As DataRow = LV_Loc.NewRow
        Try

            dr("BatchName") = cmbListVal.Text
            dr("Output_Type") = Value1
            dr("Input_File") = Value2
            dr("Setting_Used") = Value3
            dr("Output_Options") = Value4
            dr("Save_As_File") = Value5
            dr("Input_Folder") = txtInputFolder.Text
            dr("Output_Folder") = txtOutputFolder.Text
            dr("Settings_XML") = txtSettings.Text
            dr("Archive_Folder") = txtArchive.Text
            dr("Active_Batch") = CheckActive.Checked
            dr("Delete_Files") = CheckDelFiles.Checked
            ' Sequence is stored as the raw text box text. The script writers convert it with
            ' CInt, so text that is not a whole number raises an exception there.
            dr("Sequence") = txtSeq.Text
            dr("DBOutput") = CheckDBOutput.Checked
            dr("CreateTable") = CheckTable.Checked
            dr("DbRecord") = cmbDbOutput.Text
            dr("DbTable") = cmbDbTable.Text
            dr("RunAsService") = CheckService.Checked
            LV_Loc.Rows.Add(dr)

        Catch excpt As Exception
            MsgBox(excpt.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Validates the header, replaces the batch's stored lines with the grid lines and writes
    ''' the XML. It then rewrites this batch's detail script and all master scripts from every
    ''' batch in BatchLines. A validation failure exits before anything is written. An exception
    ''' in the first Try is only shown, and the second Try still writes the scripts from
    ''' whatever BatchLines holds.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click

        Dim LV_Loc As DataTable = ds_temp.Tables("Tmp_LV")
        Dim BatchLines As DataTable = ds.Tables("BatchLines")
        Dim dr_temp As DataRow = LV_Loc.NewRow
        Dim dr As DataRow = BatchLines.NewRow
        Dim Connections As DataTable = ds_connect.Tables("Connections")
        Dim dr_connect As DataRow = Connections.NewRow

        Dim answer As MsgBoxResult
        Dim batch_exist As Boolean
        Dim i As Integer
        Dim BatchDetail As String
        Dim BatchMain As String
        Dim BatchDB As String
        Dim BatchTable As String
        Dim BatchService As String
        Dim BatchDesktop As String
        Dim Tmp_BatchName As String
        Dim BatchVal As Boolean

        Try

            Dim fso As New System.IO.FileInfo("ffff")
            Dim fsoD As New System.IO.DirectoryInfo("ffff")
            Dim fsoS As New System.IO.FileInfo("ffff")

            ' Input and output folders are both required and must already exist; the text is
            ' trimmed before the check.
            If Len(Trim(txtInputFolder.Text)) > 0 Then
                fsoD = New System.IO.DirectoryInfo(Trim(txtInputFolder.Text))
                If fsoD.Exists = False Then
                    MsgBox("Input Folder does not exist")
                    Exit Sub
                End If
            Else
                MsgBox("Input Folder does not exist")
                Exit Sub
            End If

            If Len(Trim(txtOutputFolder.Text)) > 0 Then
                fsoD = New System.IO.DirectoryInfo(Trim(txtOutputFolder.Text))
                If fsoD.Exists = False Then
                    MsgBox("Output Folder does not exist")
                    Exit Sub
                End If
            Else
                MsgBox("Output Folder does not exist")
                Exit Sub
            End If

            ' The settings path must be longer than three characters after trimming and must
            ' name an existing file. For example "a.x" is rejected without any lookup.
            If Len(Trim(txtSettings.Text)) > 3 Then
                fsoS = New System.IO.FileInfo(Trim(txtSettings.Text))
                If fsoS.Exists = False Then
                    MsgBox("Settings XML file does not exist")
                    Exit Sub
                End If
            Else
                MsgBox("Settings XML file does not exist")
                Exit Sub
            End If

            ' The archive folder is optional, but if it is given it must exist.
            If Len(Trim(txtArchive.Text)) > 0 Then
                fsoD = New System.IO.DirectoryInfo(Trim(txtArchive.Text))
                If fsoD.Exists = False Then
                    MsgBox("Archive Folder does not exist")
                    Exit Sub
                End If
            End If

            ' With Database Record Output checked, the combo text must equal the column 0 name
            ' of some connection row. Free text matching no connection stops the save.
            BatchVal = False
            If CheckDBOutput.Checked Then
                For Each Connection As DataRow In Connections.Rows
                    If cmbDbOutput.Text = Connection(0) Then
                        BatchVal = True
                    End If
                Next
            End If
            If BatchVal = False And CheckDBOutput.Checked Then
                MsgBox("Please select a Database Record Output Connection")
                Exit Sub
            End If

            BatchVal = False
            If CheckTable.Checked Then
                For Each Connection As DataRow In Connections.Rows
                    If cmbDbTable.Text = Connection(0) Then
                        BatchVal = True
                    End If
                Next
            End If
            If BatchVal = False And CheckTable.Checked Then
                MsgBox("Please select a Database Table Output Connection")
                Exit Sub
            End If

            ' A service batch must either delete or archive its input files. The save stops
            ' only when the archive text is empty, Delete is unchecked and Run As Service is
            ' checked.
            If txtArchive.Text = "" And CheckDelFiles.Checked = False AndAlso CheckService.Checked = True Then
                MsgBox("If the batch runs as a service then <Delete Input File> has to be checked or <Archive folder> must contain a folder path")
                Exit Sub
            End If

            ' Drops one trailing backslash so the scripts can append "\" plus a file name. For
            ' example "C:\In\" becomes "C:\In" and later "C:\In\a.txt". Only one character is
            ' removed.
            If Mid(txtInputFolder.Text, Len(txtInputFolder.Text), 1) = "\" Then
                txtInputFolder.Text = Mid(txtInputFolder.Text, 1, Len(txtInputFolder.Text) - 1)
            End If
            If Mid(txtOutputFolder.Text, Len(txtOutputFolder.Text), 1) = "\" Then
                txtOutputFolder.Text = Mid(txtOutputFolder.Text, 1, Len(txtOutputFolder.Text) - 1)
            End If

            ' An existing detail script means the batch was created before, so the user must
            ' confirm the update. Otherwise the creation message is shown before the data are
            ' actually saved.
            fso = New System.IO.FileInfo(RootDirectory & "\Batch\BatchDetail\" & cmbListVal.Text & ".bat")
            If fso.Exists Then
                answer = MsgBoxResult.No
                answer = MsgBox("The batch " & cmbListVal.Text & " exits. Do you want to update it ?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical)
                If answer = MsgBoxResult.No Then
                    Exit Sub
                End If
            Else
                MsgBox("The batch " & cmbListVal.Text & " has been created")
            End If

            ' Removes the batch's old rows, then re-adds one row per grid line. Lines removed
            ' from the grid therefore leave the XML, and edited header values reach every
            ' line.
            DeleteInfo()

            For Each dr_temp In LV_Loc.Rows
                Call AddRowDS(dr_temp(0), dr_temp(1), dr_temp(2), dr_temp(3), dr_temp(4))
            Next

            ' Rows are committed before WriteXml overwrites the whole batch list file.
            ds.AcceptChanges()
            ds.WriteXml(XML_BatchList)

            ' A new batch name typed into the combo is added to its list, so it can be chosen
            ' later without reopening the form.
            batch_exist = False
            For i = 0 To cmbListVal.Items.Count - 1
                If cmbListVal.Items(i) = cmbListVal.Text Then
                    batch_exist = True
                End If
            Next
            If Not batch_exist Then
                cmbListVal.Items.Add(cmbListVal.Text)
            End If

        Catch excpt As Exception
            MsgBox(excpt.ToString)
        End Try

        'Create Batch file

        Try

            ' There is one detail script per batch plus five shared scripts, all under
            ' RootDirectory\Batch. Each is opened in Output mode, so every Save rewrites it
            ' completely.
            BatchDetail = RootDirectory & "\Batch\BatchDetail\" & cmbListVal.Text & ".bat"
            BatchMain = RootDirectory & "\Batch\Main_Batch.bat"
            BatchDB = RootDirectory & "\Batch\DB_Batch.bat"
            BatchTable = RootDirectory & "\Batch\TABLE_Batch.bat"
            BatchService = RootDirectory & "\Batch\Batch_FS_Service.bat"
            BatchDesktop = RootDirectory & "\Batch\Desktop_Batch.bat"

            ' The detail script holds one SolmeVio.exe command per input file. Its quoted
            ' arguments are, in order: output type, input folder plus file, settings XML,
            ' output folder, setting used, output options, save-as name.
            FileOpen(5, BatchDetail, OpenMode.Output)
            PrintLine(5, "REM ZenneNor - Batch: " & cmbListVal.Text)
            PrintLine(5, "")

            Dim BatchLine As DataRow
            For Each BatchLine In BatchLines.Rows
                ' A line with no "*" in its input file gives exactly one command, whether or
                ' not that file exists yet.
                If (BatchLine(0) = cmbListVal.Text) And (InStr(BatchLine(2), "*") = 0) Then
                    Print(5, """" & RootDirectory & "\bin\SolmeVio.exe"" ")
                    Print(5, """" & BatchLine(1) & """ ")
                    Print(5, """" & BatchLine(6) & "\" & BatchLine(2) & """ ")
                    Print(5, """" & BatchLine(8) & """ ")
                    Print(5, """" & BatchLine(7) & """ ")
                    Print(5, """" & BatchLine(3) & """ ")
                    Print(5, """" & BatchLine(4) & """ ")
                    Print(5, """" & BatchLine(5) & """ ")
                    PrintLine(5, "")

                End If
                ' A wildcard pattern is expanded now with Dir, so the script names only files
                ' present at Save time. For example "*.txt" with a.txt and b.txt in the input
                ' folder gives two commands, and no match gives none.
                If (BatchLine(0) = cmbListVal.Text) And (InStr(BatchLine(2), "*") > 0) Then
                    Tmp_BatchName = BatchLine(6) & "\" & BatchLine(2)
                    Dim fileName As String
                    ' Dir returns only the file name, which is why the input folder is
                    ' prefixed again in the command. Dir() with no argument continues the same
                    ' search and returns "" when it is exhausted.
                    fileName = Dir(Tmp_BatchName)
                    Do Until fileName = ""
                        Print(5, """" & RootDirectory & "\bin\SolmeVio.exe"" ")
                        Print(5, """" & BatchLine(1) & """ ")
                        Print(5, """" & BatchLine(6) & "\" & fileName & """ ")
                        Print(5, """" & BatchLine(8) & """ ")
                        Print(5, """" & BatchLine(7) & """ ")
                        Print(5, """" & BatchLine(3) & """ ")
                        Print(5, """" & BatchLine(4) & """ ")
                        Print(5, """" & BatchLine(5) & """ ")
                        PrintLine(5, "")
                        fileName = Dir()
                    Loop
                End If
            Next

            FileClose(5)

            ' The main script runs every non-desktop batch in Sequence order. For each one it
            ' calls FS_CreateBatch.exe with the batch name and then that batch's detail
            ' script; it ends with Web_Files.bat.
            FileOpen(9, BatchMain, OpenMode.Output)
            PrintLine(9, "ECHO OFF")
            PrintLine(9, "")
            PrintLine(9, "REM ZenneNor - Create and execute a batch")
            PrintLine(9, "")
            PrintLine(9, "REM " & vbTab & "The commnad FS_CreateBatch creates a batch in .\ZenneNor\Batch\BatchDetail folder")
            PrintLine(9, "REM " & vbTab & "The Parameters for FS_CreateBatch command")
            PrintLine(9, "REM " & vbTab & "    Parameter1: Batch Name - the same as the batch created in ZenneNor - Tools\Generate Batch")
            PrintLine(9, "REM " & vbTab & "    Parameter2: Yes/No (optional parameter) - If it is yes then the files listed in the batch will be removed from input folder")
            PrintLine(9, "REM " & vbTab & "    Parameter3: Archive Folder (optional parameter) - the folder where the files listed in the batch will be moved")
            PrintLine(9, "")
            PrintLine(9, "REM     Examples:")
            PrintLine(9, "REM " & vbTab & "    CALL "".\bin\FS_CreateBatch.exe"" ""Batch_XML_01""")
            PrintLine(9, "REM " & vbTab & "    CALL "".\bin\FS_CreateBatch.exe""Batch_XML_01"""" yes"" - this command deletes the input file")
            PrintLine(9, "REM " & vbTab & "    CALL "".\bin\FS_CreateBatch.exe"" ""Batch_XML_01"" ""no"" C:\Program Files\Dorvitia Stream\ZenneNor\Deployment\TextReports\Archive"" - this command moves the input file to archive")
            PrintLine(9, "ECHO ON")
            PrintLine(9, "")
            ' The relative .\bin and .\Batch paths in this script resolve against RootDirectory,
            ' the folder the detail scripts' absolute paths are built from.
            PrintLine(9, "CALL cd """ & RootDirectory & """")

            ' The row count bounds the number of ordering passes. There can never be more
            ' distinct Sequence values than rows, so this many passes reach them all.
            Dim BatchNo As Integer = 0
            For Each BatchLine In BatchLines.Rows
                BatchNo = BatchNo + 1
            Next

            Dim tmpBatchName As String = ""
            Dim Val1 As Integer = -32000
            Dim Val2 As Integer
            ' Orders without sorting: each pass finds the smallest Sequence above the previous
            ' pass's value (Val1), then writes the rows with exactly that value. For Sequences
            ' 3, 1, 1, 2 the passes pick 1, 2, 3. The fourth pass finds nothing below 32000,
            ' so Val2 stays 32000 and the guard writes nothing. Sequences of 32000 or more, or
            ' -32000 or less, are never written.
            For i = 1 To BatchNo
                Val2 = 32000
                For Each BatchLine In BatchLines.Rows

                    If (CInt(BatchLine(12)) > Val1 And CInt(BatchLine(12)) < Val2) Then
                        Val2 = BatchLine(12)
                    End If
                Next
                For Each BatchLine In BatchLines.Rows
                    If (CInt(BatchLine(12)) = Val2 And Val2 < 32000) Then
                        ' tmpBatchName is set after every row, so a row is skipped when the
                        ' row just before it in table order has the same batch name. Save adds
                        ' a batch's lines together, so each batch is written once per pass.
                        If (tmpBatchName <> BatchLine(0)) Then
                            ' Batches whose name contains "DESKTOP", in any case, are left out
                            ' of the main script.
                            If InStr(UCase(BatchLine(0)), "DESKTOP") = 0 Then
                                PrintLine(9, "")
                                Print(9, "CALL "".\bin\FS_CreateBatch.exe"" """ & BatchLine(0) & """ ")
                                ' Delete Files wins over the archive folder: when checked,
                                ' "yes" is the second argument. Otherwise a non-empty archive
                                ' gives an empty second argument and the folder as third, as
                                ' in "" "C:\Arc". With neither, only the name is passed.
                                If BatchLine(11) = "True" Then
                                    Print(9, """yes"" ")
                                ElseIf BatchLine(9) <> "" Then
                                    Print(9, """"" " & """" & BatchLine(9) & """")
                                End If
                                PrintLine(9, "")
                                ' An inactive batch still gets its FS_CreateBatch line, but
                                ' the call to its detail script is written behind REM so it
                                ' does not run.
                                If BatchLine(10) = "True" Then
                                    Print(9, "CALL ")
                                Else
                                    Print(9, "REM CALL ")
                                End If
                                PrintLine(9, """.\Batch\BatchDetail\" & BatchLine(0) & ".bat""")
                            End If

                        End If
                    End If
                    tmpBatchName = BatchLine(0)
                Next
                Val1 = Val2
            Next

            PrintLine(9, "")
            PrintLine(9, "REM The batch Web_Files.bat creates or refreshes the web reporting structure of HTML files:")
            PrintLine(9, "")
            PrintLine(9, "CALL "".\Batch\Web_Files.bat""")

            FileClose(9)

            ' The database script lists, in the same Sequence order, only batches with
            ' DBOutput set. Here an inactive batch has both its FS_CreateBatchDB call and its
            ' DB_ script call written behind REM.
            FileOpen(11, BatchDB, OpenMode.Output)
            PrintLine(11, "ECHO OFF")
            PrintLine(11, "")
            PrintLine(11, "REM ZenneNor - Create and execute a batch")
            PrintLine(11, "ECHO ON")
            PrintLine(11, "")
            PrintLine(11, "CALL cd """ & RootDirectory & """")

            BatchNo = 0
            For Each BatchLine In BatchLines.Rows
                BatchNo = BatchNo + 1
            Next

            tmpBatchName = ""
            Val1 = -32000
            For i = 1 To BatchNo
                Val2 = 32000
                For Each BatchLine In BatchLines.Rows
                    If (CInt(BatchLine(12)) > Val1 And CInt(BatchLine(12)) < Val2) Then
                        Val2 = BatchLine(12)
                    End If
                Next
                For Each BatchLine In BatchLines.Rows
                    If (CInt(BatchLine(12)) = Val2 And Val2 < 32000) Then
                        If (tmpBatchName <> BatchLine(0)) And (BatchLine(13) = "True") Then
                            PrintLine(11, "")
                            If BatchLine(10) = "True" Then
                                Print(11, "CALL ")
                            Else
                                Print(11, "REM CALL ")
                            End If
                            Print(11, """.\bin\FS_CreateBatchDB.exe"" """ & BatchLine(0) & """ ")
                            If BatchLine(11) = "True" Then
                                Print(11, """yes"" ")
                            ElseIf BatchLine(9) <> "" Then
                                Print(11, """"" " & """" & BatchLine(9) & """")
                            End If
                            PrintLine(11, "")
                            If BatchLine(10) = "True" Then
                                Print(11, "CALL ")
                            Else
                                Print(11, "REM CALL ")
                            End If
                            PrintLine(11, """.\Batch\BatchDB\DB_" & BatchLine(0) & ".bat""")
                        End If
                    End If
                    tmpBatchName = BatchLine(0)
                Next
                Val1 = Val2
            Next

            PrintLine(11, "")
            FileClose(11)

            ' The table script repeats the same ordering for batches with CreateTable set. It
            ' calls FS_CreateBatchTB.exe and then the batch's TABLE_ script under
            ' Batch\BatchTB.
            FileOpen(12, BatchTable, OpenMode.Output)
            PrintLine(12, "ECHO OFF")
            PrintLine(12, "")
            PrintLine(12, "REM ZenneNor - Create and execute a batch")
            PrintLine(12, "ECHO ON")
            PrintLine(12, "")
            PrintLine(12, "CALL cd """ & RootDirectory & """")

            BatchNo = 0
            For Each BatchLine In BatchLines.Rows
                BatchNo = BatchNo + 1
            Next

            tmpBatchName = ""
            Val1 = -32000
            For i = 1 To BatchNo
                Val2 = 32000
                For Each BatchLine In BatchLines.Rows
                    If (CInt(BatchLine(12)) > Val1 And CInt(BatchLine(12)) < Val2) Then
                        Val2 = BatchLine(12)
                    End If
                Next
                For Each BatchLine In BatchLines.Rows
                    If (CInt(BatchLine(12)) = Val2 And Val2 < 32000) Then
                        If (tmpBatchName <> BatchLine(0)) And (BatchLine(14) = "True") Then
                            PrintLine(12, "")
                            If BatchLine(10) = "True" Then
                                Print(12, "CALL ")
                            Else
                                Print(12, "REM CALL ")
                            End If
                            Print(12, """.\bin\FS_CreateBatchTB.exe"" """ & BatchLine(0) & """ ")
                            If BatchLine(11) = "True" Then
                                Print(12, """yes"" ")
                            ElseIf BatchLine(9) <> "" Then
                                Print(12, """"" " & """" & BatchLine(9) & """")
                            End If
                            PrintLine(12, "")
                            If BatchLine(10) = "True" Then
                                Print(12, "CALL ")
                            Else
                                Print(12, "REM CALL ")
                            End If
                            PrintLine(12, """.\Batch\BatchTB\TABLE_" & BatchLine(0) & ".bat""")
                        End If
                    End If
                    tmpBatchName = BatchLine(0)
                Next
                Val1 = Val2
            Next

            PrintLine(12, "")
            FileClose(12)

            ' The service script first calls Custom_Service_batch.bat. It then calls, in
            ' Sequence order, each batch marked RunAsService, and ends with Web_Files.bat.
            FileOpen(7, BatchService, OpenMode.Output)
            PrintLine(7, "ECHO OFF")
            PrintLine(7, "")
            PrintLine(7, "REM ZenneNor - Service Batch")
            PrintLine(7, "ECHO ON")
            PrintLine(7, "")
            PrintLine(7, "CALL cd """ & RootDirectory & """")
            PrintLine(7, "")
            PrintLine(7, "REM Use this batch to run Custom FSI Batches:")
            PrintLine(7, "CALL "".\Batch\Custom_Service_batch.bat""")

            BatchNo = 0
            For Each BatchLine In BatchLines.Rows
                BatchNo = BatchNo + 1
            Next

            tmpBatchName = ""
            Val1 = -32000
            For i = 1 To BatchNo
                Val2 = 32000
                For Each BatchLine In BatchLines.Rows
                    If (CInt(BatchLine(12)) > Val1 And CInt(BatchLine(12)) < Val2) Then
                        Val2 = BatchLine(12)
                    End If
                Next
                For Each BatchLine In BatchLines.Rows
                    If (CInt(BatchLine(12)) = Val2 And Val2 < 32000) Then
                        If (tmpBatchName <> BatchLine(0)) And (BatchLine(17) = "True") Then
                            PrintLine(7, "")
                            If BatchLine(10) = "True" Then
                                Print(7, "CALL ")
                            Else
                                Print(7, "REM CALL ")
                            End If
                            ' The tool and script depend on the two database flags. Neither
                            ' gives FS_CreateBatch with the BatchDetail script, and DBOutput
                            ' alone gives FS_CreateBatchDB with DB_. CreateTable, with or
                            ' without DBOutput, gives FS_CreateBatchTB with TABLE_.
                            If BatchLine(13) = "False" And BatchLine(14) = "False" Then
                                Print(7, """.\bin\FS_CreateBatch.exe"" """ & BatchLine(0) & """ ")
                            End If
                            If BatchLine(13) = "True" And BatchLine(14) = "False" Then
                                Print(7, """.\bin\FS_CreateBatchDB.exe"" """ & BatchLine(0) & """ ")
                            End If
                            If BatchLine(13) = "False" And BatchLine(14) = "True" Then
                                Print(7, """.\bin\FS_CreateBatchTB.exe"" """ & BatchLine(0) & """ ")
                            End If
                            If BatchLine(13) = "True" And BatchLine(14) = "True" Then
                                Print(7, """.\bin\FS_CreateBatchTB.exe"" """ & BatchLine(0) & """ ")
                            End If
                            If BatchLine(11) = "True" Then
                                Print(7, """yes"" ")
                            ElseIf BatchLine(9) <> "" Then
                                Print(7, """"" " & """" & BatchLine(9) & """")
                            End If
                            PrintLine(7, "")
                            If BatchLine(10) = "True" Then
                                Print(7, "CALL ")
                            Else
                                Print(7, "REM CALL ")
                            End If
                            If BatchLine(13) = "False" And BatchLine(14) = "False" Then
                                PrintLine(7, """.\Batch\BatchDetail\" & BatchLine(0) & ".bat""")
                            End If
                            If BatchLine(13) = "True" And BatchLine(14) = "False" Then
                                PrintLine(7, """.\Batch\BatchDB\DB_" & BatchLine(0) & ".bat""")
                            End If
                            If BatchLine(13) = "False" And BatchLine(14) = "True" Then
                                PrintLine(7, """.\Batch\BatchTB\TABLE_" & BatchLine(0) & ".bat""")
                            End If
                            If BatchLine(13) = "True" And BatchLine(14) = "True" Then
                                PrintLine(7, """.\Batch\BatchTB\TABLE_" & BatchLine(0) & ".bat""")
                            End If

                        End If
                    End If
                    tmpBatchName = BatchLine(0)
                Next
                Val1 = Val2
            Next
            PrintLine(7, "")
            PrintLine(7, "REM The batch Web_Files.bat creates or refreshes the web reporting structure of HTML files:")
            PrintLine(7, "")
            PrintLine(7, "CALL "".\Batch\Web_Files.bat""")
            FileClose(7)

            ' The desktop script is fixed text that ignores the saved batches. It builds and
            ' runs the batch named Desktop_Detail.
            FileOpen(15, BatchDesktop, OpenMode.Output)
            PrintLine(15, "ECHO OFF")
            PrintLine(15, "REM ZenneNor - Desktop Batch")
            PrintLine(15, "ECHO ON")
            PrintLine(15, "")
            PrintLine(15, "CALL cd """ & RootDirectory & """")
            PrintLine(15, "")
            PrintLine(15, "CALL "".\bin\FS_CreateBatch_Desktop.exe"" ""Desktop_Detail"" ")
            PrintLine(15, "CALL "".\Batch\BatchDetail\Desktop_Detail.bat""")

            FileClose(15)

        Catch excpt As Exception
            FileClose(5, 9, 11, 12, 7, 15)
            MsgBox(excpt.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Removes every BatchLines row of the batch named in the combo and commits the removal.
    ''' The loop runs backwards, so removals never shift indexes still to be visited.
    ''' </summary>
    Public Sub DeleteInfo()

        Dim BatchLines As DataTable = ds.Tables("BatchLines")
        Try
            For i As Integer = BatchLines.Rows.Count - 1 To 0 Step -1
                If BatchLines.Rows(i)(0) = cmbListVal.Text Then
                    BatchLines.Rows(i).Delete()
                End If
            Next
            ds.AcceptChanges()

        Catch excpt As Exception
            MsgBox(excpt.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Empties Tmp_LV, and with it the bound grid. It is called before each reload so lines
    ''' from the previous batch are not kept.
    ''' </summary>
    Public Sub DeleteInfoTemp()

        Dim tempLV As DataTable = ds_temp.Tables("Tmp_LV")

        Try
            For i As Integer = tempLV.Rows.Count - 1 To 0 Step -1
                tempLV.Rows(i).Delete()

            Next
            ds_temp.AcceptChanges()

        Catch excpt As Exception
            MsgBox(excpt.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' After the user confirms, removes the batch's rows from BatchLines and rewrites the XML.
    ''' The batch's scripts on disk stay as they are, and the master scripts change only on the
    ''' next Save.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click

        Try
            Dim answer As MsgBoxResult
            answer = MsgBoxResult.No
            answer = MsgBox("Do you want to delete the batch " & cmbListVal.Text & " ?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical)
            If answer = MsgBoxResult.No Then
                Exit Sub
            End If

            DeleteInfo()
            DeleteInfoTemp()
            ' The combo list is rebuilt from the remaining rows so the deleted name disappears
            ' from it.
            cmbListVal.Items.Clear()
            LoadListCombo()
            DeleteInfo()
            DeleteInfoTemp()
            cmbListVal.Items.Clear()
            LoadListCombo()
            ' Clearing the text raises TextChanged, which empties the grid.
            cmbListVal.Text = ""

            ds.AcceptChanges()
            ds.WriteXml(XML_BatchList)

        Catch excpt As Exception
            MsgBox(excpt.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Fills the batch combo with the non-empty batch names in BatchLines, in row order. The
    ''' folder boxes are left showing the folders of the last name added.
    ''' </summary>
    Public Sub LoadListCombo()

        Dim BatchLines As DataTable
        Dim flag1 As Boolean
        Dim i, j As Integer
        Dim bl() As String

        ReDim bl(0)

        BatchLines = ds.Tables("BatchLines")

        Try

            For i = 0 To BatchLines.Rows.Count - 1
                flag1 = False
                For j = 1 To UBound(bl)
                    If BatchLines.Rows(i).Item(0) = bl(j) Then
                        flag1 = True
                    End If
                Next

                If Not flag1 And (BatchLines.Rows(i).Item(0) <> "") Then
                    ReDim Preserve bl(UBound(bl) + 1)
                    bl(UBound(bl)) = BatchLines.Rows(i).Item(0)
                    ' After the inner loop, j is one past the old upper bound, which equals
                    ' the new upper bound, so bl(j) is the name just stored. For example, for
                    ' the first name the loop runs from 1 to 0, leaves j = 1, and bl(1) is
                    ' added.
                    cmbListVal.Items.Add(bl(j))
                    txtInputFolder.Text = BatchLines.Rows(i).Item(6)
                    txtOutputFolder.Text = BatchLines.Rows(i).Item(7)
                End If
            Next

        Catch excpt As Exception
            MsgBox(excpt.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Choosing a batch from the list reloads the grid and header controls from its saved
    ''' lines. Any unsaved grid edits are discarded.
    ''' </summary>
    Private Sub cmbListVal_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbListVal.SelectedIndexChanged
        Try
            DeleteInfoTemp()
            LoadListVal()
            ' Rebinding after the reload makes the grid show Tmp_LV.
            DataGrid1.DataSource = ds_temp
            DataGrid1.DataMember = "Tmp_LV"

        Catch excpt As Exception
            MsgBox(excpt.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Reloads on every change to the text, so the grid shows saved lines only while the text
    ''' equals an existing batch name. Unsaved lines are dropped on each change.
    ''' </summary>
    Private Sub cmbListVal_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbListVal.TextChanged
        Try
            DeleteInfoTemp()
            LoadListVal()
            DataGrid1.DataSource = ds_temp
            DataGrid1.DataMember = "Tmp_LV"

        Catch excpt As Exception
            MsgBox(excpt.ToString)
        End Try
    End Sub
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Empties the in-memory batch list when the form closes. The XML on disk is changed only
    ''' by Save and Delete.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        ds.Clear()
    End Sub
    ''' <summary>
    ''' Checks the line values and appends them to the grid; nothing reaches disk until Save.
    ''' </summary>
    Private Sub cmdAddLine_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddLine.Click

        Dim LV_Loc As DataTable = ds_temp.Tables("Tmp_LV")
        Dim BatchLines As DataTable = ds.Tables("BatchLines")
        Dim dr_temp As DataRow = BatchLines.NewRow

        Try

            ' The output type must be exactly one of the six names the combo offers.
            If cmbOutputType.Text <> "XML" And cmbOutputType.Text <> "XMLDTD" And _
            cmbOutputType.Text <> "XMLXSL" And cmbOutputType.Text <> "CSV" _
            And cmbOutputType.Text <> "DATASET" And cmbOutputType.Text <> "PDF" Then
                MsgBox("Error. Please select Output Type")
                Exit Sub
            End If

            ' Output options may be blank or one of Extend, Save_As and Input_File.
            If Trim(cmbOutputOptions.Text) <> "" And cmbOutputOptions.Text <> "Extend" _
            And cmbOutputOptions.Text <> "Save_As" And cmbOutputOptions.Text <> "Input_File" Then
                MsgBox("Error. Please select Output Options")
                Exit Sub
            End If
            ' A save-as name is accepted only with the Save_As option, while Save_As with an
            ' empty name is allowed.
            If Trim(txtSaveAs.Text) <> "" And cmbOutputOptions.Text <> "Save_As" Then
                MsgBox("Error. If you like to save the output as <Save As File> then Output Options must be <Save_As>")
                Exit Sub
            End If

            Call AddRow(cmbOutputType.Text, Trim(txtInputFile.Text), Trim(txtSettingUsed.Text), _
            cmbOutputOptions.Text, Trim(txtSaveAs.Text))

            DataGrid1.Refresh()

        Catch excpt As Exception
            MsgBox(excpt.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Adds each connection name to both database combos. These are the only names Save accepts
    ''' when the matching check box is ticked.
    ''' </summary>
    Public Sub LoadCombo()

        Dim DataArray As String
        Dim dr_connect As DataRow
        Dim Connections As DataTable

        Try
            Connections = ds_connect.Tables("Connections")
            dr_connect = Connections.NewRow
            For Each dr_connect In Connections.Rows
                DataArray = dr_connect(0)
                cmbDbOutput.Items.Add(DataArray)
                cmbDbTable.Items.Add(DataArray)
            Next
        Catch e As Exception
            MsgBox(e.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Disposes the three datasets when the form closes.
    ''' </summary>
    Private Sub frmBatch_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ds.Dispose()
        ds_connect.Dispose()
        ds_temp.Dispose()
    End Sub

End Class
