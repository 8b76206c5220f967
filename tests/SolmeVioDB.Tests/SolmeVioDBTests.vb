' Tests SolmeVio_DB's database jobs end to end: each test writes a fixed-width report and its
' settings, runs the program through Convert, then reads the SQLite database back over ODBC with
' Rows. xUnit builds a new instance per test, so the constructor rebuilds the root, the database
' and the connection file before every test. Convert loads Runner into a fresh application domain
' and unloads it afterwards, so Module1's shared fields never carry over between runs. Parallel
' runs are turned off because every test uses the same root folder and database file.
Imports M = SolmeVio_DB.Module1

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs, in an application domain of its own (Module1 keeps its state as one run of the program
''' would), what SolmeVio_DB's Main runs once its licence check has passed (the check fails on this
''' machine): the paths Main sets first, the GenerateLog flag the check leaves, then Main_Run.
''' </summary>
Public Class Runner
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Runs inside the new domain, because the call arrives through a proxy; the paths use
    ''' backslashes, as Main builds them.
    ''' </summary>
    Public Sub Run(ByVal root As String, ByVal args() As String)
        M.RootDirectory = root
        M.LogRuntimeMain = root & "\Log\FSI_Runtime_DB.log"
        M.LogRuntime = root & "\Log\TempDB_logfile1"
        M.FSI_Parameters = root & "\SetFiles\FSI_Parameters.xml"
        ' The unknown-code test reads its expected messages from LogRuntimeMain, which relies on
        ' this flag being set.
        M.GenerateLog = True
        M.Main_Run(args)
    End Sub
End Class

''' <summary>
''' Each database job on a small text report and settings file made here, in a root of the test's
''' own holding the shipped FSI_Parameters.xml, a SQLite database made from the shipped
''' FSI_Database.sql, and a copy of the shipped FSI_Connection.xml whose file path points at it.
''' </summary>
Public Class SolmeVioDBTests
    Const Root As String = "/tmp/SolmeVioDB.Tests"
    ''' <summary>
    ''' The tests connect without the Provider=MSDASQL prefix that the program's own connection
    ''' string carries.
    ''' </summary>
    Const Odbc As String = "Driver=SQLite3;Database=" & Root & "/records.db"

    Public Sub New()
        ' Deleting the whole root gives every test an empty database, out folder and log.
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
        For Each d As String In {"SetFiles", "Log", "InputFiles", "in", "out"}
            Directory.CreateDirectory(Root & "/" & d)
        Next
        Dim shipped As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SetFiles") & "/"
        Using con As New OdbcConnection(Odbc)
            con.Open()
            For Each sql As String In File.ReadAllLines(shipped & "FSI_Database.sql")
                ' The script runs one line per statement, so each statement must fit on one line;
                ' blank lines are skipped.
                If sql.Trim <> "" Then Call New OdbcCommand(sql, con).ExecuteNonQuery()
            Next
        End Using
        File.Copy(shipped & "FSI_Parameters.xml", Root & "/SetFiles/FSI_Parameters.xml")
        Dim conns As New DataSet("FSI_Connections")
        conns.ReadXml(shipped & "FSI_Connection.xml")
        ' Only the first connection row is rewritten; its fourth column becomes the database this
        ' test built.
        conns.Tables("Connections").Rows(0)(3) = "Provider=MSDASQL;" & Odbc
        conns.WriteXml(Root & "/SetFiles/FSI_Connection.xml")
    End Sub

    Private Shared Sub Convert(ByVal ParamArray args() As String)
        ' Reusing the current setup information lets the new domain resolve the same assemblies,
        ' while Module1 starts with fresh shared state.
        Dim d As AppDomain = AppDomain.CreateDomain("SolmeVio_DB", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            ' Runner derives from MarshalByRefObject, so this returns a proxy and Run executes
            ' inside d.
            Dim r As Runner = CType(d.CreateInstanceAndUnwrap(GetType(Runner).Assembly.FullName, GetType(Runner).FullName), Runner)
            r.Run(Root, args)
        Finally
            ' The unload sits in Finally, so a failing run still drops the domain and its module
            ' state.
            AppDomain.Unload(d)
        End Try
    End Sub

    ''' <summary>
    ''' Fill opens and closes the connection itself; the loop at 150 also uses this for a DELETE,
    ''' which returns an empty table.
    ''' </summary>
    Private Shared Function Rows(ByVal sql As String) As DataTable
        Dim dt As New DataTable
        Using con As New OdbcConnection(Odbc)
            Call New OdbcDataAdapter(sql, con).Fill(dt)
        End Using
        Return dt
    End Function

    Shared ReadOnly Report As String = String.Join(vbCrLf, {
        "SALES REPORT".PadRight(40) & "Page: 1", "Customer: ACME LTD", "Invoice:  INV-7", "",
        "Item".PadRight(10) & "Description".PadRight(20) & "Qty".PadLeft(5) & "Amount".PadLeft(11),
        "A100".PadRight(10) & "Widget".PadRight(20) & "2".PadLeft(5) & "10.50".PadLeft(11),
        "B200".PadRight(10) & "Gadget".PadRight(20) & "1".PadLeft(5) & "5.25".PadLeft(11), "",
        "TOTAL".PadRight(35) & "15.75".PadLeft(10), ""})

    ''' <summary>
    ''' Writes the report (last written an hour ago, so the in-use wait is skipped) and its
    ''' settings; the heading values get the labels given, the DetailPivot the row span given.
    ''' </summary>
    Private Shared Sub Files(ByVal customerLabel As String, ByVal invoiceLabel As String, Optional ByVal detailRows As String = "0", Optional ByVal footer As Boolean = True)
        File.WriteAllText(Root & "/in/sales.txt", Report)
        File.SetLastWriteTime(Root & "/in/sales.txt", Now.AddHours(-1))
        Dim t As DataTable = SettingsTable()
        Dim key As String = "SALES REPORT"
        t.Rows.Add(key, "", "Title", key, "1", "1", "12", "0", "Sales", "", "", "0", "0")
        t.Rows.Add(key, "", "HeaderPivot", "Customer:", "2", "1", "9", "0", "", "", "", "0", "0")
        ' The label becomes the field name: "Customer" gives a Customer element, while "addr_code"
        ' and "doc_nbr" land in the fsidoc columns of those names.
        t.Rows.Add(key, "", "HeaderRef", "", "2", "11", "20", "0", customerLabel, "", "", "0", "1")
        t.Rows.Add(key, "", "HeaderRef", "", "3", "11", "10", "0", invoiceLabel, "", "", "1", "2")
        t.Rows.Add(key, "", "DetailPivot", ".", "6", "44", "1", "0", "", "", "", detailRows, "0")
        t.Rows.Add(key, "", "DetailColumn", "", "6", "1", "10", "0", "Item", "", "", "0", "3")
        t.Rows.Add(key, "", "DetailColumn", "", "6", "11", "20", "0", "Description", "", "", "0", "4")
        t.Rows.Add(key, "", "DetailColumn", "", "6", "31", "5", "0", "Qty", "", "", "0", "5")
        t.Rows.Add(key, "", "DetailColumn", "", "6", "36", "11", "0", "Amount", "", "", "0", "6")
        ' Omitting the footer lets the Save_As test check both layouts.
        If footer Then
            t.Rows.Add(key, "", "FooterPivot", "TOTAL", "9", "1", "5", "0", "", "", "", "0", "0")
            t.Rows.Add(key, "", "FooterRef", "", "9", "36", "10", "0", "Total", "", "", "0", "7")
        End If
        t.DataSet.WriteXml(Root & "/sales_settings.xml")
    End Sub

    Private Shared Function Args(ByVal type As String, ByVal code As String) As String()
        ' Places 4 to 6 stay empty here, and place 7 is the connection code; the Save_As test
        ' fills places 5 and 6.
        Return {type, Root & "\in\sales.txt", Root & "\sales_settings.xml", Root & "\out", "", "", "", code}
    End Function

    <Fact>
    Public Sub CsvConversionAddsFileslistRow()
        Files("Customer", "Invoice")
        Convert(Args("CSV", "FSI_DB"))

        Dim dt As DataTable = Rows("SELECT infilepath, infileload, outfiletype, outfilename, outfilepath, outfileload FROM fileslist")
        Assert.Equal(1, dt.Rows.Count)
        Dim r As DataRow = dt.Rows(0)
        ' infilepath is the InputFiles folder under the root, not the in folder the report was
        ' read from.
        Assert.Equal({Root & "\InputFiles", "CSV", Root & "\out"}, {r("infilepath"), r("outfiletype"), r("outfilepath")})
        Assert.Contains("Customer: ACME LTD", CStr(r("infileload")))
        ' outfileload must equal the written output file, whose name the row itself supplies.
        Assert.Equal(File.ReadAllText(Root & "/out/" & CStr(r("outfilename"))), r("outfileload"))
        Assert.Contains("Widget", CStr(r("outfileload")))
    End Sub

    <Fact>
    Public Sub XmlConversionStoresDocumentWithHeadingLabels()
        Files("Customer", "Invoice")
        Convert(Args("XML", "FSI_DB"))

        Dim dt As DataTable = Rows("SELECT doc_name, doc_nbr, file_load, fs_field1 FROM fsidoc")
        Assert.Equal(1, dt.Rows.Count)
        Dim r As DataRow = dt.Rows(0)
        ' The Title's key is followed by its ninth value, "Sales".
        Assert.Equal("SALES REPORT Sales", r("doc_name"))
        ' With no doc_nbr label, the number is built from "ID_" and the current year.
        Assert.StartsWith("ID_" & Now.Year & "_", CStr(r("doc_nbr")))
        Assert.Contains("<Customer>ACME LTD</Customer>", CStr(r("file_load")))
        Assert.Equal("Invoice", r("fs_field1"))
    End Sub

    <Fact>
    Public Sub DatasetConversionWithDocumentNumberStoresDocumentRow()
        Files("addr_code", "doc_nbr")
        Convert(Args("DATASET", "FSI_DB"))

        Dim dt As DataTable = Rows("SELECT doc_nbr, addr_code, load_type, file_dataset FROM fsidoc")
        Assert.Equal(1, dt.Rows.Count)
        Dim r As DataRow = dt.Rows(0)
        Assert.Equal({"INV-7", "ACME LTD", "DATASET"}, {r("doc_nbr"), r("addr_code"), r("load_type")})
        Assert.Contains("Gadget", CStr(r("file_dataset")))
        ' A job that carries a document number writes only to fsidoc.
        Assert.Equal(0, Rows("SELECT * FROM fileslist").Rows.Count)
    End Sub

    <Fact>
    Public Sub XmlSavedAsANamedFileStoresTheReportOfEachDocument()
        For Each footer As Boolean In {True, False}
            ' The constructor runs once per test, so fsidoc is cleared between the two passes.
            Rows("DELETE FROM fsidoc")
            Files("addr_code", "doc_nbr", "0", footer)
            Convert("XML", Root & "\in\sales.txt", Root & "\sales_settings.xml", Root & "\out", "", "Save_As", "saved.xml", "FSI_DB")

            Dim dt As DataTable = Rows("SELECT doc_nbr, file_load FROM fsidoc")
            Assert.Equal(1, dt.Rows.Count)
            Assert.Equal("INV-7", dt.Rows(0)("doc_nbr"))
            Assert.Contains("<report>", CStr(dt.Rows(0)("file_load")))
            Assert.Contains("<Description>Gadget</Description>", CStr(dt.Rows(0)("file_load")))
        Next
    End Sub

    <Fact>
    Public Sub DatasetConversionRunTwiceKeepsOneDocumentRow()
        Files("addr_code", "doc_nbr")
        Convert(Args("DATASET", "FSI_DB"))
        Files("addr_code", "doc_nbr")
        Convert(Args("DATASET", "FSI_DB"))

        ' The second run with the same INV-7 replaces the row instead of adding one.
        Assert.Equal(1, Rows("SELECT doc_nbr FROM fsidoc").Rows.Count)
    End Sub

    <Fact>
    Public Sub CsvConversionReadsWholeReportWhenDetailSpansTenRows()
        ' A ten-row detail span reaches past the report's last line, yet both items must still be
        ' read.
        Files("Customer", "Invoice", "10")
        Convert(Args("CSV", "FSI_DB"))

        Dim dt As DataTable = Rows("SELECT outfileload FROM fileslist")
        Assert.Equal(1, dt.Rows.Count)
        Assert.Contains("Gadget", CStr(dt.Rows(0)("outfileload")))
    End Sub

    <Fact>
    Public Sub DatasetConversionWithoutDocumentNumberAddsFileslistRow()
        Files("Customer", "Invoice")
        Convert(Args("DATASET", "FSI_DB"))

        Dim dt As DataTable = Rows("SELECT infileload, outfiletype, outfilepath FROM fileslist")
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal({"DATASET", Root & "\out"}, {dt.Rows(0)("outfiletype"), dt.Rows(0)("outfilepath")})
        Assert.Contains("Customer: ACME LTD", CStr(dt.Rows(0)("infileload")))
        ' With no doc_nbr label, a DATASET job goes to fileslist and leaves fsidoc empty.
        Assert.Equal(0, Rows("SELECT * FROM fsidoc").Rows.Count)
    End Sub

    <Fact>
    Public Sub UnknownConnectionCodeIsLoggedAndNothingWritten()
        Files("Customer", "Invoice")
        Convert(Args("CSV", "NO_SUCH_CODE"))

        ' The CSV path logs under "DB_Export 2"; the XML path below logs under DB_XML_Reports.
        Assert.Contains("DB_Export 2", File.ReadAllText(Root & "/Log/FSI_Runtime_DB.log"))
        Assert.Equal(0, Rows("SELECT * FROM fileslist").Rows.Count)

        Files("Customer", "Invoice")
        Convert(Args("XML", "NO_SUCH_CODE"))
        Assert.Contains("DB_XML_Reports", File.ReadAllText(Root & "/Log/FSI_Runtime_DB.log"))
        Assert.Equal(0, Rows("SELECT * FROM fsidoc").Rows.Count)
    End Sub

    ' A delimited export whose File Identifier is the heading right above its labels line.
    <Fact>
    Public Sub DelimitedFileUnderAHeadingConvertsItsDataRowsOnly()
        File.WriteAllText(Root & "/in/orders.csv", "ORDERS EXPORT 2026" & vbCrLf & "ORDER_ID,NAME,AMOUNT" & vbCrLf & "1,Apple,3.5" & vbCrLf & "2,Pear,4" & vbCrLf)
        File.SetLastWriteTime(Root & "/in/orders.csv", Now.AddHours(-1))
        Dim t As DataTable = SettingsTable()
        ' The heading has 18 characters and is padded to 20, then joined to the labels line by an
        ' underscore.
        Dim title As String = "Delimited_" & "ORDERS EXPORT 2026".PadRight(20) & "_ORDER_ID,NAME,AMOUNT"
        ' "," is the delimiter and "1;2;3" selects the columns; the ninth value "Orders" gives the
        ' output name Delimited_Orders.csv.
        t.Rows.Add(title, "", "Title", title, "1", "1", "1", "0", "Orders", ",", "1;2;3", "0", "0")
        t.DataSet.WriteXml(Root & "/orders_settings.xml")
        Convert("CSV", Root & "\in\orders.csv", Root & "\orders_settings.xml", Root & "\out", "", "", "", "FSI_DB")
        ' The heading line is dropped, and the labels line stays as the header.
        Assert.Equal({"ORDER_ID,NAME,AMOUNT", "1,Apple,3.5", "2,Pear,4"}, File.ReadAllLines(Root & "/out/Delimited_Orders.csv"))
    End Sub
End Class
