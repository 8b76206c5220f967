<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs DorvaDex's timer ticks on Running_ markers made here in the InputFiles folder the service
' computes under Mono. The tick Shells <root>\Batch\Batch_FS_Service.bat, under Mono
' /DorvaDex/DorvaDex Integration/Batch: the test puts an executable #!/bin/sh script there (no
' cmd.exe runs a .bat), which leaves a "started" file in its own folder. The 30-second interval is
' shortened so the ticks come quickly.
Public Class ServiceTickTests
    Const Inputs As String = "/DorvaDex/DorvaDex Integration/InputFiles"
    Const Work As String = "/tmp/dorvadex_test"

    Private Sub Marker(name As String, hoursOld As Integer)
        File.WriteAllText(Inputs & "/" & name, "")
        File.SetLastWriteTime(Inputs & "/" & name, Now.AddHours(-hoursOld))
    End Sub

    Private Function WaitFor(cond As Func(Of Boolean)) As Boolean
        For i As Integer = 1 To 100
            If cond() Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return cond()
    End Function

    <Fact>
    Public Sub TickDeletesOldMarkersAndStartsTheBatchUnderThreeLeft()
        Directory.CreateDirectory(Inputs)
        For Each f As String In Directory.GetFiles(Inputs, "Running_*")
            File.Delete(f)
        Next
        Marker("Running_dvx_old.txt", 5)
        Marker("Running_dvx_a.txt", 1)
        Marker("Running_dvx_b.txt", 0)
        Marker("Running_dvx_c.txt", 0)
        If Directory.Exists(Work) Then Directory.Delete(Work, True)
        Directory.CreateDirectory(Work)
        Dim batch As String = "/DorvaDex/DorvaDex Integration/Batch"
        Directory.CreateDirectory(batch)
        Dim before As Byte() = If(File.Exists(batch & "/Batch_FS_Service.bat"), File.ReadAllBytes(batch & "/Batch_FS_Service.bat"), Nothing)
        File.WriteAllText(batch & "/Batch_FS_Service.bat", "#!/bin/sh" & vbLf & "touch " & Work & "/started" & vbLf)
        Process.Start("chmod", "+x """ & batch & "/Batch_FS_Service.bat""").WaitForExit()
        Dim keep As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = Work
        Dim svc As New DorvaDex.Service1
        Try
            ' Three markers left after the old one goes: nothing starts.
            svc.Timer1.Interval = 300
            Assert.True(WaitFor(Function() Not File.Exists(Inputs & "/Running_dvx_old.txt")))
            svc.Timer1.Enabled = False
            Threading.Thread.Sleep(1000)
            Assert.False(File.Exists(Work & "/started"))

            ' Two left: the batch starts, the newer markers stay.
            File.Delete(Inputs & "/Running_dvx_c.txt")
            svc.Timer1.Enabled = True
            Assert.True(WaitFor(Function() File.Exists(Work & "/started")))
            svc.Timer1.Enabled = False
            Assert.True(File.Exists(Inputs & "/Running_dvx_a.txt"))
            Assert.True(File.Exists(Inputs & "/Running_dvx_b.txt"))
        Finally
            svc.Dispose()
            Environment.CurrentDirectory = keep
            If before Is Nothing Then
                File.Delete(batch & "/Batch_FS_Service.bat")
            Else
                File.WriteAllBytes(batch & "/Batch_FS_Service.bat", before)
            End If
            For Each f As String In Directory.GetFiles(Inputs, "Running_dvx_*")
                File.Delete(f)
            Next
        End Try
    End Sub
End Class
