<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs, in an application domain of its own (Module1 keeps its state between calls, as one run
''' of the program would), what SolmeVio's Main runs once its licence check has passed: the
''' paths Main sets first, the GenerateLog flag the check leaves, then Run_Conversion.
''' </summary>
Public Class Runner
    Inherits MarshalByRefObject

    Public Function Run(ByVal args() As String, ByVal log As Boolean) As String
        Dim sw As New StringWriter
        Console.SetOut(sw)
        SolmeVio.Module1.Set_Paths()
        SolmeVio.Module1.GenerateLog = log
        SolmeVio.Module1.Run_Conversion(args)
        Return sw.ToString()
    End Function
End Class

''' <summary>
''' Each job on a small text report and a Settings_Row settings file made here, under the root the
''' program computes under Mono (MONO_IOMAP=all maps "\Dorvitia Stream\..." to "/Dorvitia Stream/...").
''' </summary>
Public Class ConversionTests
    Const Root As String = "/Dorvitia Stream/Dorvitia Stream Integration"
    Const Work As String = "/tmp/solmevio_tests"

    Shared Sub New()
        ' The install step: the shipped settings files in the root's SetFiles, and its work folders.
        Dim repo As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(repo, "SetFiles", "FSI_Parameters.xml"))
            repo = Path.GetDirectoryName(repo.TrimEnd("/"c))
        Loop
        For Each d As String In {"SetFiles", "Log", "InputFiles"}
            Directory.CreateDirectory(Root & "/" & d)
        Next
        For Each f As String In {"FSI_Parameters.xml", "ListOfValues.xml", "Certified_Reports.xml", "ZenneNor_Warning.txt"}
            File.Copy(Path.Combine(repo, "SetFiles", f), Root & "/SetFiles/" & f, True)
        Next
    End Sub

    Private Shared Function Win(ByVal p As String) As String
        Return p.Replace("/", "\")
    End Function

    Private Shared Function Convert(ByVal log As Boolean, ByVal ParamArray args() As String) As String
        Dim d As AppDomain = AppDomain.CreateDomain("SolmeVio", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            Dim r As Runner = CType(d.CreateInstanceAndUnwrap(GetType(Runner).Assembly.FullName, GetType(Runner).FullName), Runner)
            Return r.Run(args, log)
        Finally
            AppDomain.Unload(d)
        End Try
    End Function

    ''' <summary>A fresh folder for one job, with in/ and out/.</summary>
    Private Shared Function Folder(ByVal name As String) As String
        Dim f As String = Work & "/" & name
        If Directory.Exists(f) Then Directory.Delete(f, True)
        Directory.CreateDirectory(f & "/in")
        Directory.CreateDirectory(f & "/out")
        Return f
    End Function

    ''' <summary>
    ''' A sales report: title, a customer heading, two detail lines whose amounts have their decimal
    ''' point in column 44, and a total.
    ''' </summary>
    Private Shared Function SalesReport(ByVal f As String) As String
        Dim lines As New List(Of String)
        lines.Add("SALES REPORT".PadRight(40) & "Page: 1")
        lines.Add("Customer: ACME LTD")
        lines.Add("")
        lines.Add("Item".PadRight(10) & "Description".PadRight(20) & "Qty".PadLeft(5) & "Amount".PadLeft(11))
        lines.Add("A100".PadRight(10) & "Widget".PadRight(20) & "2".PadLeft(5) & "10.50".PadLeft(11))
        lines.Add("B200".PadRight(10) & "Gadget".PadRight(20) & "1".PadLeft(5) & "5.25".PadLeft(11))
        lines.Add("")
        lines.Add("TOTAL".PadRight(35) & "15.75".PadLeft(10))
        File.WriteAllText(f & "/in/sales.txt", String.Join(vbCrLf, lines) & vbCrLf)
        Dim t As DataTable = SettingsTable()
        Dim key As String = "SALES REPORT"
        t.Rows.Add(key, "", "Title", key, "1", "1", "12", "0", "Sales", "", "", "0", "0")
        t.Rows.Add(key, "", "HeaderPivot", "Customer:", "2", "1", "9", "0", "", "", "", "0", "0")
        t.Rows.Add(key, "", "HeaderRef", "", "2", "11", "20", "0", "Customer", "", "", "0", "1")
        t.Rows.Add(key, "", "DetailPivot", ".", "5", "44", "1", "0", "", "", "", "0", "0")
        t.Rows.Add(key, "", "DetailColumn", "", "5", "1", "10", "0", "Item", "", "", "0", "1")
        t.Rows.Add(key, "", "DetailColumn", "", "5", "11", "20", "0", "Description", "", "", "0", "2")
        t.Rows.Add(key, "", "DetailColumn", "", "5", "31", "5", "0", "Qty", "", "", "0", "3")
        t.Rows.Add(key, "", "DetailColumn", "", "5", "36", "11", "0", "Amount", "", "", "0", "4")
        t.Rows.Add(key, "", "FooterPivot", "TOTAL", "8", "1", "5", "0", "", "", "", "0", "0")
        t.Rows.Add(key, "", "FooterRef", "", "8", "36", "10", "0", "Total", "", "", "0", "1")
        t.DataSet.WriteXml(f & "/sales_settings.xml")
        Return f & "/in/sales.txt"
    End Function

    ''' <summary>A comma-delimited export and the Delimited_ layout that matches it.</summary>
    Private Shared Function OrdersExport(ByVal f As String) As String
        File.WriteAllText(f & "/in/orders.csv", "ORDER_EXPORT" & vbCrLf & "Id,Name,Amount" & vbCrLf & "1,Apple,3.5" & vbCrLf & "2,Pear,4" & vbCrLf)
        Dim t As DataTable = SettingsTable()
        Dim title As String = "Delimited_" & "ORDER_EXPORT".PadRight(20) & "_Id,Name,Amount"
        t.Rows.Add(title, "", "Title", title, "1", "1", "1", "0", "Orders", ",", "1;2;3", "0", "0")
        t.DataSet.WriteXml(f & "/orders_settings.xml")
        Return f & "/in/orders.csv"
    End Function

    Private Shared Function SettingsTable() As DataTable
        Dim ds As New DataSet("Settings_XML")
        Dim t As DataTable = ds.Tables.Add("Settings_Row")
        For Each c As String In {"Report_Title", "Report_MyTitle", "Sel_Type", "Sel_Text", "Sel_Row", "Sel_Col", "Sel_Len",
                                 "Nbr_Char", "Sel_Label", "List_Name", "Sel_Ref", "Ref_Rows", "Ord_Nbr"}
            t.Columns.Add(c)
        Next
        Return t
    End Function

    <Fact>
    Public Sub FixedReportToXml()
        Dim f As String = Folder("xml")
        Dim input As String = SalesReport(f)
        Dim said As String = Convert(False, "XML", Win(input), Win(f & "/sales_settings.xml"), Win(f & "/out"), "")
        Dim xml As String = f & "/out/SALES REPORT Sales.xml"
        Assert.True(File.Exists(xml), said)
        Dim ds As New DataSet
        ds.ReadXml(xml)
        Assert.Equal("ACME LTD", ds.Tables("heading").Rows(0)("Customer"))
        Dim det As DataTable = ds.Tables("detail_values")
        Assert.Equal(2, det.Rows.Count)
        Assert.Equal("B200", det.Rows(1)("Item"))
        Assert.Equal("5.25", det.Rows(1)("Amount"))
        Assert.Equal("15.75", ds.Tables("footer").Rows(0)("Total"))
        Assert.True(File.Exists(input))
    End Sub
End Class
