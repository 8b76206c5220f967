' Runs FS_CreateBatchTB's Main on a BatchList.xml and input files made here, under the root the
' program computes under Mono (MONO_IOMAP=all maps "\DorvaDex\..." to "/DorvaDex/...").
Public Class CreateBatchTBTests
    Const Root As String = "/DorvaDex/DorvaDex Integration"

    Private Function MakeBatch(inFolder As String) As String
        Directory.CreateDirectory(Root & "/SetFiles")
        Directory.CreateDirectory(Root & "/Batch/BatchTB")
        If Directory.Exists(inFolder) Then Directory.Delete(inFolder, True)
        Directory.CreateDirectory(inFolder)
        File.WriteAllText(inFolder & "/a.txt", "x")
        File.WriteAllText(inFolder & "/b.txt", "y")
        File.WriteAllText(inFolder & "/c.log", "z")
        Dim ds As New DataSet("FS_BatchList")
        Dim tb As DataTable = ds.Tables.Add("BatchLines")
        For Each c As String In {"BatchName", "Output_Type", "Input_File", "Setting_Used", "Output_Options", "Save_As_File",
                                 "Input_Folder", "Output_Folder", "Settings_XML", "Archive_Folder", "Active_Batch", "Delete_Files",
                                 "Sequence", "DBOutput", "CreateTable", "DbRecord", "DbTable", "RunAsService"}
            tb.Columns.Add(c)
        Next
        tb.Rows.Add("TB1", "XML", "*.txt", "Sales", "", "", inFolder, "/out", "/set/S.xml", "", "True", "False", "1", "", "", "", "CONN1", "False")
        tb.Rows.Add("OTHER", "XML", "*.txt", "Sales", "", "", inFolder, "/out", "/set/S.xml", "", "True", "False", "1", "", "", "", "CONN1", "False")
        ds.WriteXml(Root & "/SetFiles/BatchList.xml")
        Return Root & "/Batch/BatchTB/TABLE_TB1.bat"
    End Function

    <Fact>
    Public Sub WritesOneLinePerMatchingFileWithDisposalArguments()
        Dim bat As String = MakeBatch("/tmp/fscbtb_in")
        FS_CreateBatchTB.Module1.Main({"TB1", "yes"})
        Dim lines() As String = File.ReadAllLines(bat).Where(Function(l) l.Contains("SolmeVio_DB_TB.exe")).ToArray()
        Assert.Equal(2, lines.Length)
        Assert.Contains("""/tmp/fscbtb_in\a.txt""", lines(0) & lines(1))
        Assert.Contains("""/tmp/fscbtb_in\b.txt""", lines(0) & lines(1))
        Assert.All(lines, Sub(l) Assert.EndsWith("""CONN1"" ""DelInput"" ", l))

        FS_CreateBatchTB.Module1.Main({"TB1", "", "/archive"})
        lines = File.ReadAllLines(bat).Where(Function(l) l.Contains("SolmeVio_DB_TB.exe")).ToArray()
        Assert.Equal(2, lines.Length)
        Assert.All(lines, Sub(l) Assert.EndsWith("""MoveInput"" ""/archive""", l))
    End Sub

    <Fact>
    Public Sub NoBatchNameWritesNoScript()
        Dim bat As String = MakeBatch("/tmp/fscbtb_in2")
        Dim none As String = Root & "/Batch/BatchTB/TABLE_.bat"
        If File.Exists(none) Then File.Delete(none)
        FS_CreateBatchTB.Module1.Main({})
        FS_CreateBatchTB.Module1.Main({""})
        Assert.False(File.Exists(none))
    End Sub
End Class
