Partial Module Module1
    ''' <summary>
    ''' Runs one batch conversion driven by CmdArgs: 0 output type, 1 input report, 2 settings XML,
    ''' 3 output folder, 4 optional set name, 5 Extend, Input_File or Save_As, 6 Save_As file name,
    ''' 7 connection code, 8 DelInput or MoveInput, 9 archive folder. A failed check does not
    ''' return. It clears VarInit instead, so every later step tests VarInit while the log summary
    ''' and cleanup still run. Only 8 to 10 arguments are accepted.
    ''' </summary>
    Sub Main(ByVal CmdArgs() As String)
        ' RndVal varies the names of this run's temp copy and temp logs from run to run. Example:
        ' millisecond 499, minute 10, second 5 and Rnd 0.5 give Int(500 * 11 * 6 * 1.5) = 49500.
        ' Each factor is at least 1, so the value is never zero.
        RndVal = CInt(Int((Date.Now.Millisecond + 1) * (Date.Now.Minute + 1) * (Date.Now.Second + 1) * (Rnd() + 1)))
        ' Timestamp suffix built from the current year down to the millisecond, joined by
        ' underscores without zero padding, so hour 9 gives "_9". It is cleared further down
        ' unless arg 5 is Extend.
        FileExtend = "_" & CStr(Date.Now.Year) & "_" & CStr(Date.Now.Month) & "_" & CStr(Date.Now.Day) & "_" & CStr(Date.Now.Hour) & "_" & CStr(Date.Now.Minute) & "_" & CStr(Date.Now.Second) & "_" & CStr(Date.Now.Millisecond)
        ' ListOfValues uses slots from 1 upward. A single slot 0 means the list is empty, which
        ' the pivot checks detect through UBound.
        ReDim ListOfValues(0)

        ' Resolves the Program Files folder. Every working path below is built under it.
        Prog_folder = CStr(System.Environment.SpecialFolder.ProgramFiles)
        Prog_folder = System.Environment.GetFolderPath(Prog_folder)
        RootDirectory = Prog_folder & "\Dorvitia Stream\Dorvitia Stream Integration"
        LogRuntimeMain = RootDirectory & "\Log\FSI_Runtime_DB_TB.log"
        ' LogRuntime collects error entries for this run only. At the end it is appended to
        ' LogRuntimeMain and deleted.
        LogRuntime = RootDirectory & "\Log\TempTB_logfile" & RndVal
        FSI_Parameters = RootDirectory & "\SetFiles\FSI_Parameters.xml"

        Try
            Expire_Date()
            Dim GenerateLog_str As String
            ' Logging is on only when the GenerateLog setting is exactly "yes". Any other value,
            ' empty included, leaves it off.
            GenerateLog_str = GetFSISetting("GenerateLog")
            GenerateLog = False
            If GenerateLog_str = "yes" Then
                GenerateLog = True
            End If
            ' Without a valid copy, a note goes to the main runtime log and Main returns before
            ' any argument is read. An exception in this block is swallowed and the run carries
            ' on.
            If ValidCopy = False Then
                ' File number 12 is reused for every short log append in Main. Each use opens and
                ' closes it at once, so the number is free again for the next one.
                FileOpen(12, LogRuntimeMain, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Default)
                PrintLine(12, "FSI - " & Now())
                PrintLine(12, "Please register Dorvitia Stream Integration")
                FileClose(12)
                Exit Sub
            End If
        Catch ex As Exception
        Finally

        End Try
        Main_Run(CmdArgs)
    End Sub

    ''' <summary>
    ''' The conversion itself, which Main runs once the licence check above has left ValidCopy set.
    ''' </summary>
    Sub Main_Run(ByVal CmdArgs() As String)
        Dim DelayStep As Long
        Dim file_Settointegrate(50) As String
        Dim WindowDirectory As String
        Dim Movefile As String
        Dim FSSettingsOutput As String
        Dim Input_filex As String
        Dim q As Integer
        Dim VarInit As Boolean
        Dim File_Name As String
        Dim File_RunningName As String
        Dim Flag_error As Boolean
        Dim FS_SaveAs As String
        Dim Table_Reports() As String
        Dim tmp_filex1 As String
        Dim file_exist As Boolean
        Dim XMLReports As String


        XML_ListOfValues = RootDirectory & "\SetFiles\ListOfValues.xml"
        ' Path of this run's private copy of the report, made unique per run by RndVal.
        tmp_filex1 = RootDirectory & "\InputFiles\tmp_filex1" & RndVal
        LogFile = RootDirectory & "\Log\ZenneNor.log"
        LogFileBatch = RootDirectory & "\Log\FSI_Batch.log"
        LogTemp = RootDirectory & "\Log\Temp_logfile" & RndVal
        ' Channel 10 stays open on LogTemp for the whole run and collects the login and summary
        ' lines. After it is closed, its lines are appended to LogFile and LogFileBatch.
        FileOpen(10, LogTemp, OpenMode.Output, OpenAccess.Default, OpenShare.Default)

        ' Its Report_Row table lists report names that decide whether Create_Table may run when
        ' the YearRepVar gate below is active.
        XMLReports = RootDirectory & "\SetFiles\Certified_Reports.xml"

        'vollzählige Anzahl der Argumente
        file_exist = False
        Try
            ' With fewer than 8 or more than 10 arguments, only an error line is kept for the
            ' summary. VarInit keeps its default False, so no processing step runs.
            If CmdArgs.Length >= 8 And CmdArgs.Length <= 10 Then  ' Anzahl Args
                If TrialCopy Then
                    If GenerateLog Then
                        PrintLine(10, "Dorvitia Stream Integration" & " - login: " & Now.ToString("dd/MM/yyyy") & " " & Now.ToString("HH:mm:ss"))
                        PrintLine(10, "    Dorvitia Stream Integration" & " - Trial Version ")
                    End If
                Else
                    If GenerateLog Then
                        PrintLine(10, "Dorvitia Stream Integration" & " - login: " & Now.ToString("dd/MM/yyyy") & " " & Now.ToString("HH:mm:ss"))
                        PrintLine(10, "    Dorvitia Stream Integration" & " - Registered Version")
                    End If
                End If
                Dim result_par As String
                result_par = "ffff"
                ' Each path object starts on the path "ffff" and is rebuilt only when its argument
                ' is long enough. Otherwise the existence test runs on "ffff" and the argument is
                ' reported as missing.
                Dim file_InputType As New System.IO.FileInfo(CmdArgs(0))
                Dim file_Input As New System.IO.FileInfo(result_par)
                Dim file_Settings As New System.IO.FileInfo(result_par)
                Dim Directory_FSOutput As New System.IO.DirectoryInfo(result_par)
                Dim file_Windows As New System.IO.FileInfo(result_par)
                Dim Directory_Windows As New System.IO.DirectoryInfo(result_par)
                ' set_exist stays True unless the settings search below finds no report. It
                ' decides whether the warning page is written at the end.
                set_exist = True
                VarInit = True
                'Erster Parameter muss aus einem der genannten OutputTypes stammen
                If file_InputType.ToString() = "XML" Or file_InputType.ToString() = "XMLDTD" Or file_InputType.ToString() = "XMLXSL" Or file_InputType.ToString() = "CSV" Or file_InputType.ToString() = "DATASET" Then 'Folder
                    Console.WriteLine("Output Type:   " & CmdArgs(0))
                    Log_output_type = CmdArgs(0).ToString()
                    filetype = CmdArgs(0)
                Else
                    Console.WriteLine("The output type must be: XML, XMLDTD, XMLXSL, CSV, DATASET")
                    Log_output_type = "Error.The output type must be: XML, XMLDTD, XMLXSL, CSV or DATASET"
                    VarInit = False

                End If
                'Zweiter Parameter muss eine Datei sein
                If (Len(CmdArgs(1).ToString()) > 3) Then
                    file_Input = New System.IO.FileInfo(CmdArgs(1))
                End If

                If file_Input.Exists() Then
                    Console.WriteLine("Input File:    " & CmdArgs(1))
                    Log_input_file = CmdArgs(1).ToString()
                    Input_filex = CmdArgs(1)
                    ' All parsing works on the private copy in InputFiles. The original is used
                    ' only for the in-use checks and the final move or delete, and the copy is
                    ' removed at the end.
                    FileCopy(Input_filex, tmp_filex1)
                    filex = tmp_filex1
                    file_exist = True

                Else
                    Console.WriteLine("Can not find Input File - " & CmdArgs(1).ToString())
                    Log_input_file = "Error.Can not find Input File - " & CmdArgs(1).ToString()
                    VarInit = False
                End If
                If file_Input.Exists() Then
                    ' File_Name is the text after the last backslash, e.g. "C:\in\rep.txt" gives
                    ' "rep.txt". With no backslash, InStrRev returns 0 and the whole path is kept.
                    File_Name = Mid(Input_filex, InStrRev(Input_filex, "\") + 1)
                    ' A Running_ marker file per report name acts as a lock between runs. A marker
                    ' last written more than 60 minutes ago counts as stale and is recreated: one
                    ' 61 minutes old is reclaimed, while one 45 minutes old stops this run with
                    ' Flag_error set. The marker is deleted near the end of Main.
                    File_RunningName = RootDirectory & "\InputFiles\Running_" & File_Name
                    file_Windows = New System.IO.FileInfo(File_RunningName)
                    Flag_error = False
                    If file_Windows.Exists Then
                        If DateDiff(DateInterval.Minute, file_Windows.LastWriteTime, Now) > 60 Then
                            Kill(File_RunningName)
                            FileOpen(3, File_RunningName, OpenMode.Output, OpenAccess.Default, OpenShare.Default)
                            Print(3, "Created: " & Now())
                            FileClose(3)
                        Else
                            VarInit = False
                            Flag_error = True
                            If GenerateLog Then
                                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Default)
                                PrintLine(12, Now)
                                PrintLine(12, "Error. Another SolmeVio process is transforming the file " & File_Name)
                                FileClose(12)
                            End If
                        End If

                    Else
                        FileOpen(3, File_RunningName, OpenMode.Output, OpenAccess.Default, OpenShare.Default)
                        Print(3, "Created: " & Now())
                        FileClose(3)
                    End If

                End If
                If (Len(CmdArgs(2).ToString()) > 3) Then
                    file_Settings = New System.IO.FileInfo(CmdArgs(2))
                End If

                ' The settings file is parsed later with DataSet.ReadXml, so only its existence is
                ' checked here.
                If file_Settings.Exists() Then
                    Console.WriteLine("Settings File: " & CmdArgs(2) & " " & fSelectSet)

                    Log_settings_file = CmdArgs(2).ToString()

                    FSSettingsOutput = CmdArgs(2)

                Else
                    Console.WriteLine("Can not find Settings file - " & CmdArgs(2).ToString())
                    Log_settings_file = "Error.Can not find Settings file - " & CmdArgs(2).ToString()
                    VarInit = False

                End If

                ' Three characters are enough here, so a drive root such as "C:\" passes.
                If (Len(CmdArgs(3).ToString()) >= 3) Then
                    Directory_FSOutput = New System.IO.DirectoryInfo(CmdArgs(3))
                End If

                If Directory_FSOutput.Exists() Then
                    Console.WriteLine("Output Folder: " & CmdArgs(3))
                    Log_output_folder = CmdArgs(3).ToString()
                    FSOutput = CmdArgs(3)
                    If Mid(FSOutput, Len(FSOutput)) = "\" Then
                        FSOutput = Mid(FSOutput, 1, Len(FSOutput) - 1)
                    End If


                Else
                    Console.WriteLine("Can not find Output Directory - " & CmdArgs(3))
                    Log_output_folder = "Error.Can not find Output Directory - " & CmdArgs(3).ToString()
                    VarInit = False

                End If
                ' An empty set name lets every Title row in the settings compete. A non-empty one
                ' limits Title matching to rows whose column 1 equals it.
                If CmdArgs.Length >= 5 Then
                    fSelectSet = CmdArgs(4).ToString()
                End If
                fExtend = False
                fInput_File = False
                fSave_As = False
                ' Arg 5 selects at most one mode by exact, case-sensitive text. Any other value
                ' leaves all three flags off.
                If CmdArgs.Length >= 6 Then
                    If CmdArgs(5).ToString() = "Extend" Then
                        fExtend = True
                    End If

                    If CmdArgs(5).ToString() = "Input_File" Then
                        fInput_File = True
                    End If

                    If CmdArgs(5).ToString() = "Save_As" Then
                        fSave_As = True
                    End If
                End If

                ' The Save_As name is joined to the output folder, so it is taken as a bare file
                ' name inside that folder.
                If CmdArgs.Length >= 7 And fSave_As = True Then
                    If Not CmdArgs(6).ToString() = "" Then ' Save_As <File_Name>
                        FS_SaveAs = CmdArgs(6)
                        FS_SaveAs = FSOutput & "\" & FS_SaveAs
                    End If
                End If


                ' A blank or whitespace-only connection code fails validation even when 8
                ' arguments were given.
                If CmdArgs.Length >= 8 And Not Trim(CmdArgs(7).ToString()) = "" Then
                    Connect_Code = CmdArgs(7)
                    Log_output_type = Log_output_type & " - DB Record Output - Connection: " & Connect_Code
                Else
                    Console.WriteLine("The Connection Code parameter is missing")
                    Log_output_type = Log_output_type & " Error.The Connection Code parameter is missing"
                    VarInit = False
                End If
                ' Any value other than DelInput or MoveInput leaves Movefile empty and the input
                ' report where it is.
                If CmdArgs.Length >= 9 Then
                    If Not CmdArgs(8).ToString() = "" Then
                        If CmdArgs(8).ToString() = "DelInput" Then
                            Movefile = "DelInput"
                        End If
                        If CmdArgs(8).ToString() = "MoveInput" Then
                            Movefile = "MoveInput"
                        End If
                    End If

                End If
                If CmdArgs.Length >= 10 And Movefile = "MoveInput" Then
                    If (Len(CmdArgs(9).ToString()) >= 2) Then
                        Directory_Windows = New System.IO.DirectoryInfo(CmdArgs(9))
                    End If
                    If Directory_Windows.Exists Then
                        ' A trailing backslash is dropped, so "D:\arch\" and "D:\arch" give the
                        ' same target folder.
                        If Mid(CmdArgs(9).ToString(), Len(CmdArgs(9).ToString())) = "\" Then
                            WindowDirectory = Mid(CmdArgs(9).ToString(), 1, Len(CmdArgs(9).ToString()) - 1)
                        Else
                            WindowDirectory = CmdArgs(9).ToString()
                        End If

                    End If

                End If

            Else 'cas d'erreur
                Console.WriteLine("Wrong number of arguments")
                Log_output_type = "    Wrong number of arguments"

            End If

        Catch ex As Exception
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Default)
                PrintLine(12, "Main 1 - " & Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        Finally

        End Try
        Try
            If VarInit Then
                Dim Date_File As DateTime
                Dim Date_File1 As DateTime
                ' The write check runs only on reports changed within 10 minutes either side of
                ' now. Older files are taken as finished.
                Dim info As New System.IO.FileInfo(Input_filex)
                If info.Exists Then
                    info = New System.IO.FileInfo(Input_filex)
                    Date_File = info.LastWriteTime()
                    If DateDiff(DateInterval.Minute, info.LastWriteTime, Now) < 10 And DateDiff(DateInterval.Minute, info.LastWriteTime, Now) > -10 Then
                        Dim DelayCount As Long
                        ' The counting loop only spends time between two reads of LastWriteTime.
                        ' If the timestamp moved forward meanwhile, the report is still being
                        ' written and the run stops.
                        For DelayStep = 1 To 1000000000
                            DelayCount = DelayCount + 1
                        Next
                        info = New System.IO.FileInfo(Input_filex)
                        Date_File1 = info.LastWriteTime()
                        If DateDiff(DateInterval.Second, Date_File, Date_File1) > 0 Then
                            If GenerateLog Then
                                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Default)
                                PrintLine(12, Now)
                                PrintLine(12, "Error. The file:  " & Input_filex & " is in use. <Write mode>")
                                FileClose(12)
                            End If
                            VarInit = False
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            If Not ex.ToString = "" Then
            End If
        End Try
        Try

            If VarInit Then
                ' Opening an existing report for append with write access fails while another
                ' process holds it locked, and the catch then marks the file in use. The open
                ' itself writes nothing.
                FileOpen(8, Input_filex, OpenMode.Append, OpenAccess.Write, OpenShare.Default)
                FileClose(8)
            End If

        Catch ex As Exception
            If Not ex.ToString = "" Then
                If GenerateLog Then
                    FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Default)
                    PrintLine(12, Now)
                    PrintLine(12, "Error. The file:  " & Input_filex & " is in use. <Open exclusive>")
                    FileClose(12)
                End If
                VarInit = False
            End If
        Finally

        End Try

        Try
            ' MoveInput archives the report here, once the checks above have passed. It runs only
            ' when an existing archive folder was given.
            If VarInit And Movefile = "MoveInput" And WindowDirectory > "" Then
                File_Name = Mid(Input_filex, InStrRev(Input_filex, "\") + 1)
                FileCopy(Input_filex, WindowDirectory & "\" & File_Name)
                Kill(Input_filex)
            End If

        Catch ex As Exception
        End Try

        'test if exist in process
        Try
            If VarInit Then
                Dim theProcessWithExceptions As System.Diagnostics.Process
                Dim numberOfProccess As Integer
                ' Process names are matched by binary InStr, so the count is case-sensitive and
                ' includes this process. Five or more matches, e.g. this run plus four others,
                ' stop the run.
                Dim theProcessesWithExceptions As System.Diagnostics.Process() = System.Diagnostics.Process.GetProcesses()
                numberOfProccess = 0
                For Each theProcessWithExceptions In theProcessesWithExceptions
                    If InStr(theProcessWithExceptions.ProcessName.ToString, "SolmeVio") > 0 Then
                        numberOfProccess = numberOfProccess + 1
                    End If
                Next
                If numberOfProccess > 4 Then
                    VarInit = False
                    If GenerateLog Then
                        FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Default)
                        PrintLine(12, Now)
                        PrintLine(12, "Error. More then five SolmeVio processes are running now on this machine")
                        FileClose(12)
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

        Try
            ' The Save_As target is created holding the text "test" to prove it can be written. It
            ' is replaced by the real output further down, or deleted if no settings match.
            If CmdArgs.Length >= 7 And Len(FS_SaveAs) > 3 And fSave_As = True Then 'Save_As 
                FileOpen(8, FS_SaveAs, OpenMode.Output, OpenAccess.Default, OpenShare.Default)
                Print(8, "test")
                FileClose(8)
            End If
        Catch ex As Exception

            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Default)
                PrintLine(12, "Main 2 - " & Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        Finally

        End Try

        ' Each report name is written one slot below the new upper bound, so names occupy 0 to n-1
        ' and the top slot stays empty. For example, two rows give UBound 2 with names in 0 and 1.
        ' A missing or unreadable file is ignored and leaves the table empty.
        ReDim Table_Reports(0)
        If VarInit Then
            Try
                Dim ds_XML As New DataSet()
                ds_XML.ReadXml(XMLReports)

                Dim MyTable As DataTable
                Dim MyRow As DataRow
                MyTable = ds_XML.Tables("Report_Row")
                MyRow = MyTable.NewRow()
                For Each MyRow In MyTable.Rows
                    ReDim Preserve Table_Reports(UBound(Table_Reports) + 1)
                    Table_Reports(UBound(Table_Reports) - 1) = CStr(MyRow.Item(0))

                Next

            Catch ex As Exception

            End Try

        End If

        If VarInit Then
            ' The timestamp suffix survives only when arg 5 is Extend.
            If fExtend = False Then
                FileExtend = ""
            End If
            Dim SelNam As String
            Dim DecSep As String
            Dim DateSep As String
            'Remove extended file
            If InStrRev(filex, ".") > 0 Then
                SelNam = Mid(filex, 1, InStrRev(filex, ".") - 1)
            End If
            If InStrRev(filex, "\") > 0 Then
                SelNam = Mid(SelNam, InStrRev(filex, "\") + 1)
            End If
            ' The defaults are "." and "/". Both are replaced from the parameters file only when
            ' its DecimalSep is non-empty, and DateSep is then taken as stored. They substitute
            ' the "." and "/" markers in DetailPivot rows.
            DecSep = "."
            DateSep = "/"
            If Not GetFSISetting("DecimalSep") = "" Then
                DecSep = GetFSISetting("DecimalSep")
                DateSep = GetFSISetting("DateSep")
            End If
            Dim i, j As Short
            Dim matched2 As Boolean
            Dim DefinedList As Boolean
            Dim VarSelTxt As String
            Dim Nr As Integer
            Dim SelectCode As Boolean
            Dim SelCD() As SelSt
            Dim DimSelCD As Boolean
            Dim TableHSettointegrate_ok As Boolean
            Dim Seq_NewFile As Integer
            Dim Title_Match As Boolean
            Dim InputFileType As String
            Dim ReportDetPiv As String
            Dim DecSepp As String
            Dim SelStat_Title As SelSt
            j = 0
            DefinedList = True              'empty list is not used !
            ' ST gathers the field rows of the report being tried. Slot 0 stays empty and entries
            ' start at 1.
            ReDim ST(0)
            Dim DirSetRepo As String
            DirSetRepo = RootDirectory & "\InputFiles\"

            Try
                ' Only the first 601 characters are inspected for a carriage return. If none
                ' appears, the copy is passed to ReadUnix, so a file whose first CR comes later is
                ' passed to it as well.
                matched2 = False
                FileOpen(7, filex, OpenMode.Input, OpenAccess.Default, OpenShare.Default)
                Dim Count_int As Integer
                Do While Not EOF(7)
                    Count_int = Count_int + 1
                    Dim ReadChar As String
                    ReadChar = InputString(7, 1)
                    If ReadChar = vbCr Then
                        matched2 = True
                    End If
                    'untreated one-liner file makes crash
                    If Count_int > 600 Then Exit Do
                Loop
                FileClose(7)

                If matched2 = False Then
                    ReadUnix((filex))
                End If


                ExtendFile(filex)


                ' Up to 50 lines of the prepared copy are cached in slots 1 to 50 for title and
                ' pivot matching. Slot 0 is never used, and slots past a short file's end stay
                ' Nothing.
                FileOpen(5, filex, OpenMode.Input, OpenAccess.Default, OpenShare.Default)
                i = 0
                Seq_NewFile = 0
                Do While Not EOF(5) And i < 50
                    VarSelTxt = LineInput(5)
                    i = i + 1
                    file_Settointegrate(i) = VarSelTxt
                Loop
                FileClose(5)
                'Lecture dans le fichier des parametres du groupe d'input
                ds_set.ReadXml(FSSettingsOutput)
                Dim MyTable_Set As DataTable
                Dim MyRow_Set As DataRow
                MyTable_Set = ds_set.Tables("Settings_Row")
                MyRow_Set = MyTable_Set.NewRow()

                ReportDetPiv = ""
                DelimFile = False
                ' Settings rows are read in file order as a small state machine. Each Title row
                ' opens a new candidate: Title_Match False, InputFileType "A", ST emptied. A
                ' matched candidate collects its following rows in ST, and each pivot row votes
                ' "B" when its marker is found or "C" when it is missing; "C" is never lifted. The
                ' first candidate still at "B" when the next Title row arrives wins, because the
                ' loop exits there before the reset.
                For Each MyRow_Set In MyTable_Set.Rows
                    If MyRow_Set(2) = "Title" And Title_Match And InputFileType = "B" Then
                        Exit For
                    End If
                    If DelimFile = True Then
                        Exit For
                    End If
                    If MyRow_Set(2) = "Title" Then
                        Title_Match = False
                        InputFileType = "A"
                        ReDim ST(0)
                    End If
                    If Trim(fSelectSet) = "" Then

                        If MyRow_Set(2) = "Title" Then
                            ' A title matches when its text occurs anywhere on the cached line
                            ' given by column 4, so that value must lie between 1 and 50. The
                            ' title text becomes ReportDetPiv, the key that pivot rows carry in
                            ' column 0.
                            If InStr(file_Settointegrate(MyRow_Set(4)), MyRow_Set(3)) > 0 Then
                                Title_Match = True
                                ReportDetPiv = MyRow_Set(3)
                            End If
                        End If

                    Else
                        If MyRow_Set(2) = "Title" And MyRow_Set(1) = fSelectSet Then
                            If InStr(file_Settointegrate(MyRow_Set(4)), MyRow_Set(3)) > 0 Then
                                Title_Match = True
                                ReportDetPiv = MyRow_Set(3)
                            End If
                        End If
                    End If
                    If Trim(fSelectSet) = "" Then
                        ' A delimited title is written as "Delimited_" followed by a marker in
                        ' characters 11 to 30. The trimmed marker must be longer than 5 characters
                        ' and appear in one of the first 50 lines. Example: "Delimited_Invoice
                        ' List" gives the 12-character marker "Invoice List".
                        If MyRow_Set(2) = "Title" And Mid(MyRow_Set(3), 1, 10) = "Delimited_" Then

                            ' Form feeds are stripped from the cached lines in place, which also
                            ' changes the lines shown in the warning page sample.
                            For i = 1 To 50
                                'Eliminate first form feed in file
                                If Right(file_Settointegrate(i), 1) = vbFormFeed Then
                                    file_Settointegrate(i) = Mid(file_Settointegrate(i), 1, Len(file_Settointegrate(i)) - 1)
                                End If
                                If Left(file_Settointegrate(i), 1) = vbFormFeed Then
                                    file_Settointegrate(i) = Mid(file_Settointegrate(i), 2)
                                End If

                                If InStr(file_Settointegrate(i), Trim(Mid(MyRow_Set(3), 11, 20))) > 0 AndAlso Len(Trim(Mid(MyRow_Set(3), 11, 20))) > 5 Then
                                    DelimFile = True
                                    Title_Match = True
                                    Exit For
                                End If

                            Next
                        End If
                    Else
                        ' With a set name given, a delimited title of that set is accepted without
                        ' searching the report for its marker.
                        If MyRow_Set(2) = "Title" And Mid(MyRow_Set(3), 1, 10) = "Delimited_" And MyRow_Set(1) = fSelectSet Then
                            DelimFile = True
                        End If
                    End If
                    ' Every row from the matched Title onward, the Title itself included, is
                    ' appended to ST, so the Title entry can be found again before output.
                    If Title_Match = True And DelimFile = False Then
                        VarSTX.SelType = MyRow_Set(2)
                        VarSTX.SelText = MyRow_Set(3)        'Variable Name
                        VarSTX.SelRow = MyRow_Set(4)         'Row Position
                        VarSTX.SelCol = MyRow_Set(5)         'Column Position
                        VarSTX.SelLen = MyRow_Set(6)         'Length
                        VarSTX.NbrChar = MyRow_Set(7)        'Decimals
                        VarSTX.selLabel = MyRow_Set(8)       'Label
                        VarSTX.ListName = MyRow_Set(9)       'ListName
                        VarSTX.selRef = MyRow_Set(10)        'selRef
                        VarSTX.RefRows = MyRow_Set(11)       'RefRows

                        VarSTX.OrdNbr = MyRow_Set(12)        'Sequence Nr
                        ReDim Preserve ST(UBound(ST) + 1)
                        ST(UBound(ST)) = VarSTX

                    End If
                    ' For a delimited report, only the current row is kept, in STV(1), and the
                    ' loop stops at the next row. A ListName of "T" is stored as a tab character.
                    If DelimFile = True Then
                        VarSTX.SelType = MyRow_Set(2)
                        VarSTX.SelText = MyRow_Set(3)        'Variable Name
                        VarSTX.SelRow = MyRow_Set(4)         'Row Position
                        VarSTX.SelCol = MyRow_Set(5)         'Column Position
                        VarSTX.SelLen = MyRow_Set(6)         'Length
                        VarSTX.NbrChar = MyRow_Set(7)        'Decimals
                        VarSTX.selLabel = MyRow_Set(8)       'Label
                        VarSTX.ListName = MyRow_Set(9)       'ListName
                        VarSTX.selRef = MyRow_Set(10)        'selRef
                        VarSTX.RefRows = MyRow_Set(11)       'RefRows
                        VarSTX.OrdNbr = MyRow_Set(12)        'Sequence Nr
                        ReDim STV(1)
                        STV(1) = VarSTX
                        If STV(1).ListName = "T" Then
                            STV(1).ListName = vbTab
                        End If

                    End If

                    ReDim SelCD(0)
                    DimSelCD = False
                    ' A DetailPivot row of the matched report checks for its marker at the column
                    ' and length in settings columns 5 and 6. Without a list name in column 9, the
                    ' marker is compared exactly; with one, the text at that spot is compared
                    ' case-insensitively against ListOfValues. The first 50 cached lines are tried
                    ' first, and the whole copy only if they fail.
                    If MyRow_Set(2) = "DetailPivot" And MyRow_Set(0) = ReportDetPiv Then
                        SelectCode = False
                        ReDim Preserve SelCD(UBound(SelCD) + 1)
                        SelCD(UBound(SelCD)) = ST(q)
                        DimSelCD = True
                        ReDim ListOfValues(0)
                        ' When the report is matched, VarSTX was just filled from this same row,
                        ' so its ListName is this row's column 9. SelCD always holds one entry
                        ' here, so the list is built whenever a name is present.
                        If VarSTX.ListName <> "" And UBound(SelCD) = 1 Then
                            CreateListOfValues(VarSTX.ListName)
                        End If
                        DecSepp = MyRow_Set(3)
                        ' A marker of "." or "/" is replaced by the configured separator. For
                        ' example, marker "." at column 45 with DecimalSep "," makes the check
                        ' look for "," there.
                        If DecSepp = "." And DecSep <> "" Then
                            DecSepp = DecSep
                        End If
                        If DecSepp = "/" And DateSep <> "" Then
                            DecSepp = DateSep
                        End If
                        For i = 1 To 50
                            If MyRow_Set(9) = "" Then
                                If Mid(file_Settointegrate(i), MyRow_Set(5), MyRow_Set(6)) = DecSepp Then
                                    SelectCode = True
                                    Exit For
                                End If
                            Else
                                If UBound(ListOfValues) >= 1 Then
                                    For Nr = 1 To UBound(ListOfValues)
                                        If UCase(Mid(file_Settointegrate(i), MyRow_Set(5), MyRow_Set(6))) = UCase(ListOfValues(Nr)) Then
                                            SelectCode = True
                                        End If
                                    Next
                                End If

                            End If

                        Next
                        ' Lines beyond the first 50 are searched only when the cache had no hit.
                        ' The copy is reopened on channel 8 and read to the end or to the first
                        ' exact hit.
                        If SelectCode = False Then
                            FileOpen(8, filex, OpenMode.Input, OpenAccess.Default, OpenShare.Default)
                            Do While Not EOF(8)
                                VarSelTxt = LineInput(8)
                                If Mid(VarSelTxt, MyRow_Set(5), MyRow_Set(6)) = DecSepp Then
                                    SelectCode = True
                                    Exit Do
                                End If
                                If UBound(ListOfValues) >= 1 Then
                                    For Nr = 1 To UBound(ListOfValues)
                                        If UCase(Mid(VarSelTxt, MyRow_Set(5), MyRow_Set(6))) = UCase(ListOfValues(Nr)) Then
                                            SelectCode = True
                                        End If
                                    Next
                                End If

                            Loop
                            FileClose(8)
                        End If
                        ' A found marker moves the candidate to "B" unless an earlier pivot
                        ' already set "C". A missing marker sets "C".
                        If SelectCode = True Then
                            If InputFileType <> "C" Then
                                InputFileType = "B"
                            End If

                        Else
                            InputFileType = "C"
                        End If

                    End If

                    ' Header and footer pivots use the same position and vote rules but compare
                    ' the column 3 text exactly, with no separator substitution or list.
                    If MyRow_Set(2) = "HeaderPivot" And MyRow_Set(0) = ReportDetPiv Then
                        Dim Searchstring As Boolean
                        Searchstring = False
                        For i = 1 To 50
                            If (Mid(file_Settointegrate(i), MyRow_Set(5), MyRow_Set(6))) = MyRow_Set(3) Then
                                Searchstring = True
                                Exit For
                            End If
                        Next
                        If Searchstring = False Then
                            FileOpen(8, filex, OpenMode.Input, OpenAccess.Default, OpenShare.Default)
                            Do While Not EOF(8)
                                VarSelTxt = LineInput(8)
                                If (Mid(VarSelTxt, MyRow_Set(5), MyRow_Set(6))) = MyRow_Set(3) Then
                                    Searchstring = True
                                    Exit Do
                                End If
                            Loop
                            FileClose(8)
                        End If
                        If Searchstring = True Then
                            If InputFileType <> "C" Then
                                InputFileType = "B"
                            End If
                        Else
                            InputFileType = "C"
                        End If
                    End If


                    If MyRow_Set(2) = "FooterPivot" And MyRow_Set(0) = ReportDetPiv Then
                        Dim Searchstring As Boolean
                        Searchstring = False
                        For i = 1 To 50
                            If (Mid(file_Settointegrate(i), MyRow_Set(5), MyRow_Set(6))) = MyRow_Set(3) Then
                                Searchstring = True
                                Exit For
                            End If
                        Next
                        If Searchstring = False Then
                            FileOpen(8, filex, OpenMode.Input, OpenAccess.Default, OpenShare.Default)
                            Do While Not EOF(8)
                                VarSelTxt = LineInput(8)
                                If (Mid(VarSelTxt, MyRow_Set(5), MyRow_Set(6))) = MyRow_Set(3) Then
                                    Searchstring = True
                                    Exit Do
                                End If
                            Loop
                            FileClose(8)
                        End If
                        If Searchstring = True Then
                            If InputFileType <> "C" Then
                                InputFileType = "B"
                            End If

                        Else
                            InputFileType = "C"
                        End If
                    End If
                Next
                ' The table load is allowed by default. When YearRepVar is 71 to 80, it is allowed
                ' only if ReportDetPiv is among the first YearRepVar - 70 names of Table_Reports;
                ' e.g. 72 checks indexes 0 and 1. The Nr < UBound test keeps the search off the
                ' empty top slot.
                TableHSettointegrate_ok = True
                If YearRepVar > 70 And YearRepVar <= 80 Then
                    TableHSettointegrate_ok = False
                    For Nr = 0 To (YearRepVar - 70 - 1)
                        If Nr < UBound(Table_Reports) Then
                            If Table_Reports(Nr) = ReportDetPiv Then
                                TableHSettointegrate_ok = True
                            End If
                        End If
                    Next
                End If

                Log_output_file = ""

                If DelimFile = False Then
                    ' A non-delimited report counts as found only when a Title matched and its
                    ' pivot votes ended at "B". A report with no pivot rows stays at "A" and is
                    ' rejected.
                    If Title_Match = False Or InputFileType <> "B" Then
                        Log_setting_used = "Error.Report Settings not found"
                        Console.WriteLine("Report Settings: not found")
                        ' Clearing set_exist triggers the warning page at the end, and the Save_As
                        ' file created earlier is removed.
                        set_exist = False
                        If CmdArgs.Length >= 7 And Len(FS_SaveAs) > 3 And fSave_As = True Then 'Save_As 
                            Kill(FS_SaveAs)
                        End If
                        ReDim ST(0)

                    Else
                        ' The last Title entry in ST supplies the label passed to StreamLine along
                        ' with the copy.
                        For q = 1 To UBound(ST)
                            If ST(q).SelType = "Title" Then
                                SelStat_Title = ST(q)
                            End If
                        Next
                        StreamLine(filex, SelStat_Title.selLabel)
                        Log_setting_used = ReportDetPiv & " - " & fSelectSet.ToString
                        Console.WriteLine("Report Settings: " & ReportDetPiv & " - " & fSelectSet)

                        ' All three XML types go through CreateXML, and XMLDTD also gets
                        ' Create_DTD first. DATASET builds the XML before Create_DataSet.
                        If filetype = "XMLDTD" Then
                            Create_DTD()
                        End If
                        If Mid(filetype, 1, 3) = "XML" Then
                            CreateXML()
                            Console.WriteLine("XML Output:    " & XMLFileOutput_Fin)
                            Log_output_file = XMLFileOutput_Fin
                            ' Create_Table runs here only for the default output name and when the
                            ' gate allows. With Input_File or Save_As, the load moves to the
                            ' renaming steps below, which call it only for XML and DATASET.
                            If fInput_File = False And fSave_As = False Then
                                If TableHSettointegrate_ok = True Then
                                    Create_Table()
                                End If
                            End If
                        End If
                        If filetype = "CSV" Then
                            Create_Excel()
                            Console.WriteLine("CSV Output:    " & CSVFileOutput_Fin)
                            Log_output_file = CSVFileOutput_Fin
                            If fInput_File = False And fSave_As = False Then
                                If TableHSettointegrate_ok = True Then
                                    Create_Table()
                                End If
                            End If
                        End If
                        If filetype = "DATASET" Then
                            CreateXML()
                            Create_DataSet()
                            Console.WriteLine("DATASET Output:" & DataSetOutput_Fin)
                            Log_output_file = DataSetOutput_Fin
                            If fInput_File = False And fSave_As = False Then
                                If TableHSettointegrate_ok = True Then
                                    Create_Table()
                                End If
                            End If
                        End If

                    End If

                Else
                    ' Delimited reports use the CSV-based writers. Here Create_Table is called
                    ' without the YearRepVar gate, and CSV output never calls it.
                    Log_setting_used = ReportDetPiv & " - " & fSelectSet.ToString
                    Console.WriteLine("Report Settings: " & ReportDetPiv & " - " & fSelectSet)
                    If filetype = "XMLDTD" Then
                        CreateCSV_DTD()
                    End If
                    If Mid(filetype, 1, 3) = "XML" Then
                        CreateCSV_XML()
                        Console.WriteLine("XML Output:    " & XMLFileOutput_Fin)
                        Log_output_file = XMLFileOutput_Fin
                        If fInput_File = False And fSave_As = False Then
                            Create_Table()
                        End If
                    End If
                    If filetype = "CSV" Then
                        CreateCSV()
                        Console.WriteLine("CSV Output:    " & CSVFileOutput_Fin)
                        Log_output_file = CSVFileOutput_Fin
                        If fInput_File = False And fSave_As = False Then
                        End If
                    End If
                    If filetype = "DATASET" Then
                        CreateCSV_XML()
                        Create_DataSet()
                        Console.WriteLine("DATASET Output:" & DataSetOutput_Fin)
                        Log_output_file = DataSetOutput_Fin
                        If fInput_File = False And fSave_As = False Then
                            Create_Table()
                        End If
                    End If

                End If

                Out_File = ""
                ' Input_File mode copies the output into the output folder under the report's own
                ' base name; e.g. "C:\in\sales.txt" with XML gives FSOutput & "\sales.xml".
                ' Log_output_file then points at that copy, so the Kill closing this block removes
                ' that copy after any table load.
                If Log_output_file <> "" And fInput_File = True And set_exist = True Then
                    If InStr(Input_filex, "\") > 0 Then
                        Out_File = Mid(Input_filex, InStrRev(Input_filex, "\") + 1)
                        If InStr(Out_File, ".") > 0 Then
                            Out_File = Mid(Out_File, 1, InStrRev(Out_File, ".") - 1)
                        End If
                        If filetype = "XML" Or filetype = "XMLXSL" Or filetype = "XMLDTD" Or filetype = "DATASET" Then
                            Out_File = Out_File & ".xml"
                        End If
                        If filetype = "CSV" Then
                            Out_File = Out_File & ".csv"
                        End If
                        Out_File = FSOutput & "\" & Out_File
                        FileCopy(Log_output_file, Out_File)
                        Log_output_file = Out_File
                        If filetype = "XML" Then
                            If TableHSettointegrate_ok = True Then
                                Create_Table()
                            End If
                        End If
                        If filetype = "CSV" Then
                        End If
                        If filetype = "DATASET" Then
                            If TableHSettointegrate_ok = True Then
                                Create_Table()
                            End If
                        End If

                        Kill(Log_output_file)
                    End If
                End If


                ' Save_As runs only if the file created earlier still exists. That file is deleted
                ' and refilled with the output, then, after the optional load, deleted again
                ' through Log_output_file.
                If CmdArgs.Length >= 7 And Len(FS_SaveAs) > 3 And fSave_As = True And set_exist = True Then 'Save_As 

                    Dim Out_SaveAs As New System.IO.FileInfo(FS_SaveAs)
                    If Out_SaveAs.Exists Then
                        Kill(FS_SaveAs)
                        FileCopy(Log_output_file, FS_SaveAs)
                        Log_output_file = FS_SaveAs
                        If filetype = "XML" Then
                            If TableHSettointegrate_ok = True Then
                                Create_Table()
                            End If
                        End If
                        If filetype = "DATASET" Then
                            If TableHSettointegrate_ok = True Then
                                Create_Table()
                            End If
                        End If

                        Kill(Log_output_file)
                    End If

                End If

                ' XMLFileOutput is deleted whenever the gate allowed a load, whatever the output
                ' type.
                If TableHSettointegrate_ok = True Then
                    Kill(XMLFileOutput)
                End If

            Catch ex As Exception

                ' This entry is written even with logging off. It reaches the main runtime log
                ' only through the merge at the end, which requires GenerateLog.
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Default)
                PrintLine(12, "Main 3 - " & Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            Finally

            End Try
        End If

        ' Summary of this run, written to the temp log that is copied to both activity logs below.
        If GenerateLog Then
            PrintLine(10, "    " & "Output Type     : " & Log_output_type)
            PrintLine(10, "    " & "Input File      : " & Log_input_file)
            PrintLine(10, "    " & "Settings File   : " & Log_settings_file)
            PrintLine(10, "    " & "Setting Used    : " & Log_setting_used)
            PrintLine(10, "    " & "Output Folder   : " & Log_output_folder)
            PrintLine(10, "    " & "Output File     : " & Log_output_file)
            PrintLine(10, "Logout time: " & Now.ToString("dd/MM/yyyy") & " " & Now.ToString("HH:mm:ss"))
            PrintLine(10, "**********************************")
            PrintLine(10, "")   'empty line

        End If

        ' Channel 10 must be closed before the temp log is reopened for reading on the same
        ' number.
        FileClose(10)
        Try


            If GenerateLog Then

                ' The same temp lines go to both LogFile and LogFileBatch. If either append fails,
                ' the catch also skips deleting the temp log and the temp report copy.
                FileOpen(10, LogTemp, OpenMode.Input, OpenAccess.Default, OpenShare.Default)
                FileOpen(9, LogFile, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Default)
                Dim VarSelTxt As String
                Do While Not EOF(10)
                    VarSelTxt = LineInput(10)
                    PrintLine(9, VarSelTxt)
                Loop
                FileClose(9)
                FileClose(10)

                FileOpen(11, LogTemp, OpenMode.Input, OpenAccess.Default, OpenShare.Default)
                FileOpen(12, LogFileBatch, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Default)
                Do While Not EOF(11)
                    VarSelTxt = LineInput(11)
                    PrintLine(12, VarSelTxt)
                Loop
                FileClose(12)
                FileClose(11)
            End If

            Kill(LogTemp)
            Kill(tmp_filex1)
        Catch ex As Exception

        End Try


        Try
            If file_exist Then
            End If
        Catch ex As Exception
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Default)
                PrintLine(12, "Main 5 - " & Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        Finally

        End Try
        ' The Running_ marker for this report name is removed whatever the outcome, unless it
        ' belongs to another active run, so the next run for that name is not held back by it.
        Try
            File_Name = Mid(Input_filex, InStrRev(Input_filex, "\") + 1)
            File_RunningName = RootDirectory & "\InputFiles\Running_" & File_Name
            Dim file_Windows As New System.IO.FileInfo(File_RunningName)
            If file_Windows.Exists And Not Flag_error Then
                Kill(File_RunningName)

            End If
        Catch ex As Exception

        End Try
        Try
            If VarInit Then
                ' DelInput removes the original report only after a run that passed validation,
                ' whether or not settings were found.
                If Movefile = "DelInput" Then
                    Kill(Input_filex)
                End If
                ' When no settings matched, an HTML warning named with RndVal is written to the
                ' output folder.
                If set_exist = False Then
                    Dim File_name_out As String
                    File_name_out = FSOutput & "\Dorvitia Stream Warning_" & RndVal & ".html"
                    FileOpen(16, File_name_out, OpenMode.Output, OpenAccess.Default, OpenShare.Default)
                    PrintLine(16, "<HTML><HEAD><TITLE>Dorvitia Stream Integration Warning</TITLE></HEAD>")
                    PrintLine(16, "<BODY bgColor=#F5F5F5>")
                    PrintLine(16, "<FONT style=""font-family: Verdana, Geneva, Arial, Helvetica,sans-serif; font-size: 22px;"">")
                    PrintLine(16, "<P>Dorvitia Stream Integration Warning</P>")
                    PrintLine(16, "</FONT>")
                    PrintLine(16, "<FONT style=""font-family: Verdana, Geneva, Arial, Helvetica,sans-serif; font-size: 14px;"">")
                    PrintLine(16, "<P>" & "The report - " & HtmlEncodeText(File_Name) & " - can not be converted</P>")
                    PrintLine(16, "<P>" & "Dorvitia Stream Integration can not find the transformation settings for: " & HtmlEncodeText(Input_filex) & "</P>")
                    ' WindowDirectory is set only when a MoveInput archive folder existed, so the
                    ' archive line appears only then.
                    If WindowDirectory > "" Then
                        PrintLine(16, "<P>The text report: " & HtmlEncodeText(File_Name) & " has been moved to archive folder: " & HtmlEncodeText(WindowDirectory) & "<P>")
                    End If

                    ' Lines from the warning text file are inserted without HTML encoding. The
                    ' sample below shows the first 40 cached report lines, encoded and with spaces
                    ' turned into &nbsp; so the column layout is kept.
                    FileOpen(17, RootDirectory & "\SetFiles\ZenneNor_Warning.txt", OpenMode.Input, OpenAccess.Default, OpenShare.Default)
                    Dim VarSelTxt As String
                    Do While Not EOF(17)
                        VarSelTxt = LineInput(17)
                        PrintLine(16, "<P>" & VarSelTxt & "<P>")
                    Loop
                    PrintLine(16, "</FONT>")
                    PrintLine(16, "<FONT style=""font-family: Verdana, Geneva, Arial, Helvetica,sans-serif; font-size: 22px;"">")
                    PrintLine(16, "<P>Text Report Sample<P>")
                    PrintLine(16, "</FONT>")
                    PrintLine(16, "<samp>")
                    PrintLine(16, "<P>")
                    Dim VarSelTxt1 As String
                    For q = 1 To 40
                        VarSelTxt1 = Replace(HtmlEncodeText(file_Settointegrate(q)), " ", "&nbsp;")
                        PrintLine(16, VarSelTxt1 & " </br>")
                    Next q
                    PrintLine(16, "</P>")
                    PrintLine(16, "</samp>")

                    FileClose(17)
                    PrintLine(16, "")   'empty line

                    PrintLine(16, "</BODY>")
                    PrintLine(16, "</HTML>")
                    FileClose(16)

                End If

            End If

        Catch ex As Exception

            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Default)
                PrintLine(12, "Main Log 4")
                PrintLine(12, Now)
                PrintLine(12, ex.Message)
                FileClose(12)

            End If
        Finally

        End Try

        Try


            ' The per-run error log is appended to the main runtime log and deleted. If nothing
            ' was logged, the file does not exist, the open throws, and the catch skips the
            ' delete.
            If GenerateLog Then
                FileOpen(10, LogRuntime, OpenMode.Input, OpenAccess.Default, OpenShare.Default)
                FileOpen(9, LogRuntimeMain, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Default)
                Dim VarSelTxt As String
                Do While Not EOF(10)
                    VarSelTxt = LineInput(10)
                    PrintLine(9, VarSelTxt)
                Loop
                FileClose(9)
                FileClose(10)
            End If

            Kill(LogRuntime)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Ampersands are replaced first, so the entities added by the later replacements are not
    ''' encoded twice; e.g. "a&lt;b &amp; c" becomes "a&amp;lt;b &amp;amp; c". Single quotes are
    ''' left as they are, and Nothing is returned unchanged.
    ''' </summary>
    Private Function HtmlEncodeText(ByVal Text As String) As String
        If Text Is Nothing Then
            Return Nothing
        End If
        Text = Replace(Text, "&", "&amp;")
        Text = Replace(Text, "<", "&lt;")
        Text = Replace(Text, ">", "&gt;")
        Text = Replace(Text, """", "&quot;")
        Return Text
    End Function
End Module
