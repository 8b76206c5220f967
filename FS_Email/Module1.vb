Module Module1

    Sub Main(ByVal CmdArgs() As String)

        Dim Arg As String
        Dim StrEmail As String

        Try

            ' With no argument Arg stays Nothing, so the DirectoryInfo constructor throws and the
            ' empty Catch ends the program silently.
            If CmdArgs.Length >= 1 Then
                Arg = CmdArgs(0)
            End If

            Dim dirEx As System.IO.DirectoryInfo
            dirEx = New System.IO.DirectoryInfo(Arg)

            If dirEx.Exists = False Then
                Exit Sub
            End If
            ' Only files directly in the folder count; subfolders, including email, do not.
            If dirEx.GetFiles("*.*").Length > 0 Then
                StrEmail = Arg + "\" + "email" + "\" + "FS_Email.bat"
                ' Quoting keeps a path with spaces whole; with Wait False, Main returns without
                ' waiting for the script.
                Shell("""" + StrEmail + """", AppWinStyle.Hide, False)
            Else
                Exit Sub
            End If

        Catch ex As Exception


        End Try

    End Sub

End Module
