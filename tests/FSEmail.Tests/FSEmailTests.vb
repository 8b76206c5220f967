<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs FS_Email's Main on folders made here. Under Mono no cmd.exe runs a .bat, so an executable
' #!/bin/sh script stands at <folder>/email/FS_Email.bat; it leaves a "started" file beside it.
' The folders are given as "\tmp\...", as the Windows scripts write them, so Shell gets a path
' starting with "\" (the Shell stand-in in stubs/ maps it).
Public Class FSEmailTests
    Const Base As String = "/tmp/fsemail_test"

    Private Function MakeFolder(name As String) As String
        Dim folder As String = Base & "/" & name
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Directory.CreateDirectory(folder & "/email")
        File.WriteAllText(folder & "/email/FS_Email.bat", "#!/bin/sh" & vbLf & "touch ""$(dirname ""$0"")/started""" & vbLf)
        Process.Start("chmod", "+x """ & folder & "/email/FS_Email.bat""").WaitForExit()
        Return folder
    End Function

    <Fact>
    Public Sub FolderWithAFileStartsTheScriptAnEmptyOneDoesNot()
        Dim empty As String = MakeFolder("empty box")
        Dim full As String = MakeFolder("mail box")
        File.WriteAllText(full & "/report.txt", "x")

        FS_Email.Module1.Main({Replace(empty, "/", "\")})
        FS_Email.Module1.Main({Replace(full, "/", "\")})

        Dim waited As Integer = 0
        Do While Not File.Exists(full & "/email/started") AndAlso waited < 10000
            Threading.Thread.Sleep(100)
            waited += 100
        Loop
        Assert.True(File.Exists(full & "/email/started"))
        Assert.False(File.Exists(empty & "/email/started"))
    End Sub
End Class
