Imports System.IO

Partial Module Module1

    ''' <summary>
    ''' Entry point for one conversion run. Arguments by position: 0 output type, 1 input
    ''' report, 2 settings file, 3 output folder, 4 settings set name, 5 option (Extend,
    ''' Input_File or Save_As), 6 Save_As file name, 7 connection code, 8 DelInput or MoveInput,
    ''' 9 archive folder. Work moves through global state: filex, ST, STV, ds_set, filetype and
    ''' the *_Fin output paths are set here and read by the conversion routines this method
    ''' calls.
    ''' </summary>
    <STAThread()> _
    Sub Main(ByVal CmdArgs() As String)

        ' \\ Initiation
        '   Read Program Root Directory
        Prog_folder = 38
        ' The numeric folder code is passed to Environment.GetFolderPath and replaced by that
        ' folder's path. Every log, settings and temporary path below is built from
        ' RootDirectory, which hangs off this folder.
        Prog_folder = Environment.GetFolderPath(Prog_folder)
        RootDirectory = Prog_folder & "\Dorvitia Stream\Dorvitia Stream Integration"
        '   Generate RndVal
        RndVal = CInt(Int((DateTime.Now.Millisecond + 1) * (DateTime.Now.Minute + 1) * (DateTime.Now.Second + 1) * (Rnd() + 1)))
        '   Creation of Log Files
        LogRuntimeMain = RootDirectory & "\Log\FSI_Runtime_DB.log"   ' Debug
        ' LogRuntime is a per-run error log. At the end of Main it is appended to
        ' LogRuntimeMain (only when GenerateLog is True) and then deleted.
        LogRuntime = RootDirectory & "\Log\TempDB_logfile" & RndVal  ' Debug
        '   Name of the file containing the FSI Parameters
        FSI_Parameters = RootDirectory & "\SetFiles\FSI_Parameters.xml"

        '   Check Validity of Copy
        Try
            Expire_Date()                                         ' Check if the application has expired
            ' Any exception in this Try is swallowed and the run goes on. These checks can
            ' only stop the run through the two Exit Sub statements.
            FSI_Version()                                         ' Get Fsi version from FSI_Parameters file
            If VersionFSI = "FSIClient" Or VersionFSI = "STDClient" Then Exit Sub  ' Exit if copy is a client version
            Dim NewLogPref As String
            ' The comparison is exact and case-sensitive, so only the literal value "yes"
            ' turns logging on.
            NewLogPref = GetFSISetting("GenerateLog")
            GenerateLog = False
            If NewLogPref = "yes" Then
                GenerateLog = True
            End If
            ' ValidCopy is read after Expire_Date and FSI_Version have run. When it is False,
            ' the run stops before the temp log, the input copy or the running marker exist,
            ' so no cleanup is needed.
            If ValidCopy = False Then
                If GenerateLog = True Then
                    ' File number 12 serves several append-only logs. Each use opens it and
                    ' closes it immediately, so the number is free again for the next block.
                    FileOpen(12, LogRuntimeMain, OpenMode.Append, OpenAccess.ReadWrite)
                    PrintLine(12, "FSI - " & Now)
                    PrintLine(12, "Please register Dorvitia Stream Integration")
                    FileClose(12)
                End If
                Exit Sub
            End If
        Catch ex As Exception
        End Try
        Main_Run(CmdArgs)
    End Sub

    ''' <summary>
    ''' The conversion itself, which Main runs once the licence check above has let the copy
    ''' through; CmdArgs as for Main.
    ''' </summary>
    Sub Main_Run(ByVal CmdArgs() As String)

        ' \\ Creation of LogFile's Variables
        FileExtend = "_" & DateTime.Now.Year & "_" & DateTime.Now.Month & "_" & DateTime.Now.Day & "_" & _
                     DateTime.Now.Hour & "_" & DateTime.Now.Minute & "_" & DateTime.Now.Second & "_" & DateTime.Now.Millisecond
        '   Name of the file containing the List of Values
        ReDim ListOfValues(0)
        XML_ListOfValues = RootDirectory & "\SetFiles\ListOfValues.xml"
        Dim tmp_filex As String
        ' The report is parsed only through this working copy (filex). The original can then
        ' be archived or deleted independently, and the copy is removed near the end of Main.
        tmp_filex = RootDirectory & "\InputFiles\tmp_filex1" & RndVal
        '   Creation of Log Files
        LogFile = RootDirectory & "\Log\ZenneNor.log"                    ' \\ Deliv
        LogFileBatch = RootDirectory & "\Log\FSI_Batch.log"
        LogTemp = RootDirectory & "\Log\Temp_logfile" & RndVal
        '   Open Temp LogFile
        FileOpen(10, LogTemp, OpenMode.Output)  ' \\ Deliv
        '   Certified Reports location
        Dim CertifiesReports As String
        CertifiesReports = RootDirectory & "\SetFiles\Certified_Reports.xml" ' \\ Deliv
        '   Init fields
        Dim InFile As String = ""
        Dim SetsFile As String = ""
        Dim fOutFile As String = ""
        Dim validate_FSI As Boolean
        Dim RepFileName As String = ""
        Dim Del_Move As String = ""
        Dim ArchDelim As String = ""
        Dim selD As Date
        Dim seld_exist As Date
        Dim OutStop As String
        Dim FileRunningName As String
        Dim RunningExist As Boolean
        Dim iic As Integer
        Dim src As String
        Dim fTypx As FileInfo
        Dim fSrc As FileInfo
        Dim fisx As FileInfo
        Dim fsdx As DirectoryInfo
        Dim fsmx As DirectoryInfo
        Dim fixx As FileInfo
        Dim RepFields() As String
        Dim fileline_array(50) As String
        Dim FileRecord As String
        Dim LogLine As String
        Dim fwx As String
        Dim SampleLine As String

        ' Each argument check below clears validate_FSI when it fails. Everything after this
        ' Try is skipped unless validate_FSI is still True.
        Try
            Expire_Date()
            ' With fewer than 8 or more than 10 arguments, validate_FSI keeps its default
            ' False. Only the summary log is written, and nothing is converted.
            If CmdArgs.Length >= 8 And CmdArgs.Length <= 10 Then

                If TrialCopy Then
                    PrintLine(10, "Dorvitia Stream Integration - login: " & Now.ToString("dd/MM/yyyy") & " " & Now.ToString("HH:mm:ss"))
                    PrintLine(10, "    Dorvitia Stream Integration - Trial Version ")
                Else
                    PrintLine(10, "Dorvitia Stream Integration - login: " & Now.ToString("dd/MM/yyyy") & " " & Now.ToString("HH:mm:ss"))
                    PrintLine(10, "    Dorvitia Stream Integration - Registered Version")
                End If

                ' These placeholder objects point to a relative path named ffff. An argument
                ' too short to be accepted is therefore judged by whether that path exists.
                src = "ffff"
                fTypx = New FileInfo(CmdArgs(0))
                fSrc = New FileInfo(src)
                fisx = New FileInfo(src)
                fsdx = New DirectoryInfo(src)
                fsmx = New DirectoryInfo(src)

                ' \\ <CmdArgs(0)>: Check Output type
                set_exist = True
                validate_FSI = True
                ' FileInfo.ToString returns the path exactly as passed, so this compares the
                ' raw argument. The match is case-sensitive, so "xml" is rejected.
                If fTypx.ToString = "XML" Or fTypx.ToString = "XMLDTD" Or fTypx.ToString = "XMLXSL" Or fTypx.ToString = "CSV" Or fTypx.ToString = "DATASET" Then
                    Console.WriteLine("Output Type:   " & CmdArgs(0).ToString)
                    Log_output_type = CmdArgs(0).ToString
                    filetype = CmdArgs(0)
                Else
                    Console.WriteLine("The output type must be: XML, XMLDTD, XMLXSL, CSV, DATASET")
                    Log_output_type = "Error.The output type must be: XML, XMLDTD, XMLXSL, CSV or DATASET"
                    validate_FSI = False
                End If

                ' \\ <CmdArgs(1)>: Check input file
                If Len(CmdArgs(1).ToString) > 3 Then
                    fSrc = New FileInfo(CmdArgs(1))
                End If

                If fSrc.Exists Then
                    Console.WriteLine("Input File:    " & CmdArgs(1))
                    Log_input_file = CmdArgs(1).ToString
                    InFile = CmdArgs(1)
                    ' filex is the global that the reading and conversion routines use. From
                    ' here on it refers to the copy, never to InFile.
                    FileCopy(InFile, tmp_filex)
                    filex = tmp_filex
                Else
                    Console.WriteLine("Can not find Input File - " & CmdArgs(1).ToString)
                    Log_input_file = "Error.Can not find Input File - " & CmdArgs(1).ToString
                    validate_FSI = False
                End If

                If fSrc.Exists = True Then
                    ' The file name is the text after the last backslash. For example,
                    ' C:\in\rep.txt gives rep.txt. With no backslash, InStrRev returns 0 and
                    ' the whole string is kept.
                    RepFileName = Mid(InFile, InStrRev(InFile, "\") + 1)
                    ' The Running_ marker file keeps two runs from converting reports with the
                    ' same file name at the same time. It is deleted near the end of Main
                    ' unless another run holds it.
                    FileRunningName = RootDirectory & "\InputFiles\Running_" & RepFileName
                    fixx = New FileInfo(FileRunningName)
                    RunningExist = False
                    If fixx.Exists = True Then
                        ' A marker last written more than 60 minutes ago is treated as left
                        ' over from a stopped run. It is replaced, and this run proceeds.
                        If DateDiff(DateInterval.Minute, fixx.LastWriteTime, Now) > 60 Then
                            Kill(FileRunningName)
                            FileOpen(3, FileRunningName, OpenMode.Output)
                            Print(3, "Created: " & Now)
                            FileClose(3)
                        Else
                            ' A fresh marker means another run owns this report. RunningExist
                            ' also blocks the archive copy below. The message goes to
                            ' LogRuntime whatever GenerateLog is, but it reaches the main
                            ' runtime log only when GenerateLog is True.
                            validate_FSI = False
                            RunningExist = True
                            FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                            PrintLine(12, Now)
                            PrintLine(12, "Error. Another SolmeVio process is transforming the file " & RepFileName)
                            FileClose(12)
                        End If
                    Else
                        FileOpen(3, FileRunningName, OpenMode.Output)
                        Print(3, "Created: " & Now)
                        FileClose(3)
                    End If
                End If

                ' \\ <CmdArgs(2)>: Check settings file
                If Len(CmdArgs(2).ToString) > 3 Then
                    fisx = New FileInfo(CmdArgs(2))
                End If

                If fisx.Exists Then
                    Console.WriteLine("Settings File: " & CmdArgs(2) & " " & CmdArgs(4))
                    Log_settings_file = CmdArgs(2).ToString
                    SetsFile = CmdArgs(2)
                Else
                    Console.WriteLine("Can not find Settings file - " & CmdArgs(2).ToString)
                    Log_settings_file = "Error.Can not find Settings file - " & CmdArgs(2).ToString
                    validate_FSI = False
                End If

                ' \\ <CmdArgs(3)>: Check output folder
                If Len(CmdArgs(3).ToString) >= 3 Then
                    fsdx = New DirectoryInfo(CmdArgs(3))
                End If

                If fsdx.Exists Then
                    Console.WriteLine("Output Folder: " & CmdArgs(3))
                    Log_output_folder = CmdArgs(3).ToString
                    FSOutput = CmdArgs(3)
                    If Mid(FSOutput, Len(FSOutput)) = "\" Then
                        FSOutput = Mid(FSOutput, 1, Len(FSOutput) - 1)
                    End If
                Else
                    Console.WriteLine("Can not find Output Directory - " & CmdArgs(3))
                    Log_output_folder = "Error.Can not find Output Directory - " & CmdArgs(3).ToString
                    validate_FSI = False
                End If

                ' \\ <CmdArgs(4)>: Selected settings set
                If CmdArgs.Length >= 5 Then
                    ' An empty set name makes the title search below try every layout. A
                    ' non-empty name limits matching to Title rows whose column 1 equals it.
                    fSelectSet = CmdArgs(4).ToString
                End If
                ' \\ <CmdArgs(5)>: Conditional extension to Output file name
                fExtend = False
                fInput_File = False
                fSave_As = False
                ' Only the three exact, case-sensitive words set a flag. Any other value
                ' leaves all three options False.
                If CmdArgs.Length >= 6 Then
                    If CmdArgs(5).ToString = "Extend" Then
                        fExtend = True
                    End If
                    If CmdArgs(5).ToString = "Input_File" Then
                        fInput_File = True
                    End If
                    If CmdArgs(5).ToString = "Save_As" Then
                        fSave_As = True
                    End If
                End If
                ' \\ <CmdArgs(6)>: Output file name
                If CmdArgs.Length >= 7 And fSave_As Then
                    If CmdArgs(6).ToString <> "" Then
                        fOutFile = CmdArgs(6)
                        save_doc = fOutFile
                        fOutFile = FSOutput & "\" & fOutFile
                    End If
                End If
                ' \\ <CmdArgs(7)>: Connection Code
                If CmdArgs.Length >= 8 And Trim(CmdArgs(7).ToString) <> "" Then
                    Connect_Code = CmdArgs(7)
                    Log_output_type = Log_output_type & " - DB Record Output - Connection: " & Connect_Code
                Else
                    Console.WriteLine("The Connection Code parameter is missing")
                    Log_output_type = Log_output_type & " Error.The Connection Code parameter is missing"
                End If
                ' \\ <CmdArgs(8)>: DelInput - MoveInput
                If CmdArgs.Length >= 9 Then
                    If CmdArgs(8).ToString <> "" Then
                        If CmdArgs(8).ToString = "DelInput" Then
                            Del_Move = "DelInput"
                        End If
                        If CmdArgs(8).ToString = "MoveInput" Then
                            Del_Move = "MoveInput"
                        End If
                    End If
                End If
                ' \\ <CmdArgs(9)>: Archive Path
                If CmdArgs.Length >= 10 And Del_Move = "MoveInput" Then
                    If Len(CmdArgs(9).ToString) >= 2 Then
                        fsmx = New DirectoryInfo(CmdArgs(9))
                    End If
                    If fsmx.Exists Then
                        ' A trailing backslash is removed so the file name can be joined with
                        ' one separator. For example, D:\arch\ becomes D:\arch, and the copy
                        ' goes to D:\arch\rep.txt.
                        If Mid(CmdArgs(9).ToString, Len(CmdArgs(9).ToString)) = "\" Then
                            ArchDelim = Mid(CmdArgs(9).ToString, 1, Len(CmdArgs(9).ToString) - 1)
                        Else
                            ArchDelim = CmdArgs(9).ToString
                        End If
                        ' The archive copy is skipped when another run holds the marker. The
                        ' original is deleted later, after the in-use checks pass.
                        If Del_Move = "MoveInput" And RunningExist = False Then
                            RepFileName = Mid(InFile, InStrRev(InFile, "\") + 1)
                            FileCopy(InFile, ArchDelim & "\" & RepFileName)
                        End If
                    End If
                End If
            Else
                Console.WriteLine("Wrong number of arguments")
                Log_output_type = "    Wrong number of arguments"
            End If

        Catch ex As Exception 'return error message
            ' validate_FSI keeps whatever value it had when the exception was raised.
            If GenerateLog = True Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Main - 1")  ' Debug
                PrintLine(12, Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        End Try

        Try
            If validate_FSI Then
                Dim selU As New FileInfo(InFile)
                If selU.Exists() Then
                    Dim infil As New FileInfo(InFile)
                    seld_exist = infil.LastWriteTime
                    ' The write-in-progress check runs only when the file changed within 10
                    ' minutes either side of now. Older files skip the wait.
                    If DateDiff(DateInterval.Minute, infil.LastWriteTime, Now) < 10 And DateDiff(DateInterval.Minute, infil.LastWriteTime, Now) > -10 Then
                        Dim seldi As Long = 0
                        Dim seldiz As Long
                        ' This counting loop only spends time so the file's last write time
                        ' can be read again afterwards.
                        For seldiz = 1 To 1000000000
                            seldi = seldi + 1
                        Next
                        Dim infil2 As New FileInfo(InFile)
                        selD = infil2.LastWriteTime
                        ' A write time that moved forward during the wait means another
                        ' process is still writing. For example, 12:00:05 before and 12:00:07
                        ' after gives 2 seconds, so the file is rejected.
                        If DateDiff(DateInterval.Second, seld_exist, selD) > 0 Then
                            If GenerateLog = True Then
                                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                                PrintLine(12, Now)
                                PrintLine(12, "Error. The file:  " & InFile & " is in use. <Write mode>")
                                FileClose(12)
                            End If
                            validate_FSI = False
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

        Try
            If validate_FSI Then
                ' Opening the original for append with write access and closing it again
                ' writes nothing. An exception here means another process is holding the file.
                FileOpen(8, InFile, OpenMode.Append, OpenAccess.Write)
                FileClose(8)
            End If
        Catch ex As Exception
            ' The string form of a thrown exception is never empty, so every failure in the
            ' open above rejects the file.
            If ex.ToString() <> "" Then
                If GenerateLog = True Then
                    FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                    PrintLine(12, Now)
                    PrintLine(12, "Error. The file:  " & InFile & " is in use. <Open exclusive>")
                    FileClose(12)
                End If
                validate_FSI = False
            End If
        End Try

        Try
            ' For MoveInput the original is removed only after the in-use checks pass.
            ' Conversion continues from the working copy.
            If validate_FSI And Del_Move = "MoveInput" And ArchDelim <> "" Then
                Kill(InFile)
            End If
        Catch ex As Exception
        End Try

        Try
            If validate_FSI Then
                ' The count includes this process, because its own name also contains
                ' SolmeVio. Three running instances give 3 > 2, and this run stops.
                Dim ProcessList() As Process = Process.GetProcesses()
                Dim ProcesSin As Process
                Dim ProcesNeg As Integer = 0
                For Each ProcesSin In ProcessList
                    If InStr(ProcesSin.ProcessName.ToString, "SolmeVio") > 0 Then
                        ProcesNeg = ProcesNeg + 1
                    End If
                Next
                If ProcesNeg > 2 Then
                    validate_FSI = False
                    If GenerateLog = True Then
                        FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                        PrintLine(12, Now)
                        PrintLine(12, "Error. More then five SolmeVio processes are running now on this machine")
                        FileClose(12)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

        Try
            ' The Save_As target is created ahead of time with placeholder text. Later it is
            ' either overwritten with the real output or deleted when no layout matches.
            If CmdArgs.Length >= 7 And Len(fOutFile) > 3 And fSave_As Then
                FileOpen(8, fOutFile, OpenMode.Output)
                Print(8, "test")
                FileClose(8)
            End If
        Catch ex As Exception
            If GenerateLog = True Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Main - 2")
                PrintLine(12, Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        End Try

        ' RepFields starts with one empty slot. It stays that way if the certified list cannot
        ' be read, because that exception is swallowed.
        ReDim RepFields(0)

        If validate_FSI Then
            Try
                Dim dataset_rf As New DataSet
                ' The first column of each Report_Row is collected as the list of certified
                ' report titles. It is used later for the per-report database export gate.
                dataset_rf.ReadXml(CertifiesReports)

                Dim dataTable_rf As DataTable
                dataTable_rf = dataset_rf.Tables("Report_Row")
                Dim dataRow_rf As DataRow
                dataRow_rf = dataTable_rf.NewRow()

                For Each dataRow_rf In dataTable_rf.Rows
                    ' The array grows before each write, and the value goes into the slot
                    ' before the new last one. Two rows give UBound 2, with slots 0 and 1
                    ' filled and slot 2 empty.
                    ReDim Preserve RepFields(UBound(RepFields) + 1)
                    RepFields(UBound(RepFields) - 1) = dataRow_rf(0)
                Next

            Catch ex As Exception
            End Try
        End If

        If validate_FSI Then
            Dim extension As String
            Dim dateS As String
            Dim decS As String
            Dim fYearRep As Boolean
            Dim StSelT() As SelSt
            Dim StX As SelSt
            Dim PlaceRead As Short
            Dim P2 As Integer
            Dim iRep As Integer

            ' Unless the Extend option was given, the timestamp suffix built earlier is
            ' cleared, and FileExtend holds an empty string from here on.
            If Not fExtend Then
                FileExtend = ""
            End If

            ' The defaults "." and "/" stand until settings supply other separators. They are
            ' substituted into DetailPivot texts of "." or "/".
            decS = "."
            dateS = "/"
            If GetFSISetting("DecimalSep") <> "" Then
                decS = GetFSISetting("DecimalSep")
                dateS = GetFSISetting("DateSep")
            End If
            If GetFSISetting("DecimalSep") <> "" Then
                decS = GetFSISetting("DecimalSep")
            End If
            If GetFSISetting("DateSep") <> "" Then
                dateS = GetFSISetting("DateSep")
            End If

            ' ST collects the matched layout's rows from index 1. Slot 0 is never filled.
            ReDim ST(0)

            Try
                Dim i As Integer
                Dim fileline As Boolean
                Dim objct As String
                fileline = False
                ' Up to 601 characters are read one at a time to look for a carriage return.
                ' If none is found, the copy is passed to ReadUnix to be treated as having
                ' bare line feeds.
                FileOpen(7, filex, OpenMode.Input)
                i = 0
                While Not EOF(7)
                    i = i + 1
                    objct = InputString(7, 1)
                    If objct = vbCr Then
                        fileline = True
                    End If
                    If i > 600 Then
                        Exit While
                    End If
                End While
                FileClose(7)
                If Not fileline Then
                    ReadUnix((filex))
                End If
                ExtendFile(filex)
                ' At most the first 50 lines are buffered, in slots 1 to 50. Unfilled slots
                ' stay Nothing, and InStr and Mid treat those as empty strings.
                FileOpen(5, filex, OpenMode.Input)
                PlaceRead = 0
                While Not EOF(5) And PlaceRead < 50
                    FileRecord = LineInput(5)
                    PlaceRead = PlaceRead + 1
                    fileline_array(PlaceRead) = FileRecord
                End While
                FileClose(5)

                Dim fDefin As Boolean
                Dim fFootV As Boolean
                Dim fHeadV As Boolean
                Dim otmp1 As String
                Dim usetemp As Boolean
                Dim validate_n As String
                Dim dataTable_set As DataTable
                Dim dataRow_set As DataRow
                ' Columns used from each Settings_Row: 0 is the owning title text, 1 the set
                ' name, 2 the row type, 3 the text to match, 4 the row, 5 the start column and
                ' 6 the length, as the ST copy below shows. Rows are read in file order, so
                ' each Title row must come before its own pivot and field rows.
                ds_set.ReadXml(SetsFile)
                dataTable_set = ds_set.Tables("Settings_Row")
                dataRow_set = dataTable_set.NewRow()
                otmp1 = ""
                DelimFile = False

                ' validate_n tracks the current layout. "A" means the title was just seen, "B"
                ' means every pivot so far matched, and "C" means some pivot failed; "C"
                ' sticks until the next Title. The loop stops at the next Title once a layout
                ' has both matched its title and reached "B", or as soon as a delimited layout
                ' is detected.
                For Each dataRow_set In dataTable_set.Rows
                    If dataRow_set(2) = "Title" And usetemp And validate_n = "B" Then
                        Exit For
                    End If
                    If DelimFile Then
                        Exit For
                    End If
                    ' A new Title discards the previous layout's collected rows and resets its
                    ' state, so ST only ever holds the layout being tested.
                    If dataRow_set(2) = "Title" Then
                        usetemp = False
                        validate_n = "A"
                        ReDim ST(0)
                    End If
                    If Trim(fSelectSet) = "" Then
                        If dataRow_set(2) = "Title" Then
                            ' The title text may appear anywhere in the line numbered by
                            ' column 4. For example, "SALES REPORT" at row 2 matches the line
                            ' "  SALES REPORT   Page 1". Column 4 must be between 0 and 50,
                            ' the size of the line buffer.
                            If InStr(fileline_array(dataRow_set(4)), dataRow_set(3)) > 0 Then
                                usetemp = True
                                otmp1 = dataRow_set(3)
                            End If
                        End If
                    Else
                        If dataRow_set(2) = "Title" And dataRow_set(1) = fSelectSet Then
                            If InStr(fileline_array(dataRow_set(4)), dataRow_set(3)) > 0 Then
                                usetemp = True
                                otmp1 = dataRow_set(3)
                            End If
                        End If
                    End If

                    If Trim(fSelectSet) = "" Then
                        ' In auto-detect mode a Delimited_ title is recognised by content. Its
                        ' key is the trimmed text from character 11 (up to 20 characters). For
                        ' example, "Delimited_Invoice No" gives the key "Invoice No".
                        If dataRow_set(2) = "Title" And Mid(dataRow_set(3), 1, 10) = "Delimited_" Then
                            For PlaceRead = 1 To 50
                                If Right(fileline_array(PlaceRead), 1) = Chr(12) Then fileline_array(PlaceRead) = Mid(fileline_array(PlaceRead), 1, Len(fileline_array(PlaceRead)) - 1)
                                If Left(fileline_array(PlaceRead), 1) = Chr(12) Then fileline_array(PlaceRead) = Mid(fileline_array(PlaceRead), 2)
                                ' Form feeds were stripped from the ends of the buffered lines
                                ' above. Those edits stay in fileline_array and also appear in
                                ' the warning page sample.
                                If InStr(fileline_array(PlaceRead), Trim(Mid(dataRow_set(3), 11, 20))) > 0 Then
                                    If Len(Trim(Mid(dataRow_set(3), 11, 20))) > 5 Then
                                        DelimFile = True
                                        usetemp = True
                                        Exit For
                                    End If
                                End If
                            Next PlaceRead
                        End If
                    Else
                        ' With a named set, a delimited layout is chosen from its Title row
                        ' alone, without checking the report's content.
                        If dataRow_set(2) = "Title" And Mid(dataRow_set(3), 1, 10) = "Delimited_" And _
                        dataRow_set(1) = fSelectSet Then
                            DelimFile = True
                        End If
                    End If

                    ' Update ST() Selection Structure Array
                    If usetemp And Not DelimFile Then
                        VarSTX.SelType = dataRow_set(2)
                        VarSTX.SelText = dataRow_set(3)
                        VarSTX.SelRow = dataRow_set(4)
                        VarSTX.SelCol = dataRow_set(5)
                        VarSTX.SelLen = dataRow_set(6)
                        VarSTX.NbrChar = dataRow_set(7)
                        VarSTX.selLabel = dataRow_set(8)
                        VarSTX.ListName = dataRow_set(9)
                        VarSTX.selRef = dataRow_set(10)
                        VarSTX.RefRows = dataRow_set(11)
                        VarSTX.OrdNbr = dataRow_set(12)
                        ReDim Preserve ST(UBound(ST) + 1)
                        ST(UBound(ST)) = VarSTX
                    End If

                    ' A delimited layout keeps only one entry, STV(1). The flag is set on the
                    ' Title row, and the loop exits at the top of the next pass, so STV(1)
                    ' holds that Title row.
                    If DelimFile Then
                        VarSTX.SelType = dataRow_set(2)
                        VarSTX.SelText = dataRow_set(3)
                        VarSTX.SelRow = dataRow_set(4)
                        VarSTX.SelCol = dataRow_set(5)
                        VarSTX.SelLen = dataRow_set(6)
                        VarSTX.NbrChar = dataRow_set(7)
                        VarSTX.selLabel = dataRow_set(8)
                        VarSTX.ListName = dataRow_set(9)
                        VarSTX.selRef = dataRow_set(10)
                        VarSTX.RefRows = dataRow_set(11)
                        VarSTX.OrdNbr = dataRow_set(12)
                        ReDim STV(1)
                        STV(1) = VarSTX
                        ' For delimited layouts column 9 carries the field separator. The
                        ' letter T stands for a tab.
                        If STV(1).ListName = "T" Then
                            STV(1).ListName = vbTab
                        End If
                    End If

                    ReDim StSelT(0)
                    ' Read Dataset DataTable for "DetailPivot"
                    If dataRow_set(2) = "DetailPivot" And dataRow_set(0) = otmp1 Then
                        fDefin = False
                        ReDim Preserve StSelT(UBound(StSelT) + 1)
                        StSelT(UBound(StSelT)) = ST(iic)
                        ReDim ListOfValues(0)
                        If VarSTX.ListName <> "" And UBound(StSelT) = 1 Then
                            CreateListOfValues(VarSTX.ListName)
                        End If
                        extension = dataRow_set(3)
                        ' A pivot text of just "." or "/" is swapped for the configured
                        ' decimal or date separator, so one layout works with either
                        ' convention.
                        If extension = "." And decS <> "" Then
                            extension = decS
                        End If
                        If extension = "/" And dateS <> "" Then
                            extension = dateS
                        End If
                        ' When the row names a list (column 9), any value from ListOfValues
                        ' matches, compared case-insensitively. Otherwise the fixed text must
                        ' match exactly.
                        For PlaceRead = 1 To 50
                            If dataRow_set(9) = "" Then
                                If Mid(fileline_array(PlaceRead), dataRow_set(5), dataRow_set(6)) = extension Then
                                    fDefin = True
                                    Exit For
                                End If
                            Else
                                If UBound(ListOfValues) >= 1 Then
                                    For P2 = 1 To UBound(ListOfValues)
                                        If UCase(Mid(fileline_array(PlaceRead), dataRow_set(5), dataRow_set(6))) = UCase(ListOfValues(P2)) Then
                                            fDefin = True
                                        End If
                                    Next
                                End If
                            End If
                        Next
                        ' If the first 50 lines do not contain the pivot, the whole working
                        ' copy is scanned line by line before the pivot counts as missing.
                        If Not fDefin Then
                            FileOpen(8, filex, OpenMode.Input)
                            While EOF(8) = False
                                FileRecord = LineInput(8)
                                If Mid(FileRecord, dataRow_set(5), dataRow_set(6)) = extension Then
                                    fDefin = True
                                    Exit While
                                Else
                                    If UBound(ListOfValues) >= 1 Then
                                        For P2 = 1 To UBound(ListOfValues)
                                            If UCase(Mid(FileRecord, dataRow_set(5), dataRow_set(6))) = UCase(ListOfValues(P2)) Then
                                                fDefin = True
                                            End If
                                        Next
                                    End If
                                End If
                            End While
                            FileClose(8)
                        End If

                        ' One failed pivot makes "C" permanent for this layout. Later
                        ' successes cannot bring it back to "B".
                        If fDefin Then
                            If validate_n <> "C" Then
                                validate_n = "B"
                            End If
                        Else
                            validate_n = "C"
                        End If
                    End If

                    ' Read Dataset DataTable for "HeaderPivot"
                    If dataRow_set(2) = "HeaderPivot" And dataRow_set(0) = otmp1 Then
                        fHeadV = False
                        For PlaceRead = 1 To 50
                            If Mid(fileline_array(PlaceRead), dataRow_set(5), dataRow_set(6)) = dataRow_set(3) Then
                                fHeadV = True
                                Exit For
                            End If
                        Next
                        If Not fHeadV Then
                            FileOpen(8, filex, OpenMode.Input)
                            While EOF(8) = False
                                FileRecord = LineInput(8)
                                If Mid(FileRecord, dataRow_set(5), dataRow_set(6)) = dataRow_set(3) Then
                                    fHeadV = True
                                    Exit While
                                End If
                            End While
                            FileClose(8)
                        End If
                        If fHeadV Then
                            If validate_n <> "C" Then
                                validate_n = "B"
                            End If
                        Else
                            validate_n = "C"
                        End If
                    End If

                    ' Read Dataset DataTable for "FooterPivot"
                    If dataRow_set(2) = "FooterPivot" And dataRow_set(0) = otmp1 Then
                        fFootV = False
                        For PlaceRead = 1 To 50
                            If Mid(fileline_array(PlaceRead), dataRow_set(5), dataRow_set(6)) = dataRow_set(3) Then
                                fFootV = True
                                Exit For
                            End If
                        Next
                        If Not fFootV Then
                            FileOpen(8, filex, OpenMode.Input)
                            While EOF(8) = False
                                FileRecord = LineInput(8)
                                If Mid(FileRecord, dataRow_set(5), dataRow_set(6)) = dataRow_set(3) Then
                                    fFootV = True
                                    Exit While
                                End If
                            End While
                            FileClose(8)
                        End If
                        If fFootV Then
                            If validate_n <> "C" Then
                                validate_n = "B"
                            End If
                        Else
                            validate_n = "C"
                        End If
                    End If

                Next

                AddBlankLines(filex)
                fYearRep = True
                ' When YearRepVar is between 71 and 80, the database export is allowed only if
                ' the matched title is among the first YearRepVar-70 entries of RepFields. For
                ' example, 73 checks entries 0 to 2. Other values leave the export allowed.
                If YearRepVar > 70 And YearRepVar <= 80 Then
                    fYearRep = False
                    ' The iRep < UBound test keeps the loop inside the filled slots, because
                    ' the last slot of RepFields is always empty.
                    For iRep = 0 To YearRepVar - 70 - 1
                        If iRep < UBound(RepFields) Then
                            If RepFields(iRep) = otmp1 Then
                                fYearRep = True
                            End If
                        End If
                    Next
                End If

                Log_output_file = ""
                If Not DelimFile Then
                    ' A layout with no pivot rows stays at "A" and is rejected just like a
                    ' failed one. set_exist False later produces the warning page instead of
                    ' output.
                    If Not usetemp Or Not validate_n = "B" Then
                        Log_setting_used = "Error.Report Settings not found"
                        Console.WriteLine("Report Settings: not found")
                        set_exist = False
                        If CmdArgs.Length >= 7 And Len(fOutFile) > 3 And fSave_As Then
                            Kill(fOutFile)
                        End If
                        ReDim ST(0)
                    Else
                        ' The last Title entry in ST supplies the label passed to StreamLine.
                        For iic = 1 To UBound(ST)
                            If ST(iic).SelType = "Title" Then
                                StX = ST(iic)
                            End If
                        Next
                        StreamLine(filex, StX.selLabel)
                        Log_setting_used = otmp1 & " - " & fSelectSet.ToString
                        Console.WriteLine("Report Settings: " & otmp1 & " - " & fSelectSet)
                        ' XMLDTD first creates the DTD and then also goes through the XML
                        ' branch, because its first three letters are XML.
                        If filetype = "XMLDTD" Then
                            Create_DTD()
                        End If
                        If Mid(filetype, 1, 3) = "XML" Then
                            CreateXML()
                            Create_DataSet()
                            Console.WriteLine("XML Output:    " & XMLFileOutput_Fin)
                            Log_output_file = XMLFileOutput_Fin
                            ' With Input_File or Save_As the database export is deferred until
                            ' the output has its final path, below.
                            If Not fInput_File And Not fSave_As Then
                                If fYearRep Then
                                    DB_XML_Reports("XML", tmp_filex, XMLFileOutput_Fin)
                                End If
                            End If
                        End If
                        If filetype = "CSV" Then
                            Create_Excel()
                            Console.WriteLine("CSV Output:    " & CSVFileOutput_Fin)
                            Log_output_file = CSVFileOutput_Fin
                            If Not fInput_File And Not fSave_As Then
                                If fYearRep Then
                                    DB_Export("CSV", tmp_filex, CSVFileOutput_Fin)
                                End If
                            End If
                        End If
                        If filetype = "DATASET" Then
                            CreateXML()
                            Create_DataSet()
                            Console.WriteLine("DATASET Output:" & DataSetOutput_Fin)
                            Log_output_file = DataSetOutput_Fin
                            If Not fInput_File And Not fSave_As Then
                                If fYearRep Then
                                    DB_XML_DATASET_Export("DATASET", tmp_filex, DataSetOutput_Fin)
                                End If
                            End If
                        End If
                    End If
                Else
                    Log_setting_used = otmp1 & " - " & fSelectSet.ToString
                    Console.WriteLine("Report Settings: " & otmp1 & " - " & fSelectSet)
                    If filetype = "XMLDTD" Then
                        CreateCSV_DTD()
                    End If
                    If Mid(filetype, 1, 3) = "XML" Then
                        CreateCSV_XML()
                        Create_DataSet()
                        Console.WriteLine("XML Output:    " & XMLFileOutput_Fin)
                        Log_output_file = XMLFileOutput_Fin
                        ' In the delimited branch the database export does not depend on
                        ' fYearRep.
                        If Not fInput_File And Not fSave_As Then
                            DB_XML_Reports("XML", tmp_filex, XMLFileOutput_Fin)
                        End If
                    End If
                    If filetype = "CSV" Then
                        CreateCSV()
                        Console.WriteLine("CSV Output:    " & CSVFileOutput_Fin)
                        Log_output_file = CSVFileOutput_Fin
                        If Not fInput_File And Not fSave_As Then
                            DB_Export("CSV", tmp_filex, CSVFileOutput_Fin)
                        End If
                    End If
                    If filetype = "DATASET" Then
                        CreateCSV_XML()
                        Create_DataSet()
                        Console.WriteLine("DATASET Output:" & DataSetOutput_Fin)
                        Log_output_file = DataSetOutput_Fin
                        If Not fInput_File And Not fSave_As Then
                            DB_XML_DATASET_Export("DATASET", tmp_filex, DataSetOutput_Fin)
                        End If
                    End If
                End If

                Out_File = ""
                ' With Input_File, the output is copied to the input's base name in the output
                ' folder. For example, C:\in\rep.txt converted to CSV becomes <output
                ' folder>\rep.csv. The export then uses that path, and the intermediate file
                ' is deleted.
                If Log_output_file <> "" And fInput_File And set_exist Then
                    If InStr(InFile, "\") > 0 Then
                        Out_File = Mid(InFile, InStrRev(InFile, "\") + 1)
                        If InStr(Out_File, ".") > 0 Then
                            Out_File = Mid(Out_File, 1, InStrRev(Out_File, ".") - 1)
                        End If
                        ' XMLDTD gets the .xml copy here but no database call in this block.
                        If filetype = "XML" Or filetype = "XMLXSL" Or filetype = "XMLDTD" Or filetype = "DATASET" Then
                            Out_File = Out_File & ".xml"
                        End If
                        If filetype = "CSV" Then
                            Out_File = Out_File & ".csv"
                        End If
                        Out_File = FSOutput & "\" & Out_File
                        ' An existing file with the same name in the output folder is
                        ' overwritten by this copy.
                        FileCopy(Log_output_file, Out_File)
                        If filetype = "XML" Then
                            If fYearRep Then
                                DB_XML_Reports("XML", tmp_filex, Out_File)
                            End If
                        End If
                        If filetype = "XMLXSL" Then
                            If fYearRep Then
                                DB_Export("XML", tmp_filex, Out_File)
                            End If
                        End If
                        If filetype = "CSV" Then
                            If fYearRep Then
                                DB_Export("CSV", tmp_filex, Out_File)
                            End If
                        End If
                        If filetype = "DATASET" Then
                            If fYearRep Then
                                DB_XML_DATASET_Export("DATASET", tmp_filex, Out_File)
                            End If
                        End If
                        Kill(Log_output_file)
                    End If
                End If

                ' The Save_As branch runs only if the placeholder made earlier still exists.
                ' The placeholder is replaced by the generated output.
                If CmdArgs.Length >= 7 And Len(fOutFile) > 3 And fSave_As And set_exist Then
                    Dim fsbite As New FileInfo(fOutFile)
                    If fsbite.Exists = True Then
                        Kill(fOutFile)
                        FileCopy(Log_output_file, fOutFile)
                        If filetype = "XML" Then
                            If fYearRep Then
                                DB_XML_DATASET_Export("XML", tmp_filex, fOutFile)
                            End If
                        End If
                        If filetype = "XMLXSL" Then
                            If fYearRep Then
                                DB_Export("XML", tmp_filex, fOutFile)
                            End If
                        End If
                        If filetype = "CSV" Then
                            If fYearRep Then
                                DB_Export("CSV", tmp_filex, fOutFile)
                            End If
                        End If
                        If filetype = "DATASET" Then
                            If fYearRep Then
                                DB_XML_DATASET_Export("DATASET", tmp_filex, fOutFile)
                            End If
                        End If
                        Kill(Log_output_file)
                        ' The summary log then names the final Save_As file instead of the
                        ' deleted intermediate.
                        Log_output_file = fOutFile
                    End If
                End If
            Catch ex As Exception
                If GenerateLog = True Then
                    FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                    PrintLine(12, "Main - 3")
                    PrintLine(12, Now)
                    PrintLine(12, ex.Message)
                    FileClose(12)
                End If
            End Try
        End If
        ' The summary is written only when logging is enabled. File 10 is closed either way so
        ' the temp log can be reopened or deleted.
        If GenerateLog = True Then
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
        FileClose(10)

        Try
            ' The same temp log is appended to both the delivered log and the batch log, which
            ' are read with separate file numbers.
            If GenerateLog = True Then
                FileOpen(10, LogTemp, OpenMode.Input)
                FileOpen(9, LogFile, OpenMode.Append, OpenAccess.ReadWrite)
                While EOF(10) = False
                    LogLine = LineInput(10)
                    PrintLine(9, LogLine)
                End While
                FileClose(9)
                FileClose(10)

                FileOpen(11, LogTemp, OpenMode.Input)
                FileOpen(12, LogFileBatch, OpenMode.Append, OpenAccess.ReadWrite)
                While EOF(11) = False
                    LogLine = LineInput(11)
                    PrintLine(12, LogLine)
                End While
                FileClose(12)
                FileClose(11)
            End If

            ' The temp log and the working copy are deleted even when logging is off. If
            ' appending throws first, these deletes are skipped.
            Kill(LogTemp)
            Kill(tmp_filex)
        Catch ex As Exception
        End Try

        Try
            ' The marker name is rebuilt from InFile. A marker held by another run is kept.
            RepFileName = Mid(InFile, InStrRev(InFile, "\") + 1)
            FileRunningName = RootDirectory & "\InputFiles\Running_" & RepFileName
            Dim findx As New FileInfo(FileRunningName)
            If findx.Exists And Not RunningExist Then
                Kill(FileRunningName)
            End If
        Catch ex As Exception
        End Try

        Try
            If validate_FSI Then
                ' DelInput removes the original only after conversion has been attempted.
                If Del_Move = "DelInput" Then
                    Kill(InFile)
                End If

                ' The warning page goes into the output folder with RndVal in its name, so
                ' repeated failures do not overwrite each other.
                If Not set_exist Then
                    OutStop = FSOutput & "\Dorvitia Stream Warning_" & RndVal & ".html"
                    FileOpen(16, OutStop, OpenMode.Output)
                    PrintLine(16, "<HTML><HEAD><TITLE>Dorvitia Stream Integration Warning</TITLE></HEAD>")
                    PrintLine(16, "<BODY bgColor=#F5F5F5>")
                    PrintLine(16, "<FONT style=""font-family: Verdana, Geneva, Arial, Helvetica,sans-serif; font-size: 22px;"">")
                    PrintLine(16, "<P>Dorvitia Stream Integration Warning</P>")
                    PrintLine(16, "</FONT>")
                    PrintLine(16, "<FONT style=""font-family: Verdana, Geneva, Arial, Helvetica,sans-serif; font-size: 14px;"">")
                    ' Report names and paths pass through HtmlText so that characters such as
                    ' < or & cannot break the page markup.
                    PrintLine(16, "<P>The report - " & HtmlText(RepFileName) & " - can not be converted</P>")
                    PrintLine(16, "<P>Dorvitia Stream Integration can not find the transformation settings for: " & HtmlText(InFile) & "</P>")

                    If ArchDelim > "" Then
                        PrintLine(16, "<P>The text report: " & HtmlText(RepFileName) & " has been moved to archive folder: " & HtmlText(ArchDelim) & "<P>")
                    End If

                    ' Each line of the warning text file becomes its own paragraph on the
                    ' page.
                    FileOpen(17, RootDirectory & "\SetFiles\ZenneNor_Warning.txt", OpenMode.Input)
                    While EOF(17) = False
                        fwx = LineInput(17)
                        PrintLine(16, "<P>" & fwx & "<P>")
                    End While
                    PrintLine(16, "</FONT>")
                    PrintLine(16, "<FONT style=""font-family: Verdana, Geneva, Arial, Helvetica,sans-serif; font-size: 22px;"">")
                    PrintLine(16, "<P>Text Report Sample<P>")
                    PrintLine(16, "</FONT>")
                    PrintLine(16, "<samp>")
                    PrintLine(16, "<P>")
                    For iic = 1 To 40
                        SampleLine = Replace(HtmlText(fileline_array(iic)), " ", "&nbsp;", 1, -1)
                        PrintLine(16, SampleLine & " </br>")
                    Next iic
                    PrintLine(16, "</P>")
                    PrintLine(16, "</samp>")
                    FileClose(17)
                    PrintLine(16, "")
                    PrintLine(16, "</BODY>")
                    PrintLine(16, "</HTML>")
                    FileClose(16)
                End If
            End If
        Catch ex As Exception
        End Try

        Try
            ' Each deletion has its own Try, so a missing file does not skip the next one.
            Kill(XMLFileOutput_Fin)
        Catch ex As Exception
        End Try

        Try
            Kill(XMLFileOutput)
        Catch ex As Exception
        End Try

        Try
            ' LogRuntime exists only if something was written to it during this run. If it is
            ' absent, FileOpen throws, the exception is swallowed, and there is nothing to
            ' delete.
            If GenerateLog Then
                FileOpen(10, LogRuntime, OpenMode.Input)
                FileOpen(9, LogRuntimeMain, OpenMode.Append, OpenAccess.ReadWrite)
                While EOF(10) = False
                    LogLine = LineInput(10)
                    PrintLine(9, LogLine)
                End While
                FileClose(9)
                FileClose(10)
            End If
            ' The per-run error log is removed whether or not it was merged into the main
            ' runtime log.
            Kill(LogRuntime)

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns "" for Nothing, so unread sample lines print as empty.
    ''' </summary>
    Private Function HtmlText(ByVal value As String) As String
        If value Is Nothing Then
            Return ""
        End If
        ' The & character is replaced first so the entities added afterwards are not escaped
        ' again. For example, "a<b & c" becomes "a&lt;b &amp; c".
        Return value.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;")
    End Function

End Module
