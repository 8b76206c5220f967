' Runs SolmeVio_DB_TB's conversion (Main_Run: what Main runs once the licence check has passed; it
' stops on this machine, so the tests set the flags it would leave) on a text report and settings made
' here, under the root the program computes under Mono, and reads back the rows its Create_Table wrote
' into a SQLite database made by the test (SQLite3 ODBC driver).
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

Public Class SolmeVioDBTBTests
    Const Root As String = "/Dorvitia Stream/Dorvitia Stream Integration"
    Const Code As String = "TB005_TEST"
    Const InDir As String = "/tmp/tb005_in"
    Const OutDir As String = "/tmp/tb005_out"
    Const Db As String = "/tmp/tb005.db"
    Const Table As String = "TB005_STOCK_REPORT_Stock"

    Public Sub New()
        For Each d As String In {"/SetFiles", "/InputFiles", "/Log", "/DataType/TableType"}
            Directory.CreateDirectory(Root & d)
        Next
        If Directory.Exists(OutDir) Then Directory.Delete(OutDir, True)
        Directory.CreateDirectory(OutDir)
        Directory.CreateDirectory(InDir)
        If File.Exists(Db) Then File.Delete(Db)
        If File.Exists(TableType()) Then File.Delete(TableType())
        ' A run that died keeps its Running_ marker, which holds the report back for an hour.
        File.Delete(Root & "/InputFiles/Running_tb005_stock.txt")
        AddConnection()
        WriteSettings()
        ' What Main sets before its licence check, and the flags a passed check leaves.
        SolmeVio_DB_TB.Module1.RootDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\Dorvitia Stream\Dorvitia Stream Integration"
        SolmeVio_DB_TB.Module1.LogRuntimeMain = SolmeVio_DB_TB.Module1.RootDirectory & "\Log\FSI_Runtime_DB_TB.log"
        SolmeVio_DB_TB.Module1.LogRuntime = SolmeVio_DB_TB.Module1.RootDirectory & "\Log\TempTB_logfile_test"
        SolmeVio_DB_TB.Module1.FSI_Parameters = SolmeVio_DB_TB.Module1.RootDirectory & "\SetFiles\FSI_Parameters.xml"
        SolmeVio_DB_TB.Module1.GenerateLog = True
        SolmeVio_DB_TB.Module1.YearRepVar = Now.Year
        ' Main_Run adds the layout's rows to a module data set, which keeps those of earlier runs.
        CType(GetType(SolmeVio_DB_TB.Module1).GetField("ds_set", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), DataSet).Clear()
    End Sub

    Private Function TableType() As String
        Return Root & "/DataType/TableType/" & Table & ".xml"
    End Function

    ' Adds (or replaces) this test's row in the shipped FSI_Connection.xml, keeping the other rows.
    Private Sub AddConnection()
        Dim f As String = Root & "/SetFiles/FSI_Connection.xml"
        Dim ds As New DataSet("FSI_Connections")
        If File.Exists(f) Then ds.ReadXml(f)
        Dim t As DataTable = ds.Tables("Connections")
        If t Is Nothing Then
            t = ds.Tables.Add("Connections")
            For Each c As String In {"Connection_Name", "Description", "Encrypted", "Connection_String"}
                t.Columns.Add(c)
            Next
        End If
        For Each r As DataRow In t.Select()
            If CStr(r(0)) = Code Then t.Rows.Remove(r)
        Next
        t.Rows.Add(Code, "SolmeVio_DB_TB tests", "False", "Provider=MSDASQL;Driver=SQLite3;Database=" & Db)
        ds.WriteXml(f)
    End Sub

    ' The layout as ZenneNor saves it (Settings_Row, 13 columns read by position; Ord_Nbr is the CSV
    ' column); extra rows start at Sel_Type.
    Private Sub WriteSettings(ParamArray extra As Object()())
        Dim t As DataTable = SettingsTable()
        Dim title As String = "TB005 STOCK REPORT"
        t.Rows.Add(title, "Stock", "Title", title, 1, 1, 18, 0, "Stock", "", "", 0, 0)
        t.Rows.Add(title, "Stock", "HeaderPivot", "Region:", 2, 1, 7, 0, "", "", "", 0, 0)
        t.Rows.Add(title, "Stock", "HeaderRef", "NORTH", 2, 9, 10, 0, "Region", "", "", 0, 1)
        t.Rows.Add(title, "Stock", "DetailPivot", "LN", 4, 1, 2, 0, "", "", "", 0, 0)
        t.Rows.Add(title, "Stock", "DetailColumn", "A100", 4, 6, 4, 0, "Code", "", "", 0, 2)
        t.Rows.Add(title, "Stock", "DetailColumn", "12", 4, 10, 6, 0, "Qty", "", "", 0, 3)
        t.Rows.Add(title, "Stock", "DetailColumn", "150.50", 4, 16, 9, 0, "Amount", "", "", 0, 4)
        For Each r As Object() In extra
            t.Rows.Add(New Object() {title, "Stock"}.Concat(r).ToArray())
        Next
        t.DataSet.WriteXml(InDir & "/TB005_Settings.xml")
    End Sub

    ' The labels line and one LN line per item.
    Private Function ItemLines(ParamArray items() As String) As String
        Dim text As String = "ITEM CODE   QTY   AMOUNT" & vbCrLf
        For Each item As String In items
            Dim v() As String = item.Split(" "c)
            text &= "LN   " & v(0).PadRight(4) & v(1).PadLeft(6) & v(2).PadLeft(9) & vbCrLf
        Next
        Return text
    End Function

    ' Writes the report (one LN line per item) and runs the conversion as the batch line does.
    Private Sub RunConversion(outputType As String, connection As String, ParamArray items() As String)
        RunReport("TB005 STOCK REPORT" & vbCrLf & "Region: NORTH" & vbCrLf & ItemLines(items), outputType, connection)
    End Sub

    ' Arguments 8 and 9 are DelInput or MoveInput and the archive folder.
    Private Sub RunReport(text As String, outputType As String, connection As String, Optional move As String = "", Optional archive As String = "")
        File.WriteAllText(InDir & "/tb005_stock.txt", text)
        ' Older than 10 minutes: the in-use wait of Main_Run is not needed.
        File.SetLastWriteTime(InDir & "/tb005_stock.txt", Now.AddHours(-1))
        SolmeVio_DB_TB.Module1.Main_Run({outputType, InDir & "\tb005_stock.txt", InDir & "/TB005_Settings.xml", OutDir, "", "", "", connection, move, archive})
    End Sub

    Private Function Query(sql As String) As DataTable
        Using c As New OdbcConnection("Driver=SQLite3;Database=" & Db)
            Dim t As New DataTable
            Dim a As New OdbcDataAdapter(sql, c)
            a.Fill(t)
            Return t
        End Using
    End Function

    Private Function Rows(sql As String) As String()
        Return Query(sql).Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray.Select(Function(x) Convert.ToString(x, Globalization.CultureInfo.InvariantCulture)))).ToArray()
    End Function

    <Fact>
    Public Sub XmlConversionCreatesAndFillsItsTable()
        RunConversion("XML", Code, "A100 12 150.50", "B200 3 20.00")
        Assert.True(File.Exists(OutDir & "/TB005 STOCK REPORT Stock.xml"))
        Assert.Equal({"NORTH|A100|12|150.5", "NORTH|B200|3|20"},
                     Rows("SELECT [Region],[Code],[Qty],[Amount] FROM " & Table & " ORDER BY [Code]"))
    End Sub

    <Fact>
    Public Sub DatasetConversionCreatesAndFillsItsTable()
        RunConversion("DATASET", Code, "A100 12 150.50", "B200 3 20.00")
        Assert.True(File.Exists(OutDir & "/DataSet_TB005 STOCK REPORT Stock.xml"))
        Assert.Equal({"NORTH|A100|12|150.5", "NORTH|B200|3|20"},
                     Rows("SELECT [Region],[Code],[Qty],[Amount] FROM DataSet_" & Table & " ORDER BY [Code]"))
    End Sub

    ' DataType/TableType/<table>.xml as ZenneNor's table field types screen saves it.
    Private Sub WriteTableType(append As String, ParamArray fields() As String)
        Dim ds As New DataSet("FS_TableFieldsType")
        Dim t As DataTable = ds.Tables.Add("FS_Table_Row")
        For Each c As String In {"Field_Name", "Field_Type", "Unique_Index", "CreateAppTable", "CreateAppTableOnly"}
            t.Columns.Add(c)
        Next
        For Each f As String In fields
            Dim v() As String = f.Split(" "c)
            t.Rows.Add(v(0), v(1), v(2), append, "no")
        Next
        ds.WriteXml(TableType())
    End Sub

    <Fact>
    Public Sub TableTypeFileChangesColumnTypes()
        WriteTableType("no", "Qty Decimal false", "Amount String false")
        RunConversion("XML", Code, "A100 12 150.50", "B200 3 20.00")
        Assert.Equal({"FS_Date|datetime", "Region|varchar(255)", "Code|varchar(255)", "Qty|decimal(18,6)", "Amount|varchar(255)"},
                     Rows("SELECT name, type FROM pragma_table_info('" & Table & "')"))
        Assert.Equal({"A100|150.50", "B200|20.00"}, Rows("SELECT [Code],[Amount] FROM " & Table & " ORDER BY [Code]"))
    End Sub

    <Fact>
    Public Sub AppendTableKeepsOneRowPerKeyAcrossRuns()
        WriteTableType("yes", "Code String true")
        RunConversion("XML", Code, "A100 12 150.50", "B200 3 20.00")
        RunConversion("XML", Code, "A100 15 99.00", "C300 7 70.00")
        Assert.Equal({"A100|15|99", "B200|3|20", "C300|7|70"},
                     Rows("SELECT [Code],[Qty],[Amount] FROM " & Table & "_APP ORDER BY [Code]"))
        Assert.Equal({"A100|15", "C300|7"}, Rows("SELECT [Code],[Qty] FROM " & Table & " ORDER BY [Code]"))
    End Sub

    <Fact>
    Public Sub MissingConnectionCodeStopsTheRun()
        RunConversion("XML", "NO_SUCH_CODE", "A100 12 150.50")
        Assert.Empty(Rows("SELECT name FROM sqlite_master WHERE type = 'table'"))
        File.Delete(OutDir & "/TB005 STOCK REPORT Stock.xml")
        RunConversion("XML", " ", "A100 12 150.50")
        Assert.False(File.Exists(OutDir & "/TB005 STOCK REPORT Stock.xml"))
    End Sub

    ' A header reference 10 lines below its pivot makes the window span 30 lines.
    <Fact>
    Public Sub HeaderReferenceTenLinesBelowItsPivotKeepsEveryDetailRow()
        WriteSettings({"HeaderRef", "SMITH", 12, 10, 5, 0, "Manager", "", "", 10, 5})
        RunReport("TB005 STOCK REPORT" & vbCrLf & "Region: NORTH" & vbCrLf & String.Concat(Enumerable.Repeat(vbCrLf, 9)) & "Manager: SMITH" & vbCrLf &
                  ItemLines("A100 12 150.50", "B200 3 20.00"), "XML", Code)
        Assert.Equal({"NORTH|SMITH|A100|12|150.5", "NORTH|SMITH|B200|3|20"},
                     Rows("SELECT [Region],[Manager],[Code],[Qty],[Amount] FROM " & Table & " ORDER BY [Code]"))
    End Sub

    <Fact>
    Public Sub MoveInputWithoutAnArchiveFolderKeepsTheReport()
        If Directory.Exists("/tmp/tb005_noarch") Then Directory.Delete("/tmp/tb005_noarch", True)
        RunReport("TB005 STOCK REPORT" & vbCrLf & "Region: NORTH" & vbCrLf & ItemLines("A100 12 150.50"), "XML", Code, "MoveInput", "/tmp/tb005_noarch")
        Assert.True(File.Exists(InDir & "/tb005_stock.txt"))
    End Sub

    ' The Items line sits above TOTAL in the first group only.
    <Fact>
    Public Sub MissingLineAboveAFooterLeavesItsFieldEmpty()
        WriteSettings({"FooterPivot", "TOTAL", 6, 1, 5, 0, "", "", "", 0, 0}, {"FooterRef", "1", 5, 8, 3, 0, "Items", "", "", -1, 5},
                      {"FooterRef", "12", 6, 8, 4, 0, "Total", "", "", 0, 6})
        RunReport("TB005 STOCK REPORT" & vbCrLf & "Region: NORTH" & vbCrLf & ItemLines("A100 12 150.50") & "Items: 1" & vbCrLf & "TOTAL  12" & vbCrLf &
                  "Region: SOUTH" & vbCrLf & ItemLines("B200 3 20.00") & "TOTAL  3" & vbCrLf, "CSV", Code)
        Assert.Equal({"Region,Code,Qty,Amount,Items,Total", "NORTH,A100,12,150.50,1,12", "SOUTH,B200,3,20.00,,3"},
                     File.ReadAllLines(OutDir & "/TB005 STOCK REPORT Stock.csv"))
    End Sub

    ' A delimited export whose File Identifier is the heading right above its labels line.
    <Fact>
    Public Sub DelimitedFileUnderAHeadingFillsItsTableWithTheDataRowsOnly()
        File.WriteAllText(InDir & "/tb005_orders.csv", "ORDERS EXPORT 2026" & vbCrLf & "ORDER_ID,NAME,AMOUNT" & vbCrLf & "1,Apple,3.5" & vbCrLf & "2,Pear,4" & vbCrLf)
        File.SetLastWriteTime(InDir & "/tb005_orders.csv", Now.AddHours(-1))
        Dim t As DataTable = SettingsTable()
        Dim title As String = "Delimited_" & "ORDERS EXPORT 2026".PadRight(20) & "_ORDER_ID,NAME,AMOUNT"
        t.Rows.Add(title, "", "Title", title, 1, 1, 1, 0, "TB005_Orders", ",", "1;2;3", 0, 0)
        t.DataSet.WriteXml(InDir & "/TB005_Orders.xml")
        SolmeVio_DB_TB.Module1.Main_Run({"XML", InDir & "\tb005_orders.csv", InDir & "/TB005_Orders.xml", OutDir, "", "", "", Code, "", ""})
        Assert.Equal({"1|Apple|3.5", "2|Pear|4"}, Rows("SELECT [ORDER_ID],[NAME],[AMOUNT] FROM Delimited_TB005_Orders ORDER BY [ORDER_ID]"))
    End Sub
End Class
