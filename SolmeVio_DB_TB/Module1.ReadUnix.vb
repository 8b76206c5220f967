Imports System.Data.SqlClient
Partial Module Module1

    ''' <summary>
    ''' Copies the file line by line into a temporary file under RootDirectory\InputFiles, adds 30
    ''' blank lines, then copies it back over the original.
    ''' </summary>
    Public Sub ReadUnix(ByRef filex1 As String)
        Dim NTempFile As String = ""
        Try
            Dim len As Integer
            Dim line1 As String
            NTempFile = RootDirectory & "\InputFiles\tmp" & CStr(RndVal)
            ' File numbers 5 and 6 are fixed, and ExtendFile also uses 5, so these routines must
            ' not run at the same time.
            FileOpen(5, filex1, OpenMode.Input)
            FileOpen(6, NTempFile, OpenMode.Output)
            Do While Not EOF(5)
                line1 = LineInput(5)
                line1 = Replace(line1, ControlChars.Lf, ControlChars.CrLf)
                PrintLine(6, line1)
            Loop
            For len = 1 To 30
                PrintLine(6, "")
            Next
            FileClose(5)
            FileClose(6)
            ' The original is overwritten only after both handles are closed, so a failure while
            ' reading leaves it unchanged.
            FileCopy(NTempFile, filex1)
            Kill(NTempFile)
        Catch ex As Exception
            FileClose(5)
            FileClose(6)
            If System.IO.File.Exists(NTempFile) Then
                System.IO.File.Delete(NTempFile)
            End If
            If GenerateLog = True Then
                ' Append mode creates the log file if it does not exist.
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Read Unix - " + CStr(Date.Now()))
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Appends 60 blank lines to the file in place, with no temporary copy; any error goes to the
    ''' caller.
    ''' </summary>
    Public Sub ExtendFile(ByRef filex1 As String)
        Dim TempNumber As Integer
        Dim len As Integer
        Dim NTempFile As String
        NTempFile = RootDirectory & "\InputFiles\temp" & CStr(TempNumber)
        FileOpen(5, filex1, OpenMode.Append)
        For len = 1 To 60
            PrintLine(5, "")
        Next
        FileClose(5)
    End Sub
End Module
