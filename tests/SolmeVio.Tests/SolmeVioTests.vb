<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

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
        ' A run that died keeps its Running_ marker, which holds its report back for an hour.
        For Each f As String In Directory.GetFiles(Root & "/InputFiles", "Running_sv007_*")
            File.Delete(f)
        Next
    End Sub

    Private Shared Function Win(ByVal p As String) As String
        Return p.Replace("/", "\")
    End Function

    Private Shared Function Convert(ByVal log As Boolean, ByVal ParamArray args() As String) As String
        Return SolmeVioBehindCheck.Convert(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SolmeVio.exe"), log, args)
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
    Private Shared Function SalesReport(ByVal f As String, Optional ByVal heading As Boolean = True) As String
        Dim lines As New List(Of String)
        lines.Add("SALES REPORT".PadRight(40) & "Page: 1")
        lines.Add("Customer: ACME LTD")
        lines.Add("")
        lines.Add("Item".PadRight(10) & "Description".PadRight(20) & "Qty".PadLeft(5) & "Amount".PadLeft(11))
        lines.Add("A100".PadRight(10) & "Widget".PadRight(20) & "2".PadLeft(5) & "10.50".PadLeft(11))
        lines.Add("B200".PadRight(10) & "Gadget".PadRight(20) & "1".PadLeft(5) & "5.25".PadLeft(11))
        lines.Add("")
        lines.Add("TOTAL".PadRight(35) & "15.75".PadLeft(10))
        File.WriteAllText(f & "/in/sv007_sales.txt", String.Join(vbCrLf, lines) & vbCrLf)
        Dim t As DataTable = SettingsTable()
        Dim key As String = "SALES REPORT"
        t.Rows.Add(key, "", "Title", key, "1", "1", "12", "0", "Sales", "", "", "0", "0")
        If heading Then
            t.Rows.Add(key, "", "HeaderPivot", "Customer:", "2", "1", "9", "0", "", "", "", "0", "0")
            t.Rows.Add(key, "", "HeaderRef", "", "2", "11", "20", "0", "Customer", "", "", "0", "1")
        End If
        t.Rows.Add(key, "", "DetailPivot", ".", "5", "44", "1", "0", "", "", "", "0", "0")
        t.Rows.Add(key, "", "DetailColumn", "", "5", "1", "10", "0", "Item", "", "", "0", "2")
        t.Rows.Add(key, "", "DetailColumn", "", "5", "11", "20", "0", "Description", "", "", "0", "3")
        t.Rows.Add(key, "", "DetailColumn", "", "5", "31", "5", "0", "Qty", "", "", "0", "4")
        t.Rows.Add(key, "", "DetailColumn", "", "5", "36", "11", "0", "Amount", "", "", "0", "5")
        t.Rows.Add(key, "", "FooterPivot", "TOTAL", "8", "1", "5", "0", "", "", "", "0", "0")
        t.Rows.Add(key, "", "FooterRef", "", "8", "36", "10", "0", "Total", "", "", "0", "6")
        t.DataSet.WriteXml(f & "/sales_settings.xml")
        Return f & "/in/sv007_sales.txt"
    End Function

    ''' <summary>A comma-delimited export under a heading, and the Delimited_ layout that takes that heading as its File Identifier.</summary>
    Private Shared Function OrdersExport(ByVal f As String) As String
        File.WriteAllText(f & "/in/sv007_orders.csv", "ORDERS EXPORT 2026" & vbCrLf & "ORDER_ID,NAME,AMOUNT" & vbCrLf & "1,Apple,3.5" & vbCrLf & "2,Pear,4" & vbCrLf)
        Dim t As DataTable = SettingsTable()
        Dim title As String = "Delimited_" & "ORDERS EXPORT 2026".PadRight(20) & "_ORDER_ID,NAME,AMOUNT"
        t.Rows.Add(title, "", "Title", title, "1", "1", "1", "0", "Orders", ",", "1;2;3", "0", "0")
        t.DataSet.WriteXml(f & "/orders_settings.xml")
        Return f & "/in/sv007_orders.csv"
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
    <Fact>
    Public Sub FixedReportToXmlWithDtd()
        Dim f As String = Folder("xmldtd")
        Dim input As String = SalesReport(f)
        Convert(False, "XMLDTD", Win(input), Win(f & "/sales_settings.xml"), Win(f & "/out"), "")
        Dim xml As String = File.ReadAllText(f & "/out/SALES REPORT Sales.xml")
        Assert.Contains("<!DOCTYPE report SYSTEM ""SALES REPORT Sales.dtd"">", xml)
        Dim dtd As String = File.ReadAllText(f & "/out/SALES REPORT Sales.dtd")
        Assert.Contains("<!ELEMENT subreport (heading?,detail_labels?,detail_values+,footer?)>", dtd)
        Assert.Contains("<!ELEMENT detail_values (Item,Description,Qty,Amount)>", dtd)
    End Sub

    <Fact>
    Public Sub FixedReportToXmlWithStylesheet()
        Dim f As String = Folder("xmlxsl")
        Dim input As String = SalesReport(f)
        Convert(False, "XMLXSL", Win(input), Win(f & "/sales_settings.xml"), Win(f & "/out"), "")
        Dim xml As String = File.ReadAllText(f & "/out/SALES REPORT Sales.xml")
        Assert.Contains("<?xml-stylesheet type=""text/xsl"" href=""\Dorvitia Stream\Dorvitia Stream Integration\XMLOutput\XSLT\SALES REPORT Sales.xslt""?>", xml)
        Assert.Contains("<Item>A100</Item>", xml)
    End Sub

    <Fact>
    Public Sub FixedReportToCsv()
        Dim f As String = Folder("csv")
        Dim input As String = SalesReport(f)
        Convert(False, "CSV", Win(input), Win(f & "/sales_settings.xml"), Win(f & "/out"), "")
        Assert.Equal({"Customer,Item,Description,Qty,Amount,Total", "ACME LTD,A100,Widget,2,10.50,15.75", "ACME LTD,B200,Gadget,1,5.25,15.75"},
                     File.ReadAllLines(f & "/out/SALES REPORT Sales.csv"))
    End Sub

    <Fact>
    Public Sub FixedReportToDataSet()
        Dim f As String = Folder("dataset")
        Dim input As String = SalesReport(f)
        Convert(False, "DATASET", Win(input), Win(f & "/sales_settings.xml"), Win(f & "/out"), "")
        Assert.Equal({"DataSet_SALES REPORT Sales.xml"}, Directory.GetFiles(f & "/out").Select(Function(x) Path.GetFileName(x)).ToArray())
        Dim ds As New DataSet
        ds.ReadXml(f & "/out/DataSet_SALES REPORT Sales.xml")
        Assert.Equal("ACME LTD", ds.Tables("HeaderTable").Rows(0)("Customer"))
        Assert.Equal(2, ds.Tables("DetailTable").Rows.Count)
        Assert.Equal(10.5, CDbl(ds.Tables("DetailTable").Rows(0)("Amount")))
        Assert.Equal(15.75, CDbl(ds.Tables("FooterTable").Rows(0)("Total")))
    End Sub

    <Fact>
    Public Sub DelimitedReportToXmlAndCsv()
        Dim f As String = Folder("delimited")
        Dim input As String = OrdersExport(f)
        Convert(False, "XML", Win(input), Win(f & "/orders_settings.xml"), Win(f & "/out"), "")
        Dim ds As New DataSet
        ds.ReadXml(f & "/out/Delimited_Orders.xml")
        Assert.Equal(2, ds.Tables("detail_values").Rows.Count)
        Assert.Equal("Pear", ds.Tables("detail_values").Rows(1)("NAME"))
        Convert(False, "CSV", Win(input), Win(f & "/orders_settings.xml"), Win(f & "/out"), "")
        Assert.Equal({"ORDER_ID,NAME,AMOUNT", "1,Apple,3.5", "2,Pear,4"}, File.ReadAllLines(f & "/out/Delimited_Orders.csv"))
    End Sub

    <Fact>
    Public Sub PdfExcelAndWordThroughTheReportEngine()
        Dim f As String = Folder("crystal")
        Dim input As String = SalesReport(f)
        ' The reports the engine loads: <title>.rpt, Excel_<title>.rpt, and DataSet_<title>.rpt when the
        ' data file is named after the input (Input_File).
        Directory.CreateDirectory(Root & "/CrystalReports")
        For Each rpt As String In {"SALES REPORT Sales", "Excel_SALES REPORT Sales", "DataSet_SALES REPORT Sales"}
            File.WriteAllText(Root & "/CrystalReports/" & rpt & ".rpt", "")
        Next
        Convert(False, "PDF", Win(input), Win(f & "/sales_settings.xml"), Win(f & "/out"), "")
        Convert(False, "EXCEL", Win(input), Win(f & "/sales_settings.xml"), Win(f & "/out"), "")
        Convert(False, "WORD", Win(input), Win(f & "/sales_settings.xml"), Win(f & "/out"), "", "Input_File")
        Assert.Equal({"SALES REPORT Sales.pdf", "SALES REPORT Sales.xls", "sv007_sales.doc"}, Names(f & "/out"))
        For Each file_out As String In Directory.GetFiles(f & "/out")
            Dim ds As New DataSet
            ds.ReadXml(file_out)
            Assert.Equal("Gadget", ds.Tables("DetailTable").Rows(1)("Description"))
        Next
    End Sub
    Private Shared Function Names(ByVal folder As String) As String()
        Return Directory.GetFiles(folder).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x).ToArray()
    End Function

    <Fact>
    Public Sub NamingOptionsExtendInputFileAndSaveAs()
        Dim f As String = Folder("naming")
        Dim input As String = SalesReport(f)
        Dim args() As String = {"XML", Win(input), Win(f & "/sales_settings.xml"), Win(f & "/out"), "", "Extend"}
        Convert(False, args)
        Assert.Matches("^SALES REPORT Sales_\d{4}_\d+_\d+_\d+_\d+_\d+_\d+\.xml$", Names(f & "/out").Single())
        File.Delete(Directory.GetFiles(f & "/out").Single())
        args(5) = "Input_File"
        Convert(False, args)
        Assert.Equal({"sv007_sales.xml"}, Names(f & "/out"))
        Convert(False, "CSV", Win(input), Win(f & "/sales_settings.xml"), Win(f & "/out"), "", "Save_As", "Monthly.txt")
        Assert.Equal({"Monthly.csv", "sv007_sales.xml"}, Names(f & "/out"))
        Assert.StartsWith("Customer,Item", File.ReadAllText(f & "/out/Monthly.csv"))
    End Sub

    <Fact>
    Public Sub InputIsDeletedOrMovedToTheArchive()
        Dim f As String = Folder("disposal")
        Dim input As String = SalesReport(f)
        Convert(False, "XML", Win(input), Win(f & "/sales_settings.xml"), Win(f & "/out"), "", "", "", "DelInput")
        Assert.False(File.Exists(input))
        Assert.Equal({"SALES REPORT Sales.xml"}, Names(f & "/out"))
        SalesReport(f)
        Directory.CreateDirectory(f & "/archive")
        Convert(False, "CSV", Win(input), Win(f & "/sales_settings.xml"), Win(f & "/out"), "", "", "", "MoveInput", Win(f & "/archive"))
        Assert.False(File.Exists(input))
        Assert.Equal({"sv007_sales.txt"}, Names(f & "/archive"))
        Assert.Equal({"SALES REPORT Sales.csv", "SALES REPORT Sales.xml"}, Names(f & "/out"))
    End Sub

    <Fact>
    Public Sub RunIsLoggedWhenGenerateLogIsOn()
        Dim f As String = Folder("log")
        Dim input As String = SalesReport(f)
        Convert(True, "XML", Win(input), Win(f & "/sales_settings.xml"), Win(f & "/out"), "")
        Dim line As String = "    Output File     : " & Win(f & "/out") & "\SALES REPORT Sales.xml"
        Assert.Contains(line, File.ReadAllLines(Root & "/Log/ZenneNor.log"))
        Assert.Contains(line, File.ReadAllLines(Root & "/Log/FSI_Batch.log"))
        Assert.Empty(Directory.GetFiles(Root & "/Log", "Temp_*").Where(Function(x) File.ReadAllText(x).Contains(Win(f))))
    End Sub

    <Fact>
    Public Sub ReportWithoutLayoutGetsAWarningPage()
        Dim f As String = Folder("warning")
        Dim input As String = OrdersExport(f)
        SalesReport(f)
        Dim said As String = Convert(False, "XML", Win(input), Win(f & "/sales_settings.xml"), Win(f & "/out"), "")
        Assert.Contains("Report Settings: not found", said)
        Dim page As String = File.ReadAllText(Directory.GetFiles(f & "/out", "Dorvitia Stream Warning_*.html").Single())
        Assert.Contains("The report - sv007_orders.csv - can not be converted", page)
        Assert.Contains(File.ReadAllLines(Root & "/SetFiles/ZenneNor_Warning.txt")(0), page)
        Assert.Contains("1,Apple,3.5 </br>", page)
        Assert.Single(Directory.GetFiles(f & "/out"))
    End Sub

    <Fact>
    Public Sub WrongArgumentsConvertNothing()
        Dim f As String = Folder("arguments")
        Dim input As String = SalesReport(f)
        Assert.Contains("Wrong number of arguments", Convert(False, "XML", Win(input), Win(f & "/sales_settings.xml")))
        Dim said As String = Convert(False, "HTML", Win(input), Win(f & "/sales_settings.xml"), Win(f & "/out"), "")
        Assert.Contains("The output type must be: XML, XMLDTD, XMLXSL, CSV, DATASET, PDF, EXCEL, WORD", said)
        Assert.Empty(Directory.GetFiles(f & "/out"))
        Assert.True(File.Exists(input))
    End Sub
    <Fact>
    Public Sub FooterIsWrittenWithoutAHeading()
        Dim f As String = Folder("noheading")
        Dim input As String = SalesReport(f, heading:=False)
        Convert(False, "XML", Win(input), Win(f & "/sales_settings.xml"), Win(f & "/out"), "")
        Dim ds As New DataSet
        ds.ReadXml(f & "/out/SALES REPORT Sales.xml")
        Assert.Equal(2, ds.Tables("detail_values").Rows.Count)
        Assert.Equal("15.75", ds.Tables("footer").Rows(0)("Total"))
    End Sub
    <Fact>
    Public Sub HeadingValueTenLinesBelowItsPivot()
        Dim f As String = Folder("span")
        File.WriteAllText(f & "/in/sv007_sales.txt", "SALES REPORT" & vbCrLf & "Customer: ACME LTD" & vbCrLf & New String(CChar(vbLf), 9).Replace(vbLf, vbCrLf) &
                          "Region:   NORTH" & vbCrLf & "A100".PadRight(42) & "0.50" & vbCrLf)
        Dim t As DataTable = SettingsTable()
        Dim key As String = "SALES REPORT"
        t.Rows.Add(key, "", "Title", key, "1", "1", "12", "0", "Sales", "", "", "0", "0")
        t.Rows.Add(key, "", "HeaderPivot", "Customer:", "2", "1", "9", "0", "", "", "", "0", "0")
        t.Rows.Add(key, "", "HeaderRef", "", "2", "11", "20", "0", "Region", "", "", "10", "1")
        t.Rows.Add(key, "", "DetailPivot", ".", "13", "44", "1", "0", "", "", "", "0", "0")
        t.Rows.Add(key, "", "DetailColumn", "", "13", "1", "10", "0", "Item", "", "", "0", "2")
        t.DataSet.WriteXml(f & "/span_settings.xml")
        For Each ty As String In {"XML", "CSV"}
            Convert(False, ty, Win(f & "/in/sv007_sales.txt"), Win(f & "/span_settings.xml"), Win(f & "/out"), "")
        Next
        Assert.Contains("<Region>NORTH</Region>", File.ReadAllText(f & "/out/SALES REPORT Sales.xml"))
        Assert.Equal({"Region,Item", "NORTH,A100"}, File.ReadAllLines(f & "/out/SALES REPORT Sales.csv"))
    End Sub
    <Fact>
    Public Sub MoveInputWithoutAnArchiveFolderKeepsTheInput()
        Dim f As String = Folder("noarchive")
        Dim input As String = SalesReport(f)
        Try
            Convert(False, "CSV", Win(input), Win(f & "/sales_settings.xml"), Win(f & "/out"), "", "", "", "MoveInput")
            Assert.True(File.Exists(input))
            Assert.Equal({"SALES REPORT Sales.csv"}, Names(f & "/out"))
        Finally
            If File.Exists("/sv007_sales.txt") Then File.Delete("/sv007_sales.txt")
        End Try
    End Sub
    <Fact>
    Public Sub ARunHeldBackByAFreshMarkerLeavesTheMarker()
        Dim f As String = Folder("marker")
        Dim input As String = SalesReport(f)
        Dim marker As String = Root & "/InputFiles/Running_sv007_sales.txt"
        File.WriteAllText(marker, "Created: " & Now)
        Try
            Convert(False, "XML", Win(input), Win(f & "/sales_settings.xml"), Win(f & "/out"), "")
            Assert.Empty(Directory.GetFiles(f & "/out"))
            Assert.True(File.Exists(marker))
        Finally
            File.Delete(marker)
        End Try
    End Sub
    <Fact>
    Public Sub FooterReferenceThatFailsOnALaterFooterIsLeftEmpty()
        Dim f As String = Folder("footnote")
        Dim input As String = SalesReport(f)
        File.WriteAllText(input, "SALES REPORT" & vbCrLf & "Customer: ACME LTD" & vbCrLf & "A100".PadRight(42) & "0.50" & vbCrLf & "NOTE ALPHA" & vbCrLf &
                          "TOTAL     0.50" & vbCrLf & "Customer: BETA INC" & vbCrLf & "B200".PadRight(42) & "5.25" & vbCrLf & "TOTAL     5.25" & vbCrLf)
        Dim t As DataTable = SettingsTable()
        Dim key As String = "SALES REPORT"
        t.Rows.Add(key, "", "Title", key, "1", "1", "12", "0", "Sales", "", "", "0", "0")
        t.Rows.Add(key, "", "HeaderPivot", "Customer:", "2", "1", "9", "0", "", "", "", "0", "0")
        t.Rows.Add(key, "", "HeaderRef", "", "2", "11", "20", "0", "Customer", "", "", "0", "1")
        t.Rows.Add(key, "", "DetailPivot", ".", "3", "44", "1", "0", "", "", "", "0", "0")
        t.Rows.Add(key, "", "DetailColumn", "", "3", "1", "10", "0", "Item", "", "", "0", "2")
        t.Rows.Add(key, "", "FooterPivot", "TOTAL", "5", "1", "5", "0", "", "", "", "0", "0")
        t.Rows.Add(key, "", "FooterRef", "", "4", "1", "10", "0", "Note", "", "", "-1", "3")
        t.Rows.Add(key, "", "FooterRef", "", "5", "11", "4", "0", "Total", "", "", "0", "4")
        t.DataSet.WriteXml(f & "/note_settings.xml")
        For Each ty As String In {"XML", "CSV"}
            Convert(False, ty, Win(input), Win(f & "/note_settings.xml"), Win(f & "/out"), "")
        Next
        Dim ds As New DataSet
        ds.ReadXml(f & "/out/SALES REPORT Sales.xml")
        Assert.Equal({"NOTE ALPHA", ""}, ds.Tables("footer").Rows.Cast(Of DataRow).Select(Function(r) r("Note").ToString()).ToArray())
        Assert.Equal({"Customer,Item,Note,Total", "ACME LTD,A100,NOTE ALPHA,0.50", "BETA INC,B200,,5.25"}, File.ReadAllLines(f & "/out/SALES REPORT Sales.csv"))
    End Sub
End Class
