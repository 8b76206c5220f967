Imports System.Reflection
Imports M = SolmeVio_DB.Module1

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' SolmeVio_DB's Main stops at the licence check on this machine, so the tests begin behind it: they
' set the globals Main sets from its arguments and call the database routines Main calls after a
' conversion, on a SQLite database made here from the shipped SetFiles/FSI_Database.sql and named
' by a copy of the shipped SetFiles/FSI_Connection.xml.
Public Class SolmeVioDBTests
    Const Root As String = "/tmp/SolmeVioDB.Tests"
    Const Odbc As String = "Driver=SQLite3;Database=" & Root & "/records.db"

    Public Sub New()
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
        For Each d As String In {"SetFiles", "Log", "InputFiles", "out"}
            Directory.CreateDirectory(Root & "/" & d)
        Next
        Dim shipped As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SetFiles") & "/"
        Using con As New OdbcConnection(Odbc)
            con.Open()
            For Each sql As String In File.ReadAllLines(shipped & "FSI_Database.sql")
                If sql.Trim <> "" Then Call New OdbcCommand(sql, con).ExecuteNonQuery()
            Next
        End Using
        Dim conns As New DataSet("FSI_Connections")
        conns.ReadXml(shipped & "FSI_Connection.xml")
        conns.Tables("Connections").Rows(0)(3) = "Provider=MSDASQL;" & Odbc
        conns.WriteXml(Root & "/SetFiles/FSI_Connection.xml")
        File.WriteAllText(Root & "/InputFiles/tmp_filex1", "SALES REPORT" & vbCrLf & "North  12" & vbCrLf)
        M.RootDirectory = Root
        M.LogRuntime = Root & "\Log\TempDB_logfile1"
        M.GenerateLog = True
        M.save_doc = Nothing
        SetConnectCode(conns.Tables("Connections").Rows(0)(0))
    End Sub

    ' Connect_Code is private: Main sets it from argument 7.
    Private Shared Sub SetConnectCode(code As String)
        GetType(M).GetField("Connect_Code", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, code)
    End Sub

    Private Shared Function Rows(sql As String) As DataTable
        Dim dt As New DataTable
        Using con As New OdbcConnection(Odbc)
            Call New OdbcDataAdapter(sql, con).Fill(dt)
        End Using
        Return dt
    End Function

    <Fact>
    Public Sub CsvConversionAddsFileslistRow()
        File.WriteAllText(Root & "/out/Sales.csv", "Region;Amount" & vbCrLf & "North;12" & vbCrLf)
        M.DB_Export("CSV", Root & "\InputFiles\tmp_filex1", Root & "\out\Sales.csv")

        Dim dt As DataTable = Rows("SELECT infilename, infilepath, infileload, outfiletype, outfilename, outfilepath, outfileload FROM fileslist")
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal({"tmp_filex1", Root & "\InputFiles", "SALES REPORT" & vbCrLf & "North  12" & vbCrLf, "CSV", "Sales.csv", Root & "\out",
                      "Region;Amount" & vbCrLf & "North;12" & vbCrLf}, dt.Rows(0).ItemArray)
    End Sub

    <Fact>
    Public Sub XmlConversionStoresDocumentWithHeadingLabels()
        Dim xml As String = "<?xml version=""1.0"" standalone=""yes""?>" & vbCrLf & "<report>" & vbCrLf & "     <subreport>" & vbCrLf &
            "          <heading>" & vbCrLf &
            "               <Invoice_Lbl>Invoice</Invoice_Lbl>" & vbCrLf & "               <Invoice>1001</Invoice>" & vbCrLf &
            "               <Customer_Lbl>Customer</Customer_Lbl>" & vbCrLf & "               <Customer>ACME</Customer>" & vbCrLf &
            "               <Region_Lbl>Region</Region_Lbl>" & vbCrLf & "               <Region>North</Region>" & vbCrLf &
            "          </heading>" & vbCrLf & "          <detail_labels>" & vbCrLf & "               <Item_Lbl>Item</Item_Lbl>" & vbCrLf &
            "          </detail_labels>" & vbCrLf & "     </subreport>" & vbCrLf & "</report>" & vbCrLf
        File.WriteAllText(Root & "/out/Sales.v1.xml", xml)
        M.DB_XML_Reports("XML", Root & "\InputFiles\tmp_filex1", Root & "\out\Sales.v1.xml")

        Dim dt As DataTable = Rows("SELECT doc_name, doc_nbr, addr_code, file_load, fs_field1, fs_field2, fs_field3 FROM fsidoc")
        Assert.Equal(1, dt.Rows.Count)
        Dim r As DataRow = dt.Rows(0)
        Assert.Equal("Sales", r("doc_name"))
        Assert.StartsWith("ID_" & Now.Year & "_", CStr(r("doc_nbr")))
        Assert.Equal(xml, r("file_load"))
        Assert.Equal({"Customer", "Region", ""}, {r("fs_field1"), r("fs_field2"), r("fs_field3")})
    End Sub

    ' The Save_As path: save_doc is argument 6, the output holds two documents.
    <Fact>
    Public Sub DatasetConversionWithDocumentNumbersStoresOneRowPerDocument()
        Dim ds As New DataSet("NewDataSet")
        Dim h As DataTable = ds.Tables.Add("HeaderTable")
        h.Columns.Add("Header_ID", GetType(Integer))
        For Each c As String In {"doc_nbr", "addr_code", "fs_field1"}
            h.Columns.Add(c)
        Next
        h.Rows.Add(1, "D1", "C9", "North")
        h.Rows.Add(2, "D2", "C7", "South")
        Dim d As DataTable = ds.Tables.Add("DetailTable")
        d.Columns.Add("Detail_ID", GetType(Integer))
        d.Columns.Add("Item")
        d.Rows.Add(1, "bolts")
        d.Rows.Add(2, "nuts")
        Dim f As DataTable = ds.Tables.Add("FooterTable")
        f.Columns.Add("Footer_ID", GetType(Integer))
        f.Columns.Add("Total")
        f.Rows.Add(1, "10")
        f.Rows.Add(2, "20")
        ds.WriteXml(Root & "/out/Sales.xml", XmlWriteMode.WriteSchema)
        M.save_doc = "Sales.xml"
        M.DB_XML_DATASET_Export("DATASET", Root & "\InputFiles\tmp_filex1", Root & "\out\Sales.xml")

        Dim dt As DataTable = Rows("SELECT doc_name, doc_nbr, addr_code, load_type, fs_field1, file_dataset FROM fsidoc ORDER BY doc_nbr")
        Assert.Equal(2, dt.Rows.Count)
        Assert.Equal({"Sales", "D1", "C9", "DATASET", "North"}, dt.Rows(0).ItemArray.Take(5).ToArray())
        Assert.Equal({"Sales", "D2", "C7", "DATASET", "South"}, dt.Rows(1).ItemArray.Take(5).ToArray())
        Assert.Contains("<Item>bolts</Item>", CStr(dt.Rows(0)("file_dataset")))
        Assert.DoesNotContain("nuts", CStr(dt.Rows(0)("file_dataset")))
        Assert.Contains("<Total>20</Total>", CStr(dt.Rows(1)("file_dataset")))
    End Sub

    <Fact>
    Public Sub DatasetConversionWithoutDocumentNumbersAddsFileslistRow()
        Dim ds As New DataSet("NewDataSet")
        Dim h As DataTable = ds.Tables.Add("HeaderTable")
        h.Columns.Add("Header_ID", GetType(Integer))
        h.Columns.Add("Region")
        h.Rows.Add(1, "North")
        ds.WriteXml(Root & "/out/Regions.xml", XmlWriteMode.WriteSchema)
        M.DB_XML_DATASET_Export("DATASET", Root & "\InputFiles\tmp_filex1", Root & "\out\Regions.xml")

        Dim dt As DataTable = Rows("SELECT infilename, infilepath, infileload, outfiletype, outfilename, outfilepath FROM fileslist")
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal({"tmp_filex1", Root & "\InputFiles", "SALES REPORT" & vbCrLf & "North  12" & vbCrLf, "DATASET", "Regions.xml", Root & "\out"},
                     dt.Rows(0).ItemArray)
        Assert.Equal(0, Rows("SELECT * FROM fsidoc").Rows.Count)
    End Sub

    <Fact>
    Public Sub UnknownConnectionCodeIsLoggedAndNothingWritten()
        File.WriteAllText(Root & "/out/Sales.csv", "Region;Amount" & vbCrLf)
        SetConnectCode("NO_SUCH_CODE")
        M.DB_Export("CSV", Root & "\InputFiles\tmp_filex1", Root & "\out\Sales.csv")

        Assert.Contains("DB_Export 2", File.ReadAllText(Root & "/Log/TempDB_logfile1"))
        Assert.Equal(0, Rows("SELECT * FROM fileslist").Rows.Count)
    End Sub
End Class
