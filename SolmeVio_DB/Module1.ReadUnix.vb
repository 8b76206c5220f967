' Rewrites a text file with CRLF line endings and appends 150 blank lines. ReadUnix copies the
' lines into a temporary file, then copies that back over the source. ExtendFile only appends the
' blank lines, in place. Both use file number 5, so neither may run while the other has it open.
Option Strict Off
Option Explicit On
Partial Module Module1

    Sub ReadUnix(ByRef filex1 As String)
        Dim c As Integer

        Try

            Dim a As String
            Dim b As String
            Dim o As String

            ' The temporary file is separate from filex1 because the source stays open for reading
            ' while this is written.
            o = RootDirectory & "\InputFiles\tmp" & RndVal

            FileOpen(5, filex1, OpenMode.Input)
            FileOpen(6, o, OpenMode.Output)

            Do While Not EOF(5)

                a = LineInput(5)
                ' Any line feed still inside the line becomes CRLF, and PrintLine ends every line
                ' with CRLF.
                b = Replace(a, Chr(10), vbCrLf)
                PrintLine(6, b)

            Loop

            For c = 1 To 150
                PrintLine(6, "")
            Next

            FileClose(5)
            FileClose(6)

            ' The copy runs only after both handles are closed, so the source is replaced by a
            ' complete file.
            FileCopy(o, filex1)

            Kill(o)

        Catch ex As Exception
            FileClose(5)
            FileClose(6)
            ' Failures are logged only when GenerateLog is set.
            If GenerateLog = True Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Read Unix")
                PrintLine(12, Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
            ' After logging, the error is rethrown, so the caller still sees the failure.
            Throw
        End Try
    End Sub

    Sub ExtendFile(ByRef filex1 As String)
        Dim c As Short

        FileOpen(5, filex1, OpenMode.Append)
        For c = 1 To 150
            PrintLine(5, "")
        Next
        FileClose(5)

    End Sub

End Module
