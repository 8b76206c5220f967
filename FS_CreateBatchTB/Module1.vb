Module Module1
    Dim ds As New DataSet("FS_BatchList")
    Dim ds_temp As New DataSet()
    Public Prog_folder As String
    Public RootDirectory As String
    Public XML_BatchList As String
    Public BatchName As String
    Public DeleteYes As Boolean
    Public ArchiveFolder As String

    Sub Main(ByVal CmdArgs() As String)
        ' Every other path the tool uses is built under the Program Files folder.
        Prog_folder = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
        RootDirectory = Prog_folder & "\DorvaDex\DorvaDex Integration"
        XML_BatchList = RootDirectory & "\SetFiles\BatchList.xml"
        Dim bFile As String
        Try
            ' With no first argument, or an empty one, the method returns before reading settings
            ' or writing any script.
            If CmdArgs.Length >= 1 Then
                If CmdArgs(0) <> "" Then
                    BatchName = CmdArgs(0)
                Else
                    Exit Sub
                End If
            Else
                Exit Sub
            End If

            DeleteYes = False
            If CmdArgs.Length >= 2 Then
                ' The comparison ignores case, so "yes" or "Yes" also turns deletion on; any other
                ' value leaves it off.
                If UCase(CmdArgs(1)) = "YES" Then
                    DeleteYes = True
                End If
            End If

            ArchiveFolder = ""
            If CmdArgs.Length >= 3 Then
                ' The length test runs before Trim, so one or two characters are ignored, while
                ' three spaces pass the test and then trim to an empty string, which leaves
                ' archiving off.
                If Len(CmdArgs(2)) > 2 Then
                    ArchiveFolder = Trim(CmdArgs(2))
                End If
            End If
        Catch ex As Exception
        End Try

        Dim Proc_process As System.Diagnostics.Process
        Dim GetProc() As System.Diagnostics.Process
        Dim NumProcFound As Integer
        Dim FilePattern As Object
        Dim bGo As Boolean = True

        Try ' Check if Programme is already running
            GetProc = System.Diagnostics.Process.GetProcesses
            NumProcFound = 0
            For Each Proc_process In GetProc
                ' Any process whose name contains the text counts, including this one, so with
                ' four matches bGo becomes False and no script is written.
                If InStr(Proc_process.ProcessName.ToString, "FS_CreateBatch") > 0 Then
                    NumProcFound = NumProcFound + 1
                End If
            Next
            If NumProcFound > 3 Then
                bGo = False
            End If
        Catch ex As Exception
        End Try

        Try
            If bGo = True Then
                ' The settings file must hold a BatchLines table; each row whose column 0 equals
                ' the batch name adds command lines to the script.
                ds.ReadXml(XML_BatchList)
                Dim tb As DataTable = ds.Tables("BatchLines")
                Dim newRow As DataRow = tb.NewRow()     'create a new row instance
                bFile = RootDirectory & "\Batch\BatchTB\TABLE_" & BatchName & ".bat"
                ' Output mode recreates the script on each run, so lines from an earlier run are
                ' replaced, not appended.
                FileOpen(5, bFile, OpenMode.Output)

                PrintLine(5, "REM DorvaDex Integration - Batch: " & BatchName & " CREATE TABLE")
                PrintLine(5, "")
                For Each newRow In tb.Rows
                    ' This branch handles rows whose column 2 names a file without a wildcard, so
                    ' Dir yields at most that one file and returns an empty string when it is
                    ' absent, which writes no line for the row.
                    If newRow.Item(0) = BatchName And InStr(newRow.Item(2), "*") = 0 Then
                        FilePattern = newRow.Item(6) & "\" & newRow.Item(2)
                        Dim filenm As Object = Dir(FilePattern)
                        ' Each pass writes one command for the current file name, with every
                        ' argument wrapped in double quotes and followed by a space.
                        Do While filenm <> ""
                            Print(5, """" & RootDirectory & "\bin\SolmeVio_DB_TB.exe"" ")       '1
                            Print(5, """" & newRow.Item(1) & """ ")                               '2
                            Print(5, """" & newRow.Item(6) & "\" & filenm & """ ")                '3
                            Print(5, """" & newRow.Item(8) & """ ")                               '4  Server
                            Print(5, """" & newRow.Item(7) & """ ")                               '5  Database
                            Print(5, """" & newRow.Item(3) & """ ")                               '6  Tablename
                            Print(5, """" & newRow.Item(4) & """ ")                               '7  Filename
                            Print(5, """" & newRow.Item(5) & """ ")                               '8  Exec SQL Statement
                            Print(5, """" & newRow.Item(16) & """ ")                              '   Script
                            ' Deletion takes priority, so a command carries either DelInput or
                            ' MoveInput plus the archive folder, never both.
                            If DeleteYes = True Then
                                Print(5, """DelInput"" ")                     'Delete Input files
                            End If
                            If DeleteYes = False And ArchiveFolder <> "" Then
                                Print(5, """MoveInput"" ")                     'Archive Input files
                                Print(5, """" & ArchiveFolder & """")
                            End If
                            ' Print leaves the line open, so this empty PrintLine ends each
                            ' command.
                            PrintLine(5, "")
                            ' Dir without arguments returns the next match for the pattern given
                            ' to Dir(FilePattern), and an empty string once none remain, which ends the
                            ' loop.
                            filenm = Dir()
                        Loop
                    End If
                    ' Rows whose column 2 holds an asterisk are expanded by Dir into every
                    ' matching file in the folder from column 6, and each file gets its own
                    ' command line. For example, a pattern matching three files writes three
                    ' lines.
                    If newRow.Item(0) = BatchName And InStr(newRow.Item(2), "*") > 0 Then      ' Wildcard file name
                        FilePattern = newRow.Item(6) & "\" & newRow.Item(2)
                        Dim filenm As Object = Dir(FilePattern)
                        Do While filenm <> ""
                            Print(5, """" & RootDirectory & "\bin\SolmeVio_DB_TB.exe"" ")       '1
                            Print(5, """" & newRow.Item(1) & """ ")                                '2
                            Print(5, """" & newRow.Item(6) & "\" & filenm & """ ")                 '3
                            Print(5, """" & newRow.Item(8) & """ ")                                '4  Server
                            Print(5, """" & newRow.Item(7) & """ ")                                '5  Database
                            Print(5, """" & newRow.Item(3) & """ ")                                '6  Tablename
                            Print(5, """" & newRow.Item(4) & """ ")                                '7  Filename
                            Print(5, """" & newRow.Item(5) & """ ")                                '8  Exec SQL Statement
                            Print(5, """" & newRow.Item(16) & """ ")                               '   Script
                            If DeleteYes = True Then
                                Print(5, """DelInput"" ")                     'Delete Input files
                            End If
                            If DeleteYes = False And ArchiveFolder <> "" Then
                                Print(5, """MoveInput"" ")                     'Archive Input files
                                Print(5, """" & ArchiveFolder & """")
                            End If
                            PrintLine(5, "")
                            filenm = Dir()
                        Loop
                    End If
                Next
                FileClose(5)
            End If
        Catch ex As Exception
            FileClose(5)
            Environment.ExitCode = 1
            Try
                If bFile <> "" AndAlso System.IO.File.Exists(bFile) Then System.IO.File.Delete(bFile)
            Catch
            End Try
        End Try

        ' Empties the data set read from the settings file once the script has been written or
        ' skipped.
        ds.Clear()
    End Sub

End Module
