<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs FS_FilesList's Main on folders and an HtmlPages.xml made here, under the root the program
' computes under Mono; the SolmeVio conversion it starts runs behind its licence check (ShellSeam.vb).
Public Class FilesListTests
    Const Root As String = "/Dorvitia Stream/Dorvitia Stream Integration"
    Const Work As String = "/tmp/fsfileslist_test"

    Shared Sub New()
        ' The install step: the built SolmeVio.exe in the root's bin, the shipped settings in its SetFiles.
        Dim repo As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(repo, "SetFiles", "FSI_Log_Dir.xml"))
            repo = Path.GetDirectoryName(repo.TrimEnd("/"c))
        Loop
        For Each d As String In {"bin", "SetFiles", "Log", "InputFiles"}
            Directory.CreateDirectory(Root & "/" & d)
        Next
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SolmeVio.exe"), Root & "/bin/SolmeVio.exe", True)
        For Each f As String In {"FSI_Log_Dir.xml", "FSI_Parameters.xml", "ListOfValues.xml", "Certified_Reports.xml"}
            File.Copy(Path.Combine(repo, "SetFiles", f), Root & "/SetFiles/" & f, True)
        Next
    End Sub

    Private Function Folder(ByVal name As String, ByVal ParamArray files() As String) As String
        Dim f As String = Work & "/" & name
        Directory.CreateDirectory(f)
        For Each n As String In files
            File.WriteAllText(f & "/" & n, n)
        Next
        Return f
    End Function

    <Fact>
    Public Sub TwoFoldersGiveAPageWithTheirRowsAnUnknownKeyWritesNothing()
        If Directory.Exists(Work) Then Directory.Delete(Work, True)
        Dim a As String = Folder("in A", "r1.txt", "r22.txt", "skip.log")
        Dim b As String = Folder("inB", "s1.csv")
        Directory.CreateDirectory(Work & "/out")
        Dim pages As String = Root & "/SetFiles/HtmlPages.xml"
        Dim shipped As String = If(File.Exists(pages), File.ReadAllText(pages), Nothing)
        Dim ds As New DataSet("FS_HTMLPages")
        Dim t As DataTable = ds.Tables.Add("PageLines")
        For Each c As String In {"Sequence", "Page_Name", "Page_Path", "Files_Pattern", "Files_Folder", "Links_Path",
                                 "Active_Page", "HtmlBackground", "HtmlTitle"}
            t.Columns.Add(c)
        Next
        t.Rows.Add("1", "fsl_test", Work & "/out", "*.txt", a, "http://files/a", "True", "#FFFFFF", "Reports")
        t.Rows.Add("1", "fsl_test", Work & "/out", "*.*", b, "http://files/b", "True", "#FFFFFF", "Reports")
        t.Rows.Add("2", "fsl_other", Work & "/out", "*.*", Work, "", "True", "#FFFFFF", "Other")
        ds.WriteXml(pages)
        Try
            Module1.Main({"fsl_test", Work & "/out/fsl_test.html"})
            Module1.Main({"fsl_none", Work & "/out/fsl_none.html"})
        Finally
            If shipped IsNot Nothing Then File.WriteAllText(pages, shipped)
        End Try

        Dim page As String = File.ReadAllText(Work & "/out/fsl_test.html")
        Assert.Contains("Folder: " & a & "<", page)
        Assert.Contains("Folder: " & b & "<", page)
        Assert.Contains("<a href=""http://files/a\r1.txt"">r1.txt</a>", page)
        Assert.Contains("<a href=""http://files/a\r22.txt"">r22.txt</a>", page)
        Assert.Contains("<a href=""http://files/b\s1.csv"">s1.csv</a>", page)
        Assert.Contains(">7</th>", page)
        Assert.DoesNotContain("skip.log", page)
        Assert.False(File.Exists(Work & "/out/fsl_none.html"))
    End Sub
End Class
