Imports Microsoft.Win32
Imports System.Environment
Imports System.Data
Imports System.Xml
Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Reflection
Imports System.Runtime.InteropServices

Partial Module Module1

    ''' <summary>
    ''' Runs one conversion from start to finish. It checks the arguments and applies the run guards
    ''' (lock marker, file still growing, file in use, process count). It then reads the
    ''' certified-report list, finds the settings block whose title matches the report and calls the
    ''' output builders. Last come Input_File renaming, Save_As, Crystal export, logging, temp-file
    ''' cleanup and the fate of the input file. go_on is the single gate: once a step sets it False,
    ''' all later conversion and input-file steps are skipped, but logging and cleanup still run.
    ''' </summary>
    Sub Main(ByVal CmdArgs() As String)
        ''Parameters
        '''''''''''
        ' args(0)    Output type:         xml or xmldtd or xmlxsl or csv or dataset or pdf or excel or word
        ' args(1)    Input file:          path\file
        ' args(2)    Settings file:       path\file
        ' args(3)    Output folder:       Output path
        ' args(4)    SelectSet:           Specify "Select Setting" (empty string or name)
        ' args(5)    Extend               Extend or Input_File or Save_As (optional)
        ' args(6)    Saves As             Name_of_File (optional)
        ' args(7)    Input File:          DelInput or MoveInput (optional)
        ' args(8)    Move Files to:       Path (a dir) - optional

        Call Set_Paths()
        ' Edition and registration checks. A client edition or an invalid copy ends the run before
        ' any input file is touched, and a register note is appended when logging is on. Any
        ' exception in this block is swallowed and the run carries on.
        Try
            Call Expire_Date()
            Call FSI_Version()
            If VersionFSI = "FSIClient" Or VersionFSI = "StdClient" Then Exit Sub

            ' Logging is on only when the GenerateLog setting is exactly the lowercase text yes.
            ' GenerateLog guards every log write below, yet the per-run temp log on channel 10 is
            ' still created and deleted on every run.
            Dim StGen As String = GetFSISetting("GenerateLog")
            GenerateLog = False
            If StGen = "yes" Then GenerateLog = True

            If Not ValidCopy Then
                If GenerateLog Then
                    ' Channel 12 is the shared handle for one-off log appends. Each use opens,
                    ' writes and closes it at once, so it is never left open between steps and any
                    ' Catch block can reuse it.
                    FileOpen(12, LogRuntimeMain, OpenMode.Append, OpenAccess.ReadWrite)
                    PrintLine(12, "FSI - " & Now)
                    PrintLine(12, "Please register Dorvitia Stream Integration")
                    FileClose(12)
                End If
                Exit Sub
            End If
        Catch excSyst As Exception
        End Try
        Call Run_Conversion(CmdArgs)
    End Sub

    ''' <summary>
    ''' The root folder of the programs and the log and settings files built under it; Main sets
    ''' them before the checks, which read the settings.
    ''' </summary>
    Sub Set_Paths()
        ' Prog_folder first gets a number and is then overwritten with the path GetFolderPath
        ' returns for that special-folder value. Every log, settings and temp path below is built
        ' under RootDirectory from it.
        Prog_folder = 38
        Prog_folder = System.Environment.GetFolderPath(Prog_folder)
        RootDirectory = Prog_folder & "\Dorvitia Stream\Dorvitia Stream Integration"

        LogRuntimeMain = RootDirectory & "\Log\FSI_Runtime.log"
        ' Builds a per-run number for temp and warning file names from the clock and Rnd. Example:
        ' millisecond 499, minute 9, second 29 and Rnd 0.5 give Int(500 × 10 × 30 × 1.5) = 225000.
        ' Every factor is at least 1, so the result is never zero.
        RndVal = Int((Now.Millisecond + 1) * (Now.Minute + 1) * (Now.Second + 1) * (Rnd() + 1))
        ' The runtime log, LogTemp and tmp_filex all take this run's RndVal.
        LogRuntime = RootDirectory & "\Log\Temp_Runtime_logfile" & RndVal
        FSI_Parameters = RootDirectory & "\SetFiles\FSI_Parameters.xml"
    End Sub

    ''' <summary>
    ''' What Main runs once the edition and registration checks have passed: the argument checks,
    ''' the run guards, the conversion, logging and the fate of the input file.
    ''' </summary>
    Sub Run_Conversion(ByVal CmdArgs() As String)
        Dim i As Short
        Dim idx As Integer
        Dim x As Integer
        ' Holds the first 50 lines of the working copy in slots 1 to 50, and slot 0 is never
        ' filled. Settings rows index it directly by line number, and the warning page reuses
        ' slots 1 to 40 as its sample.
        Dim s1line(50) As String
        Dim ST1() As SelSt
        Dim MyDSTTitle As SelSt
        Dim TitlePivot As String
        Dim ddd As String
        Dim MyInput As String
        Dim MySet As String
        Dim MySAVEAS As String
        Dim MyDelInput As String
        Dim MyMoveInput As String
        Dim go_on As Boolean
        Dim RunFileDel As Boolean
        Dim KeepInput As Boolean

        Dim tPivot As Boolean
        Dim RepStart As String
        Dim ExistOut As Boolean

        ' Timestamp suffix from year down to millisecond, each unpadded part preceded by an
        ' underscore. It is cleared before conversion unless argument 6 is Extend.
        FileExtend = "_" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute & "_" & Now.Second & "_" & Now.Millisecond

        ReDim ListOfValues(0)
        XML_ListOfValues = RootDirectory & "\SetFiles\ListOfValues.xml"
        Dim tmp_filex As String
        ' The input is converted from this private copy, so ReadUnix, ExtendFile and AddBlankLines
        ' can rewrite it without touching the original. The copy is deleted at the end when
        ' ExistOut shows it was made.
        tmp_filex = RootDirectory & "\InputFiles\tmp_filex1" & RndVal

        LogFile = RootDirectory & "\Log\ZenneNor.log"
        LogFileBatch = RootDirectory & "\Log\FSI_Batch.log"
        Dim tmp_path_xmlcert As String
        tmp_path_xmlcert = RootDirectory & "\SetFiles\Certified_Reports.xml"

        LogTemp = RootDirectory & "\Log\Temp_logfile" & RndVal


        ' Channel 10 stays open for the whole run as the per-run log. Near the end the handle is
        ' closed and reopened for reading, and its contents are appended to the main and batch
        ' logs.
        FileOpen(10, LogTemp, OpenMode.Output)

        ExistOut = False

        ''Check Number of arguments
        Try
            Call Expire_Date()
            ' Between 4 and 9 arguments are accepted. go_on is only set True inside this branch,
            ' so with any other count it keeps its default False and nothing is converted; the run
            ' only prints the console message and sets the log text.
            If CmdArgs.Length >= 4 And CmdArgs.Length <= 9 Then

                If Not TrialCopy Then
                    If GenerateLog Then
                        PrintLine(10, "Dorvitia Stream Integration - login: " & Now.ToString("dd/MM/yyyy") & " " & Now.ToString("HH:mm:ss"))
                        PrintLine(10, "    Dorvitia Stream Integration - Registered Version")

                    End If
                Else
                    If GenerateLog Then
                        PrintLine(10, "Dorvitia Stream Integration - login: " & Now.ToString("dd/MM/yyyy") & " " & Now.ToString("HH:mm:ss"))
                        PrintLine(10, "    Dorvitia Stream Integration - Trial Version")

                    End If

                End If

                ' Every FileInfo and DirectoryInfo starts on the relative name ffff. Each is
                ' rebuilt from its argument only when that argument is long enough, so a too-short
                ' argument is tested as ffff in the current directory and normally fails its
                ' Exists check.
                Dim argu1 As String = "ffff"
                Dim exist1, exist2, exist3, runexist As FileInfo
                Dim dir1, dir2, dir3, dir4, existfold As DirectoryInfo
                exist3 = New System.IO.FileInfo(CmdArgs(0))
                exist1 = New System.IO.FileInfo(argu1)
                exist2 = New System.IO.FileInfo(argu1)
                dir1 = New System.IO.DirectoryInfo(argu1)
                dir2 = New System.IO.DirectoryInfo(argu1)
                dir3 = New System.IO.DirectoryInfo(argu1)
                dir4 = New System.IO.DirectoryInfo(argu1)
                existfold = New System.IO.DirectoryInfo(argu1)
                set_exist = True
                ' FileInfo.ToString returns the text it was built from, so the output-type test
                ' below compares the raw argument. XML, XMLDTD, XMLXSL, CSV and DATASET must be
                ' uppercase, while PDF, EXCEL and WORD are accepted in any case. filetype is only
                ' set when the test passes.
                go_on = True
                'check 1 - output type
                If (exist3.ToString = "XML") Or (exist3.ToString = "XMLDTD") Or (exist3.ToString = "XMLXSL") Or _
                (exist3.ToString = "CSV") Or (exist3.ToString = "DATASET") Or (UCase(exist3.ToString) = "PDF") Or (UCase(exist3.ToString) = "EXCEL") Or (UCase(exist3.ToString) = "WORD") Then
                    Console.WriteLine("Output Type:   " & CmdArgs(0))
                    Log_output_type = CmdArgs(0).ToString
                    filetype = CmdArgs(0)
                Else
                    Console.WriteLine("The output type must be: XML, XMLDTD, XMLXSL, CSV, DATASET, PDF, EXCEL, WORD")
                    Log_output_type = "Error.The output type must be: XML, XMLDTD, XMLXSL, CSV, DATASET, PDF, EXCEL, WORD"
                    go_on = False
                End If
                'check 2 - input file
                If Len(CmdArgs(1).ToString) > 3 Then exist1 = New System.IO.FileInfo(CmdArgs(1))
                If exist1.Exists Then
                    Console.WriteLine("Input File:    " & CmdArgs(1))
                    Log_input_file = CmdArgs(1).ToString
                    MyInput = CmdArgs(1)
                    ' filex points every later read at the copy. ExistOut records that the copy
                    ' exists, which is the only condition for deleting it at the end.
                    FileCopy(MyInput, tmp_filex)
                    filex = tmp_filex
                    ExistOut = True
                Else
                    Console.WriteLine("Can not find Input File - " & CmdArgs(1).ToString)
                    Log_input_file = "Error.Can not find Input File - " & CmdArgs(1).ToString
                    go_on = False
                End If
                If exist1.Exists Then
                    ' runfile is the input name after the last backslash. A Running_ marker with
                    ' that name in InputFiles acts as a per-name lock: if one exists and was
                    ' written 60 minutes ago or less, another process is taken to be converting
                    ' it. This run then stops, and RunFileDel keeps the input from being deleted
                    ' later. Example: a marker written 45 minutes ago gives 45, not over 60, so
                    ' the run stops; at 61 minutes the marker is treated as stale and rewritten.
                    runfile = Mid(MyInput, InStrRev(MyInput, "\", , CompareMethod.Binary) + 1)
                    runshow = RootDirectory & "\InputFiles\Running_" & runfile
                    runexist = New FileInfo(runshow)
                    RunFileDel = False
                    ' Names containing Dir_Files_List skip the lock test and always fall to the
                    ' Else branch, which creates or overwrites the marker.
                    If runexist.Exists And InStr(runfile, "Dir_Files_List", CompareMethod.Binary) = 0 Then
                        If DateDiff(DateInterval.Minute, runexist.LastWriteTime, Now) > 60 Then
                            Kill(runshow)
                            FileOpen(3, runshow, OpenMode.Output)
                            Print(3, "Created: " & Now)
                            FileClose(3)
                        Else
                            go_on = False
                            RunFileDel = True

                            If GenerateLog Then
                                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                                PrintLine(12, Now())
                                PrintLine(12, "Error. Another SolmeVio process is transforming the file " & runfile)
                                FileClose(12)
                            End If
                        End If
                    Else
                        FileOpen(3, runshow, OpenMode.Output)
                        Print(3, "Created: " & Now)
                        FileClose(3)


                    End If
                End If

                'check 3 - settings file
                If Len(CmdArgs(2).ToString) > 3 Then exist2 = New System.IO.FileInfo(CmdArgs(2))
                ' Only existence is checked here. The file is parsed as a DataSet later inside the
                ' conversion Try, so an unreadable settings file surfaces there as a logged
                ' exception.
                If exist2.Exists Then
                    Console.WriteLine("Settings File: " & CmdArgs(2) & " " & If(CmdArgs.Length >= 5, CmdArgs(4), ""))
                    Log_settings_file = CmdArgs(2).ToString
                    MySet = CmdArgs(2)

                Else
                    Console.WriteLine("Can not find Settings file - " & CmdArgs(2).ToString)
                    Log_settings_file = "Error.Can not find Settings file - " & CmdArgs(2).ToString
                    go_on = False
                End If
                'check 4 - output mandatory
                If Len(CmdArgs(3).ToString) >= 3 Then
                    dir1 = New System.IO.DirectoryInfo(CmdArgs(3))
                    dir2 = New System.IO.DirectoryInfo(CmdArgs(3) & "\PDF")
                    dir3 = New System.IO.DirectoryInfo(CmdArgs(3) & "\EXCEL")
                    dir4 = New System.IO.DirectoryInfo(CmdArgs(3) & "\WORD")
                End If
                If dir1.Exists Then
                    Console.WriteLine("Output Folder: " & CmdArgs(3))
                    Log_output_folder = CmdArgs(3).ToString

                    FSOutput = CmdArgs(3)
                    If Mid(FSOutput, Len(FSOutput)) = "\" Then FSOutput = Mid(FSOutput, 1, Len(FSOutput) - 1)
                    If dir2.Exists And UCase(filetype) = "PDF" Then
                        FSOutput = FSOutput & "\PDF"
                    End If
                    If dir3.Exists And UCase(filetype) = "EXCEL" Then
                        FSOutput = FSOutput & "\EXCEL"
                    End If
                    If dir4.Exists And UCase(filetype) = "WORD" Then
                        FSOutput = FSOutput & "\WORD"
                    End If
                Else
                    Console.WriteLine("Can not find Output Directory - " & CmdArgs(3))
                    Log_output_folder = "Error.Can not find Output Directory - " & CmdArgs(3).ToString
                    go_on = False
                End If
                '
                'check 5 - Select Set
                If CmdArgs.Length >= 5 Then
                    ' An empty or missing select set means the report is matched against every
                    ' Title row. A non-empty one limits matching to rows whose column 1 equals it.
                    fSelectSet = CmdArgs(4).ToString
                End If


                fExtend = False
                fInput_File = False
                fSave_As = False

                ' Argument 6 is compared exactly, so at most one of Extend, Input_File and Save_As
                ' is set. Any other text leaves all three False.
                If CmdArgs.Length >= 6 Then
                    If CmdArgs(5).ToString = "Extend" Then fExtend = True
                    If CmdArgs(5).ToString = "Input_File" Then fInput_File = True
                    If CmdArgs(5).ToString = "Save_As" Then fSave_As = True
                End If
                If CmdArgs.Length >= 7 Then
                    If fSave_As Then
                        If CmdArgs(6).ToString <> "" Then
                            MySAVEAS = CmdArgs(6)
                            ' The Save_As name keeps its base and gets .xml for all XML-based
                            ' outputs or .csv for CSV, then is placed in FSOutput. Example:
                            ' Monthly.txt with XML becomes FSOutput\Monthly.xml, and a name
                            ' without a dot just gets the extension added.
                            If UCase(filetype) = "PDF" Or UCase(filetype) = "XML" Or UCase(filetype) = "XMLDTD" Or _
                                UCase(filetype) = "XMLXSL" Or UCase(filetype) = "DATASET" Or UCase(filetype) = "EXCEL" Or UCase(filetype) = "WORD" Then
                                If InStrRev(MySAVEAS, ".") > 0 Then
                                    MySAVEAS = Mid(MySAVEAS, 1, InStrRev(MySAVEAS, ".") - 1) & ".xml"
                                Else
                                    MySAVEAS = MySAVEAS & ".xml"
                                End If
                            End If
                            If filetype = "CSV" Then
                                If InStrRev(MySAVEAS, ".") > 0 Then
                                    MySAVEAS = Mid(MySAVEAS, 1, InStrRev(MySAVEAS, ".") - 1) & ".csv"
                                Else
                                    MySAVEAS = MySAVEAS & ".csv"
                                End If
                            End If
                            MySAVEAS = FSOutput & "\" & MySAVEAS
                        End If
                    End If
                End If
                ' DelInput and MoveInput share MyDelInput, so only one can be chosen. Argument 9
                ' is read only for MoveInput and kept only when that folder exists, with any
                ' trailing backslash removed; otherwise MyMoveInput stays empty.
                If CmdArgs.Length >= 8 Then
                    If CmdArgs(7).ToString <> "" Then
                        If CmdArgs(7).ToString = "DelInput" Then MyDelInput = "DelInput"
                        If CmdArgs(7).ToString = "MoveInput" Then MyDelInput = "MoveInput"
                    End If
                End If
                If CmdArgs.Length >= 9 Then
                    If MyDelInput = "MoveInput" Then
                        If Len(CmdArgs(8).ToString) >= 2 Then existfold = New System.IO.DirectoryInfo(CmdArgs(8))
                        If existfold.Exists Then
                            If Mid(CmdArgs(8).ToString, Len(CmdArgs(8).ToString)) = "\" Then
                                MyMoveInput = Mid(CmdArgs(8).ToString, 1, Len(CmdArgs(8).ToString) - 1)
                            Else
                                MyMoveInput = CmdArgs(8).ToString
                            End If
                        End If
                    End If
                End If
            Else
                Console.WriteLine("Wrong number of arguments")
                Log_output_type = "    Wrong number of arguments"
            End If

        Catch excSyst As Exception

            ' An exception while reading the arguments is logged. go_on keeps the value it had
            ' reached, so checks already passed may still let the run continue.
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Main - Arguments2")
                PrintLine(12, Now)
                PrintLine(12, excSyst.Message)
                FileClose(12)
            End If
        End Try

        Try
            Dim tcrHT As String
            ' When the Real_Time setting is yes in any case, a recently written input is treated
            ' as possibly still being written. Files under 100 bytes are skipped outright. If the
            ' last write is within 10 minutes either side of now, a counting loop serves as a
            ' delay and the write time is read again; a later write time means the file changed
            ' meanwhile, so the run stops. Exceptions here are ignored and leave go_on unchanged.
            tcrHT = GetFSISetting("Real_Time")
            If go_on And InStr(runfile, "Dir_Files_List", CompareMethod.Binary) = 0 And UCase(tcrHT) = "YES" Then
                Dim input_filea As New FileInfo(MyInput)
                Dim DataModa As Date
                Dim DataModb As Date
                Dim CountDa As Long
                Dim CountDb As Long
                If input_filea.Exists Then
                    input_filea = New FileInfo(MyInput)
                    DataModa = input_filea.LastWriteTime
                    If input_filea.Length < 100 Then go_on = False
                    If DateDiff(DateInterval.Minute, input_filea.LastWriteTime, Now) < 10 And DateDiff(DateInterval.Minute, input_filea.LastWriteTime, Now) > -10 Then
                        For CountDa = 1 To 1000000000
                            CountDb = CountDb + 1
                        Next CountDa

                        input_filea = New FileInfo(MyInput)
                        DataModb = input_filea.LastWriteTime
                        If DateDiff(DateInterval.Second, DataModa, DataModb) > 0 Then
                            go_on = False
                        Else

                            ' For inputs under 300000 bytes, the copy is scanned for a line
                            ' holding both Page: and Time: and for any line holding REPORT
                            ' CRITERIA:. If the first is found without the second, a ten-times
                            ' longer counting delay follows and the original's write time is
                            ' checked once more.
                            If input_filea.Length < 300000 Then


                                FileOpen(5, filex, OpenMode.Input, OpenAccess.Read)
                                Dim tmpStr As String
                                Dim tInit As Boolean = False
                                Dim tPage As Boolean = False
                                Do While EOF(5) = False
                                    tmpStr = LineInput(5)
                                    If InStr(tmpStr, "Page:", CompareMethod.Binary) > 0 And InStr(tmpStr, "Time:", CompareMethod.Binary) > 0 Then tPage = True
                                    If InStr(tmpStr, "REPORT CRITERIA:", CompareMethod.Binary) > 0 Then tInit = True
                                Loop
                                FileClose(5)
                                If tPage And Not tInit Then

                                    For CountDa = 1 To 10000000000
                                        CountDb = CountDb + 1
                                    Next CountDa
                                    input_filea = New FileInfo(MyInput)
                                    DataModb = input_filea.LastWriteTime
                                    If DateDiff(DateInterval.Second, DataModa, DataModb) > 0 Then
                                        go_on = False
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

        Try
            If go_on Then
                ' Opening the original for append and closing it at once writes nothing. It only
                ' tests that no other process holds the file; if the open throws, the run stops
                ' and the file-in-use note is logged.
                FileOpen(8, MyInput, OpenMode.Append, OpenAccess.Write)
                FileClose(8)
            End If
        Catch ex As Exception
            If ex.ToString <> "" Then
                If GenerateLog Then
                    FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                    PrintLine(12, Now)
                    PrintLine(12, "Error. The file:  " & MyInput & " is in use. <Open exclusive>")
                    FileClose(12)
                End If
                go_on = False
            End If
        End Try
        Try
            ' Counts running processes whose name contains SolmeVio, this one included, so at
            ' most four may run and a fifth stops here. Inputs named Dir_Files_List are exempt.
            If go_on And (InStr(runfile, "Dir_Files_List", CompareMethod.Binary) = 0) Then
                Dim proc As System.Diagnostics.Process
                Dim procs() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcesses()
                Dim ctProc As Integer = 0
                For Each proc In procs
                    If InStr((proc.ProcessName).ToString, "SolmeVio", CompareMethod.Binary) > 0 Then ctProc = ctProc + 1
                Next
                If ctProc > 4 Then
                    go_on = False

                    If GenerateLog Then
                        FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                        PrintLine(12, Now)
                        PrintLine(12, "Error. More then four SolmeVio processes are running now on this machine")
                        FileClose(12)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
        Try
            If go_on Then
                ' MoveInput copies the original into the archive folder. The original is deleted
                ' here only when no select set was given. With a select set it stays until the
                ' final step, which deletes it only if a layout matched and the copy was made.
                If MyDelInput = "MoveInput" And MyMoveInput = "" Then KeepInput = True
                If MyDelInput = "MoveInput" And MyMoveInput <> "" Then
                    runfile = Mid(MyInput, InStrRev(MyInput, "\", , CompareMethod.Binary) + 1)
                    FileCopy(MyInput, MyMoveInput & "\" & runfile)
                    If fSelectSet.ToString = "" Then Kill(MyInput)
                End If
            End If
        Catch ex As Exception
            KeepInput = True
        End Try

        ' For Save_As the target file is created now, holding the text test, and later steps key
        ' off it. It is deleted when no settings match, and the finished output is copied over it
        ' only if it still exists. If creating it fails, the error is logged and the later Save_As
        ' copy is skipped.
        Try
            If CmdArgs.Length >= 7 Then
                If Len(MySAVEAS) > 3 And fSave_As Then
                    FileOpen(8, MySAVEAS, OpenMode.Output)
                    Print(8, "test")
                    FileClose(8)
                End If
            End If
        Catch excSyst As Exception
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Main - Save As 1")
                PrintLine(12, Now)
                PrintLine(12, excSyst.Message)
                FileClose(12)
            End If
        End Try
        ' ReportCert collects column 0 of each Report_Row in the certified-reports file. Each pass
        ' grows the array first and then fills the slot before the new last one, so n rows leave
        ' titles in slots 0 to n-1 and an empty last slot. Example: 3 rows fill slots 0 to 2 and
        ' leave slot 3 empty. A missing or unreadable file leaves one empty slot.
        Dim ReportCert(0) As String
        If go_on Then
            Try
                Dim MyDataSetXML_tempCert As New DataSet
                Dim MyDataTableXML_tempCert As DataTable
                Dim MyDataRowXML_tempCert As DataRow

                MyDataSetXML_tempCert.ReadXml(tmp_path_xmlcert)
                MyDataTableXML_tempCert = MyDataSetXML_tempCert.Tables("Report_Row")
                MyDataRowXML_tempCert = MyDataTableXML_tempCert.NewRow

                For Each MyDataRowXML_tempCert In MyDataTableXML_tempCert.Rows
                    ReDim Preserve ReportCert(UBound(ReportCert) + 1)
                    ReportCert(UBound(ReportCert) - 1) = MyDataRowXML_tempCert(0)
                Next MyDataRowXML_tempCert
            Catch excSyst As Exception
            End Try

        End If


        'do main functions Create_report
        If go_on Then
            ' FileExtend is cleared unless argument 6 was Extend, so any later use of it adds
            ' nothing in other modes.
            If fExtend = False Then FileExtend = ""
            Dim inside_text As String
            ' inside_text is the working file's name without folder or extension. The second Mid
            ' can reuse the backslash position found in filex because cutting the extension only
            ' shortened the end. Example: C:\In\rep.txt becomes C:\In\rep and then rep.
            If InStrRev(filex, ".", , CompareMethod.Binary) > 0 Then
                inside_text = Mid(filex, 1, InStrRev(filex, ".", , CompareMethod.Binary) - 1)

            End If
            If InStrRev(filex, "\", , CompareMethod.Binary) > 0 Then
                inside_text = Mid(inside_text, InStrRev(filex, "\", , CompareMethod.Binary) + 1)
            End If
            Dim MyDecSep As String
            Dim MyDaySep As String
            MyDecSep = "."
            MyDaySep = "/"
            ' The defaults are . and /. A non-empty DecimalSep setting replaces both, DateSep
            ' included even if that one is empty. A DetailPivot marker of . or / is then sought as
            ' the configured separator. Example: DecimalSep , makes a . marker match a comma.
            If GetFSISetting("DecimalSep") <> "" Then
                MyDecSep = GetFSISetting("DecimalSep")
                MyDaySep = GetFSISetting("DateSep")
            End If
            Dim lindex As Short
            lindex = 0
            Dim go_line As Boolean = True
            Dim InpFold As String
            InpFold = RootDirectory & "\InputFiles\"

            Try
                ' Reads the working copy one character at a time and stops after the 601st. If no
                ' carriage return appears in that span, the file is taken as LF-only and ReadUnix
                ' rewrites it before anything reads lines.
                Dim FileRet As Boolean = False
                FileOpen(7, filex, OpenMode.Input)
                Dim iChar As Integer
                Dim tmpChar As String
                iChar = 0
                Do While (EOF(7) = False)
                    iChar = iChar + 1
                    tmpChar = InputString(7, 1)
                    If tmpChar = Chr(13) Then FileRet = True
                    If iChar > 600 Then Exit Do
                Loop
                FileClose(7)
                If FileRet = False Then
                    Call ReadUnix((filex))
                End If

                ' ExtendFile rewrites the copy first, then the first 50 lines are cached. A
                ' shorter file leaves later slots as Nothing, which InStr and Mid treat as empty
                ' text.
                Call ExtendFile(filex)

                FileOpen(5, filex, OpenMode.Input)
                i = 0
                ' list of lines of input file

                Do While EOF(5) = False And i < 50
                    Dim lineStr As String = LineInput(5)
                    i = i + 1
                    s1line(i) = lineStr
                Loop
                FileClose(5)
                ' create the dataset

                ds_set.ReadXml(MySet)
                ' In each Settings_Row the code uses column 0 as the report key compared with
                ' RepStart, 1 as the select-set name, 2 as the row type and 3 as the text to find.
                ' Column 4 is the line number, 5 and 6 are start column and length, and 7 to 12
                ' fill the remaining SelSt fields.
                Dim MyDataTableSet As DataTable = ds_set.Tables("Settings_Row")
                Dim MyDataRowSet As DataRow = MyDataTableSet.NewRow

                RepStart = ""
                DelimFile = False
                ' Rows are read in file order, and every Title row starts a new candidate layout.
                ' TitlePivot tracks that candidate: A when just started, B once a pivot check
                ' passed, and C once any check failed, which sticks until the next Title. The loop
                ' ends at the next Title after a candidate that matched with B, or on the row
                ' after a delimited layout is found; otherwise it runs to the end and the last
                ' candidate decides. Example: a found title with a found DetailPivot gives B, a
                ' missing HeaderPivot then gives C, and the next Title resets the search.
                For Each MyDataRowSet In MyDataTableSet.Rows


                    If (MyDataRowSet(2) = "Title" And tPivot And TitlePivot = "B") Then
                        Exit For
                    End If
                    'new gestyre importo campi delimitati
                    If DelimFile Then
                        Exit For
                    End If
                    If (MyDataRowSet(2) = "Title") Then
                        tPivot = False
                        TitlePivot = "A"
                        ReDim ST(0)
                    End If

                    'check if settings file or select set

                    'If select set ""
                    If Trim(fSelectSet) = "" Then
                        If (MyDataRowSet(2) = "Title") Then
                            ' A title matches when its text occurs anywhere in the cached line
                            ' whose number is in column 4. That number must be 0 to 50; anything
                            ' else raises an exception that ends the conversion in the Catch
                            ' below.
                            If InStr(s1line(CInt(MyDataRowSet(4))), CStr(MyDataRowSet(3)), CompareMethod.Binary) > 0 Then
                                tPivot = True
                                RepStart = MyDataRowSet(3)
                            End If
                        End If
                    Else

                        If (MyDataRowSet(2) = "Title" And MyDataRowSet(1) = fSelectSet) Then
                            If InStr(s1line(CInt(MyDataRowSet(4))), CStr(MyDataRowSet(3)), CompareMethod.Binary) > 0 Then
                                tPivot = True
                                RepStart = MyDataRowSet(3)
                            End If
                        End If
                    End If
                    ''check if is a delimited file
                    If Trim(fSelectSet) = "" Then
                        ' A Delimited_ title carries its search key in characters 11 to 30,
                        ' trimmed. Without a select set the cached lines are searched for it, each
                        ' line checked first losing a form feed at either end, and a hit counts
                        ' only if the key is longer than 5 characters. Example:
                        ' Delimited_INVOICE_LIST gives key INVOICE_LIST. The form-feed removal
                        ' changes the cached lines, so the warning sample shows the trimmed text.
                        If (MyDataRowSet(2) = "Title" And Mid(MyDataRowSet(3), 1, 10) = "Delimited_") Then
                            For i = 1 To 50
                                If Right(s1line(i), 1) = Chr(12) Then s1line(i) = Mid(s1line(i), 1, Len(s1line(i)) - 1)
                                If Left(s1line(i), 1) = Chr(12) Then s1line(i) = Mid(s1line(i), 2)
                                If InStr(s1line(i), Trim(Mid(MyDataRowSet(3), 11, 20)), CompareMethod.Binary) > 0 Then
                                    If Len(Trim(Mid(MyDataRowSet(3), 11, 20))) > 5 Then
                                        DelimFile = True
                                        tPivot = True
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    Else
                        ' With a select set, a Delimited_ title for that set is accepted without
                        ' searching the report.
                        If (MyDataRowSet(2) = "Title" And Mid(MyDataRowSet(3), 1, 10) = "Delimited_" And MyDataRowSet(1) = fSelectSet) Then
                            DelimFile = True
                        End If
                    End If


                    ' While a candidate is open, each row, the Title row included, is appended to
                    ' ST as a SelSt, and ST(0) is never filled.
                    If tPivot And Not DelimFile Then
                        VarSTX.SelType = MyDataRowSet(2)
                        VarSTX.SelText = MyDataRowSet(3)
                        VarSTX.SelRow = MyDataRowSet(4)
                        VarSTX.SelCol = MyDataRowSet(5)
                        VarSTX.SelLen = MyDataRowSet(6)
                        VarSTX.NbrChar = MyDataRowSet(7)
                        VarSTX.selLabel = MyDataRowSet(8)
                        VarSTX.ListName = MyDataRowSet(9)
                        VarSTX.selRef = MyDataRowSet(10)
                        VarSTX.RefRows = MyDataRowSet(11)
                        VarSTX.OrdNbr = MyDataRowSet(12)
                        ReDim Preserve ST(UBound(ST) + 1)
                        ST(UBound(ST)) = VarSTX



                    End If
                    ' For a delimited layout STV holds a single entry: the Delimited_ title row
                    ' itself, since the loop exits on the next row. A column 9 value of T becomes
                    ' a tab character.
                    If DelimFile Then
                        VarSTX.SelType = MyDataRowSet(2)
                        VarSTX.SelText = MyDataRowSet(3)
                        VarSTX.SelRow = MyDataRowSet(4)
                        VarSTX.SelCol = MyDataRowSet(5)
                        VarSTX.SelLen = MyDataRowSet(6)
                        VarSTX.NbrChar = MyDataRowSet(7)
                        VarSTX.selLabel = MyDataRowSet(8)
                        VarSTX.ListName = MyDataRowSet(9)
                        VarSTX.selRef = MyDataRowSet(10)
                        VarSTX.RefRows = MyDataRowSet(11)
                        VarSTX.OrdNbr = MyDataRowSet(12)
                        ReDim STV(1)
                        STV(1) = VarSTX
                        If STV(1).ListName = "T" Then STV(1).ListName = Chr(9)
                    End If

                    ReDim ST1(0)
                    Dim flex As Boolean = False
                    ' DetailPivot rows of the matched title confirm the layout. The marker in
                    ' column 3 must appear at the start and length given in columns 5 and 6 of
                    ' some line. With column 9 empty the marker is compared exactly; otherwise
                    ' CreateListOfValues fills ListOfValues, and a case-insensitive match against
                    ' any listed value counts. The 50 cached lines are tried first, and the whole
                    ' working copy only if they fail. Example: start 42, length 1, marker . and
                    ' DecimalSep , pass when some line has a comma at position 42.
                    If ((MyDataRowSet(2) = "DetailPivot") And (MyDataRowSet(0) = RepStart)) Then

                        Dim fTitle As Boolean = False
                        ReDim Preserve ST1(UBound(ST1) + 1)
                        ST1(UBound(ST1)) = ST(idx)
                        flex = True


                        ReDim ListOfValues(0)
                        'patch for join in the same line
                        If VarSTX.ListName <> "" And UBound(ST1) = 1 Then
                            CreateListOfValues(VarSTX.ListName)
                        End If

                        ddd = MyDataRowSet(3)
                        If ddd = "." Then
                            If MyDecSep <> "" Then
                                ddd = MyDecSep
                            End If
                        End If
                        If ddd = "/" Then
                            If MyDaySep <> "" Then
                                ddd = MyDaySep
                            End If
                        End If

                        For i = 1 To 50
                            If MyDataRowSet(9) = "" Then
                                If Mid(s1line(i), MyDataRowSet(5), MyDataRowSet(6)) = ddd Then
                                    fTitle = True
                                    Exit For
                                End If
                            Else
                                If UBound(ListOfValues) >= 1 Then
                                    For x = 1 To UBound(ListOfValues)
                                        If UCase(Mid(s1line(i), MyDataRowSet(5), MyDataRowSet(6))) = UCase(ListOfValues(x)) Then fTitle = True
                                    Next x
                                End If
                            End If
                        Next i

                        ' The whole-file scan tests the marker and, when present, the value list,
                        ' and it stops at the first exact marker hit.
                        If Not fTitle Then
                            FileOpen(8, filex, OpenMode.Input)
                            Do While EOF(8) = False
                                Dim lready As String = LineInput(8)
                                If Mid(lready, MyDataRowSet(5), MyDataRowSet(6)) = ddd Then
                                    fTitle = True
                                    Exit Do
                                End If
                                If UBound(ListOfValues) >= 1 Then
                                    For x = 1 To UBound(ListOfValues)
                                        If UCase(Mid(lready, MyDataRowSet(5), MyDataRowSet(6))) = UCase(ListOfValues(x)) Then fTitle = True
                                    Next x
                                End If
                            Loop
                            FileClose(8)
                        End If
                        If fTitle Then
                            If TitlePivot <> "C" Then
                                TitlePivot = "B"
                            End If
                        Else
                            TitlePivot = "C"
                        End If
                    End If

                    ' HeaderPivot rows use the same two-stage search, with an exact comparison of
                    ' column 3 and no separator mapping or value list.
                    If ((MyDataRowSet(2) = "HeaderPivot") And (MyDataRowSet(0) = RepStart)) Then
                        Dim fTitle As Boolean = False
                        For i = 1 To 50
                            If Mid(s1line(i), MyDataRowSet(5), MyDataRowSet(6)) = MyDataRowSet(3) Then
                                fTitle = True
                                Exit For
                            End If
                        Next i

                        If Not fTitle Then
                            FileOpen(8, filex, OpenMode.Input)
                            Do While EOF(8) = False
                                Dim lreadx As String = LineInput(8)
                                If Mid(lreadx, MyDataRowSet(5), MyDataRowSet(6)) = MyDataRowSet(3) Then
                                    fTitle = True
                                    Exit Do
                                End If
                            Loop
                            FileClose(8)
                        End If
                        If fTitle Then
                            If TitlePivot <> "C" Then
                                TitlePivot = "B"
                            End If
                        Else
                            TitlePivot = "C"
                        End If
                    End If

                    ' A footer marker is checked the same way, and a missing one also turns the
                    ' candidate to C.
                    If ((MyDataRowSet(2) = "FooterPivot") And (MyDataRowSet(0) = RepStart)) Then
                        Dim fTitle As Boolean = False
                        For i = 1 To 50
                            If Mid(s1line(i), MyDataRowSet(5), MyDataRowSet(6)) = MyDataRowSet(3) Then
                                fTitle = True
                                Exit For
                            End If
                        Next i

                        If Not fTitle Then
                            FileOpen(8, filex, OpenMode.Input)
                            Do While EOF(8) = False
                                Dim lready As String = LineInput(8)
                                If Mid(lready, MyDataRowSet(5), MyDataRowSet(6)) = MyDataRowSet(3) Then
                                    fTitle = True
                                    Exit Do
                                End If
                            Loop
                            FileClose(8)
                        End If
                        If fTitle Then
                            If TitlePivot <> "C" Then
                                TitlePivot = "B"
                            End If
                        Else
                            TitlePivot = "C"
                        End If
                    End If


                Next
                ' AddBlankLines reworks the working copy after matching and before any output is
                ' built. The cached lines used for matching were taken before this change.
                Call AddBlankLines(filex)
                Log_output_file = ""
                If Not DelimFile Then
                    ' No usable layout was found. The Save_As file created earlier is deleted, ST
                    ' is emptied, and set_exist False later triggers the warning page when no
                    ' select set was given. A title match with no pivot rows leaves TitlePivot at
                    ' A and also lands here.
                    If tPivot = False Or TitlePivot <> "B" Then
                        Log_setting_used = "Error.Report Settings not found"
                        Console.WriteLine("Report Settings: not found")

                        set_exist = False
                        'cancello file di output

                        If CmdArgs.Length >= 7 Then
                            If Len(MySAVEAS) > 3 And fSave_As Then
                                Kill(MySAVEAS)
                            End If
                        End If
                        ReDim ST(0)

                    Else
                        Dim goOnn As Boolean = True


                        ' When YearRepVar is 71 to 80, only the first YearRepVar minus 70
                        ' certified titles may be converted. Example: 73 checks ReportCert(0) to
                        ' (2), skipping any index not below UBound, so the empty last slot is
                        ' never compared. If RepStart is not among them nothing is produced, yet
                        ' set_exist stays True, so no warning page is written.
                        If YearRepVar > 70 And YearRepVar <= 80 Then
                            goOnn = False
                            Dim MyIntYY As Integer
                            For MyIntYY = 0 To (YearRepVar - 70 - 1)
                                If MyIntYY < UBound(ReportCert) Then
                                    If ReportCert(MyIntYY) = RepStart Then goOnn = True
                                End If
                            Next
                        End If

                        If goOnn Then
                            ' ST is rebuilt at each Title, so here it holds one Title entry, the
                            ' matched one.
                            For idx = 1 To (UBound(ST))
                                If ST(idx).SelType = "Title" Then MyDSTTitle = ST(idx)
                            Next idx
                            Log_setting_used = RepStart & " - " & fSelectSet.ToString
                            Console.WriteLine("Report Settings: " & RepStart & " - " & fSelectSet)
                            ' XMLDTD builds its DTD first, then the Mid test sends XML, XMLDTD and
                            ' XMLXSL to CreateXML. DATASET, PDF, EXCEL and WORD also go through
                            ' CreateXML and then Create_DataSet, after which both XML files are
                            ' deleted so only the dataset file remains. Log_output_file holds the
                            ' final file that the copy, Save_As and Crystal steps use.
                            If filetype = "XMLDTD" Then
                                Call Create_DTD()

                            End If
                            If Mid(filetype, 1, 3) = "XML" Then
                                Call CreateXML()
                                Console.WriteLine("XML Output:    " & XMLFileOutput_Fin)
                                Log_output_file = XMLFileOutput_Fin
                            End If
                            ' CSV output from a fixed layout goes through Create_Excel. CreateCSV
                            ' is used only for delimited layouts.
                            If filetype = "CSV" Then
                                Call Create_Excel()
                                Console.WriteLine("CSV Output:    " & CSVFileOutput_Fin)
                                Log_output_file = CSVFileOutput_Fin
                            End If
                            If UCase(filetype) = "DATASET" Or UCase(filetype) = "PDF" Or UCase(filetype) = "EXCEL" Or UCase(filetype) = "WORD" Then
                                Call CreateXML()
                                Call Create_DataSet()
                                Kill(XMLFileOutput)
                                Kill(XMLFileOutput_Fin)

                                Console.WriteLine("DATASET Output:" & DataSetOutput_Fin)
                                Log_output_file = DataSetOutput_Fin
                            End If

                        End If
                    End If
                Else
                    ' Delimited layouts use the CreateCSV builders with the same dispatch by type,
                    ' and they skip the certified-title check.
                    Log_setting_used = RepStart & " - " & fSelectSet.ToString
                    Console.WriteLine("Report Settings: " & RepStart & " - " & fSelectSet)
                    If UCase(filetype) = "XMLDTD" Then
                        Call CreateCSV_DTD()

                    End If
                    If Mid(filetype, 1, 3) = "XML" Then
                        Call CreateCSV_XML()
                        Console.WriteLine("XML Output:    " & XMLFileOutput_Fin)
                        Log_output_file = XMLFileOutput_Fin
                    End If
                    If UCase(filetype) = "CSV" Then
                        Call CreateCSV()
                        Console.WriteLine("CSV Output:    " & CSVFileOutput_Fin)
                        Log_output_file = CSVFileOutput_Fin
                    End If
                    If UCase(filetype) = "DATASET" Or UCase(filetype) = "PDF" Or UCase(filetype) = "EXCEL" Or UCase(filetype) = "WORD" Then
                        Call CreateCSV_XML()
                        Call Create_DataSet()
                        Kill(XMLFileOutput)
                        Kill(XMLFileOutput_Fin)

                        Console.WriteLine("DATASET Output:" & DataSetOutput_Fin)
                        Log_output_file = DataSetOutput_Fin
                    End If
                End If

                'copy input to output
                Out_File = ""
                ' With Input_File, the output is moved into FSOutput under the input's base name.
                ' The name gets .xml for XML types, DATASET, PDF, EXCEL and WORD, and .csv for CSV.
                ' Example: C:\In\Sales.txt as XML becomes FSOutput\Sales.xml.
                ' Out_File was reset just above, so the Crystal step can tell whether this rename
                ' happened.
                If Log_output_file <> "" And fInput_File And set_exist Then
                    If InStr(MyInput, "\", CompareMethod.Binary) > 0 Then
                        Out_File = Mid(MyInput, InStrRev(MyInput, "\", , CompareMethod.Binary) + 1)
                        If InStr(Out_File, ".", CompareMethod.Binary) > 0 Then
                            Out_File = Mid(Out_File, 1, InStrRev(Out_File, ".", , CompareMethod.Binary) - 1)
                        End If
                        If UCase(filetype) = "XML" Or UCase(filetype) = "XMLXSL" Or UCase(filetype) = "XMLDTD" Or UCase(filetype) = "DATASET" Or UCase(filetype) = "PDF" Or UCase(filetype) = "EXCEL" Or UCase(filetype) = "WORD" Then
                            Out_File = Out_File & ".xml"
                        End If
                        If UCase(filetype) = "CSV" Then
                            Out_File = Out_File & ".csv"
                        End If
                        Out_File = FSOutput & "\" & Out_File
                        FileCopy(Log_output_file, Out_File)
                        Kill(Log_output_file)

                    End If

                End If
                'Save As output
                If CmdArgs.Length >= 7 Then
                    ' Save_As proceeds only if the file created earlier still exists. That file is
                    ' replaced by the output, and Log_output_file is pointed at it so the Crystal
                    ' step and the run log use the new name.
                    If Len(MySAVEAS) > 3 And fSave_As And set_exist Then
                        Dim exist5 As New System.IO.FileInfo(MySAVEAS)
                        If exist5.Exists Then
                            Kill(MySAVEAS)
                            FileCopy(Log_output_file, MySAVEAS)
                            Kill(Log_output_file)
                            Log_output_file = MySAVEAS
                        End If
                    End If
                End If
                'pdf
                If UCase(filetype) = "PDF" And Out_File = "" Then
                    ' PDF, EXCEL and WORD are rendered by Create_Crystal_Format from the final
                    ' data file. That is the Input_File copy when one was made, otherwise
                    ' Log_output_file, which may already be the Save_As path.
                    Create_Crystal_Format(Log_output_file, "PDF")
                End If
                If UCase(filetype) = "PDF" And Out_File <> "" Then
                    Create_Crystal_Format(Out_File, "PDF")
                End If
                'Excel
                If UCase(filetype) = "EXCEL" And Out_File = "" Then
                    Create_Crystal_Format(Log_output_file, "EXCEL")
                End If
                If UCase(filetype) = "EXCEL" And Out_File <> "" Then
                    Create_Crystal_Format(Out_File, "EXCEL")
                End If
                'Word
                If UCase(filetype) = "WORD" And Out_File = "" Then
                    Create_Crystal_Format(Log_output_file, "WORD")
                End If
                If UCase(filetype) = "WORD" And Out_File <> "" Then
                    Create_Crystal_Format(Out_File, "WORD")
                End If
            Catch excSyst As Exception
                ' Any exception from matching, building or exporting ends the conversion and is
                ' logged under this label. The run then continues with logging and cleanup.
                KeepInput = True
                If GenerateLog Then
                    FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                    PrintLine(12, "Main - Save As 2 PDF")
                    PrintLine(12, Now)
                    PrintLine(12, excSyst.Message)
                    FileClose(12)
                End If
            End Try

        End If

        ' The summary uses the Log_ fields set during the argument checks and conversion. Failed
        ' checks show their Error. text, and Log_output_file is empty when nothing was produced.
        If GenerateLog Then
            PrintLine(10, "    Output Type     : " & Log_output_type)
            PrintLine(10, "    Input File      : " & Log_input_file)
            PrintLine(10, "    Settings File   : " & Log_settings_file)
            PrintLine(10, "    Setting Used    : " & Log_setting_used)
            PrintLine(10, "    Output Folder   : " & Log_output_folder)
            PrintLine(10, "    Output File     : " & Log_output_file)
            PrintLine(10, "Logout time: " & Now.ToString("dd/MM/yyyy") & " " & Now.ToString("HH:mm:ss"))
            PrintLine(10, "**********************************")
            PrintLine(10, "")

        End If

        ' Channel 10 must be closed before it is reopened for reading just below.
        FileClose(10)

        Try
            ' The per-run log is appended to both the main log and the batch log, except for
            ' Dir_Files_List inputs. The temp log is deleted either way unless an exception came
            ' first.
            If InStr(MyInput, "Dir_Files_List", CompareMethod.Binary) = 0 And GenerateLog Then
                FileOpen(10, LogTemp, OpenMode.Input)
                FileOpen(9, LogFile, OpenMode.Append, OpenAccess.ReadWrite)
                Do While EOF(10) = False
                    Dim re As String = LineInput(10)
                    PrintLine(9, re)
                Loop
                FileClose(9)
                FileClose(10)

                FileOpen(11, LogTemp, OpenMode.Input)
                FileOpen(12, LogFileBatch, OpenMode.Append, OpenAccess.ReadWrite)
                Do While EOF(11) = False
                    Dim re As String = LineInput(11)
                    PrintLine(12, re)
                Loop
                FileClose(12)
                FileClose(11)
            End If
            Kill(LogTemp)
        Catch excSyst As Exception
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Main - Log")
                PrintLine(12, Now)
                PrintLine(12, excSyst.Message)
                FileClose(12)
            End If
        End Try
        'delete tmp_filex
        Try
            ' The temp copy is deleted only when it was created; with a missing input nothing was
            ' copied.
            If ExistOut = True Then
                Kill(tmp_filex)
            End If
        Catch excSyst As Exception
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Main Log 3")
                PrintLine(12, Now)
                PrintLine(12, excSyst.Message)
                FileClose(12)
            End If
        End Try

        Try
            ' The Running_ marker for this input name is removed when present and this run was not
            ' held back by it, so a later run for the same name is not held back by the 60-minute rule.
            runfile = Mid(MyInput, InStrRev(MyInput, "\", , CompareMethod.Binary) + 1)
            runshow = RootDirectory & "\InputFiles\Running_" & runfile
            Dim existfile As New System.IO.FileInfo(runshow)
            If existfile.Exists And Not RunFileDel Then
                Kill(runshow)
            End If
        Catch excSyst As Exception

        End Try

        Try
            ' Input deletion and the warning page happen only after a run that passed all guards
            ' and was not blocked by another process's marker. DelInput always deletes the
            ' original, and with a select set a matched fixed layout also deletes it unless its
            ' conversion or archive copy failed.
            If go_on And Not RunFileDel Then
                If MyDelInput = "DelInput" Then Kill(MyInput)
                'delete input file if TXT report
                If tPivot And TitlePivot = "B" And fSelectSet.ToString <> "" And Not KeepInput Then
                    Kill(MyInput)
                End If
                'generate Warning html page

                If set_exist = False And fSelectSet.ToString = "" Then
                    Dim MyOutWarning As String
                    MyOutWarning = (FSOutput & "\Dorvitia Stream Warning_" & RndVal & ".html")
                    FileOpen(16, MyOutWarning, OpenMode.Output)
                    PrintLine(16, "<HTML><HEAD><TITLE>Dorvitia Stream Integration Warning</TITLE></HEAD>")
                    PrintLine(16, "<BODY bgColor=#F5F5F5>")
                    PrintLine(16, "<FONT style=""font-family: Verdana, Geneva, Arial, Helvetica,sans-serif; font-size: 22px;"">")
                    PrintLine(16, "<P>Dorvitia Stream Integration Warning</P>")
                    PrintLine(16, "</FONT>")
                    PrintLine(16, "<FONT style=""font-family: Verdana, Geneva, Arial, Helvetica,sans-serif; font-size: 14px;"">")
                    PrintLine(16, "<P>" & "The report - " & EncodeHtml(runfile) & " - can not be converted" & "</P>")
                    PrintLine(16, "<P>" & "Dorvitia Stream Integration can not find the transformation settings for: " & EncodeHtml(MyInput) & "</P>")
                    If MyMoveInput > "" Then
                        PrintLine(16, "<P>" & "The text report: " & EncodeHtml(runfile) & " has been moved to archive folder: " & EncodeHtml(MyMoveInput) & "<P>")
                    End If

                    FileOpen(17, RootDirectory & "\SetFiles\ZenneNor_Warning.txt", OpenMode.Input)

                    Dim linha As String
                    Do While EOF(17) = False
                        linha = LineInput(17)
                        PrintLine(16, "<P>" & linha & "<P>")
                    Loop
                    PrintLine(16, "</FONT>")
                    PrintLine(16, "<FONT style=""font-family: Verdana, Geneva, Arial, Helvetica,sans-serif; font-size: 22px;"">")
                    PrintLine(16, "<P>Text Report Sample:<P>")
                    PrintLine(16, "</FONT>")

                    PrintLine(16, "<samp>")
                    PrintLine(16, "<P>")
                    Dim lfil As String
                    For idx = 1 To 40
                        lfil = Microsoft.VisualBasic.Strings.Replace(EncodeHtml(s1line(idx)), " ", "&nbsp;", 1, -1, CompareMethod.Binary)
                        PrintLine(16, lfil & " </br>")
                    Next idx

                    PrintLine(16, "</P>")
                    PrintLine(16, "</samp>")

                    FileClose(17)
                    PrintLine(16, "")
                    PrintLine(16, "</BODY>")
                    PrintLine(16, "</HTML>")
                    FileClose(16)

                End If
            End If
        Catch excSyst As Exception
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Main Log 4")
                PrintLine(12, Now)
                PrintLine(12, excSyst.Message)
                FileClose(12)
            End If
        End Try

        Try
            Dim myDir As String
            Dim myFile As String
            ' HTML files in the output folder whose names start like the warning page are deleted
            ' once their last write is 7 or more days old. Example: a page written 8 days ago
            ' gives 8 and is deleted. Errors are ignored.
            myDir = FSOutput

            'remove html files older 7 days
            myFile = Dir(myDir & "\Dorvitia*.HTML", FileAttribute.Normal)
            Do Until myFile = ""
                Dim exist8 As New System.IO.FileInfo(myDir & "\" & myFile)
                If DateDiff(DateInterval.Day, exist8.LastWriteTime, Now()) >= 7 Then
                    Kill(myDir & "\" & myFile)
                End If
                myFile = Dir()
            Loop
        Catch ex As System.Exception
        End Try

        Try
            ' The runtime error log built during the run is appended to the main runtime log. It
            ' is then deleted even when logging is off.
            If GenerateLog Then
                FileOpen(10, LogRuntime, OpenMode.Input)
                FileOpen(9, LogRuntimeMain, OpenMode.Append, OpenAccess.ReadWrite)
                Do While EOF(10) = False
                    Dim re As String = LineInput(10)
                    PrintLine(9, re)
                Loop
                FileClose(9)
                FileClose(10)
            End If
            Kill(LogRuntime)
        Catch excSyst As Exception

        End Try

    End Sub

    ''' <summary>
    ''' &amp; is replaced first so the ampersands of entities added by the later replacements are
    ''' not escaped again. Example: a&lt;b&amp;"c" becomes a&amp;lt;b&amp;amp;&amp;quot;c&amp;quot;.
    ''' Nothing returns empty text.
    ''' </summary>
    Private Function EncodeHtml(ByVal value As String) As String
        If value Is Nothing Then Return ""
        value = value.Replace("&", "&amp;")
        value = value.Replace("<", "&lt;")
        value = value.Replace(">", "&gt;")
        value = value.Replace("""", "&quot;")
        Return value
    End Function
End Module
