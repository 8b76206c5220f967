' Runs the main report screen, and the screens its menus open, on FormTest's UI thread and checks
' the files they write under a private temp root. The constructor empties that root, rebuilds the
' output folders, sets the modMain paths and row limit, and writes a parameters file and a
' one-layout settings file. Dispose disposes every open form and clears the default instances, so
' the next test builds frmMain and frmStart anew. OpenMainScreen has to run before OpenReport,
' Click or Menu, since they all act on Screen. Report text is written to disk, and its path is
' typed into the file dialog as the answer.
Imports System.Reflection
Imports ZenneNor

' The main screen's jobs (frmStart: open a text report, export it) and the delimited-file, import and
' settings-list screens it opens, on reports and a DorvitiaSet.fss written here, under a root folder
' of these tests' own. The licence check fails on this machine (its name is too short): each test
' starts from the state a passed check leaves, ValidCopy set and the controls it leaves enabled.
Public Class MainScreenTests
    Implements IDisposable

    ''' <summary>
    ''' Deleted and rebuilt by each test's constructor, so a test sees only the layout and files
    ''' written for it.
    ''' </summary>
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "ZenneNor_z9")
    Private Const StockReport As String = "ACME STOCK REPORT" & vbLf & "Warehouse: NORTH" & vbLf & "Code    Qty" & vbLf &
        "K-100   12" & vbLf & "K-200   40" & vbLf & "Total:  52" & vbLf
    ''' <summary>
    ''' A heading line, a labels line and three comma-delimited rows; no layout in the default
    ''' settings matches it.
    ''' </summary>
    Private Const OrdersFile As String = "ORDERS EXPORT 2026" & vbLf & "Name,City,Amount" & vbLf & "Ann,Oslo,10" & vbLf &
        "Bob,Rome,20" & vbLf & "Cid,Kyiv,30" & vbLf
    ''' <summary>
    ''' Output files are named from the report title and the layout name joined by a space.
    ''' </summary>
    Private Const StockName As String = "ACME STOCK REPORT Stock"
    ''' <summary>
    ''' Set by OpenMainScreen and used by every helper after it.
    ''' </summary>
    Private Screen As frmStart

    Public Sub New()
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
        ' Every folder the exports and imports write into; one test deletes InputFiles again to
        ' see how opening a report behaves without it.
        For Each d As String In {"SetFiles", "InputFiles", "XMLOutput/XSLT", "HTMLOutput", "Dataset", "PDF", "ExcelOutput", "Word", "Crystal/CrystalReports"}
            Directory.CreateDirectory(Out(d))
        Next
        ' The paths and row limit Sub Main sets, under this root.
        RootDirectory = Root
        FileSettings = Root & "\SetFiles\DorvitiaSet.fss"
        FSI_Parameters = Root & "\SetFiles\FSI_Parameters.xml"
        FS_Settings_XML = Root & "\SetFiles\Settings_XML.xml"
        NbrRows = 150
        ' With YearRepVar at 0 every title can be exported; the certification test sets it to 72.
        YearRepVar = 0
        ' CreateDTD yes makes the XML exports write a .dtd beside the .xml, which two tests check;
        ' CsvSep is the comma that separates the exported CSV columns.
        File.WriteAllText(Out("SetFiles/FSI_Parameters.xml"), "<FSI_Parameters><Parameters><Parameters_Use>Runtime</Parameters_Use>" &
            "<DecimalSep>.</DecimalSep><DateSep>/</DateSep><CsvSep>,</CsvSep><CreateDTD>yes</CreateDTD><LeadingZeroes>no</LeadingZeroes>" &
            "<Encoding></Encoding><Crystal_Folder>" & Root & "\Crystal</Crystal_Folder><ExcelPath></ExcelPath><AdobePath></AdobePath></Parameters></FSI_Parameters>")
        ' The Stock layout: title on row 1; header pivot and value on row 2; two detail columns on the
        ' rows with "-" in column 2; footer pivot and total on row 6.
        WriteSettings(FileSettings,
            {"Title", "ACME STOCK REPORT", 1, 1, 17, "Stock", "", "", 0, 0},
            {"HeaderPivot", "Warehouse:", 2, 1, 10, "Warehouse:", "", "", 0, 0},
            {"HeaderRef", "XXX", 2, 12, 5, "Warehouse", "", "", 0, 1},
            {"DetailPivot", "-", 4, 2, 1, "Dash", "", "", 0, 0},
            {"DetailColumn", "XXX", 4, 1, 5, "Code", "", "", 0, 2},
            {"DetailColumn", "XXX", 4, 9, 2, "Qty", "", "", 0, 3},
            {"FooterPivot", "Total:", 6, 1, 6, "Total:", "", "", 0, 0},
            {"FooterRef", "XXX", 6, 9, 2, "Total", "", "", 0, 4})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        FormTest.RunOnUi(Sub()
                             ' Runs on the UI thread that owns the forms; ToArray copies the open
                             ' list first, since disposing a form takes it out of
                             ' Application.OpenForms.
                             For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                 f.Dispose()
                             Next
                             ' As before the program started: the next frmMain made is the default one.
                             frmMain.DefInstance = Nothing
                             frmStart.DefInstance = Nothing
                         End Sub)
    End Sub

    Private Function Out(ByVal Name As String) As String
        Return Path.Combine(Root, Name)
    End Function

    Private Shared Function Q(ByVal s As String) As String
        ' Wraps text in double quotes, as WriteLine writes string fields, so expected settings
        ' lines can be built for comparison.
        Return Chr(34) & s & Chr(34)
    End Function

    ' Records as the program writes them (WriteLine), row, column and length scaled by 3, 7 and 11.
    Private Shared Sub WriteSettings(ByVal FilePath As String, ByVal ParamArray Recs()() As Object)
        ' FreeFile gives an unused file number, and FileClose must follow before the program reads
        ' the file. For example, a HeaderRef at row 2, column 12, length 5 is written as 6, 84 and
        ' 55.
        Dim n As Integer = FreeFile()
        FileOpen(n, FilePath, OpenMode.Output)
        For Each r As Object() In Recs
            WriteLine(n, r(0), r(1), r(2) * 3, r(3) * 7, r(4) * 11, 0, r(5), r(6), r(7), r(8), CLng(r(9)))
        Next
        FileClose(n)
    End Sub

    ' The main window as Sub Main's frmMain opens it (its licence message answered), then the state a
    ' passed licence check leaves.
    Private Sub OpenMainScreen()
        FormTest.RunOnUi(Sub()
                             ' DefInstance builds frmStart on first use, and Dispose clears it, so
                             ' each test gets a new window.
                             Screen = frmStart.DefInstance
                             ' ValidCopy is private, so reflection sets it, and the open button
                             ' that the passed licence check would enable is enabled by hand.
                             Screen.GetType().GetField("ValidCopy", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Screen, True)
                             Screen.cmdOpenFile.Enabled = True
                         End Sub)
    End Sub

    ' "Select a text report", the file chosen in its dialog.
    Private Sub OpenReport(ByVal Text As String, ByVal Name As String)
        ' Written first, so the path typed into the dialog already exists when the program opens
        ' it.
        File.WriteAllText(Out(Name), Text)
        FormTest.RunAnswering(Sub() Screen.cmdOpenFile.PerformClick(), Out(Name))
    End Sub

    Private Function Click(ByVal b As Button, ByVal ParamArray Answers() As Object) As List(Of String)
        ' Answers pass on as the ParamArray, so the dialogs the click raises take them in order;
        ' the recorded dialog texts are returned.
        Return FormTest.RunAnswering(Sub() b.PerformClick(), Answers)
    End Function

    Private Function Menu(Of T As Form)(ByVal Name As String) As T
        Dim f As T = Nothing
        FormTest.RunOnUi(Sub()
                             ' Menu items are private fields of frmStart, reached by name; each is
                             ' enabled before PerformClick so that the click runs. The form
                             ' returned is the last open form of type T, the one just opened.
                             Dim m As MenuItem = Screen.GetType().GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Screen)
                             m.Enabled = True
                             m.PerformClick()
                             f = Application.OpenForms.OfType(Of T)().Last()
                         End Sub)
        Return f
    End Function

    <Fact>
    Public Sub OpenReport_ListsTheMatchingTitleAndEnablesExports_ButNotForAReportNoLayoutKnows()
        OpenMainScreen()
        OpenReport(StockReport, "stock.txt")
        ' The combo entry joins the matched title and the layout name with ###.
        Assert.Equal({"ACME STOCK REPORT###Stock"}, Screen.cmbTitles.Items.Cast(Of String)().ToArray())
        Assert.StartsWith(Out("stock.txt") & " ( Size:", Screen.lblSelectedFile.Text)
        ' The program works on a copy of the chosen report, tmp_filex.txt in InputFiles.
        Assert.StartsWith("ACME STOCK REPORT", File.ReadAllText(Out("InputFiles/tmp_filex.txt")))
        Assert.True(Screen.cmdXMLOutput.Enabled And Screen.cmdPDF.Enabled And Screen.cmdProcess.Enabled And Screen.cmdViewTextFile.Enabled)

        ' A report no layout knows, opened in the same window, clears the titles and disables the
        ' exports the first report enabled.
        OpenReport(OrdersFile, "orders.csv")
        Assert.Empty(Screen.cmbTitles.Items)
        Assert.False(Screen.cmdXMLOutput.Enabled Or Screen.cmdPDF.Enabled Or Screen.cmdProcess.Enabled)
    End Sub

    <Fact>
    Public Sub OpenReport_WithoutAnInputFilesFolder_LeavesTheChosenFileAsItWas()
        ' A CRLF report is padded with blank lines, which only its copy in InputFiles may get.
        Directory.Delete(Out("InputFiles"), True)
        OpenMainScreen()
        ' CRLF text, compared byte for byte below: the chosen file must come back unchanged.
        OpenReport(StockReport.Replace(vbLf, vbCrLf), "stock.txt")
        Assert.Equal(StockReport.Replace(vbLf, vbCrLf), File.ReadAllText(Out("stock.txt")))
    End Sub

    <Fact>
    Public Sub Exports_WriteXmlHtmlStyleSheetCsvAndCrystalOutput()
        File.WriteAllText(Out("Crystal/CrystalReports/" & StockName & ".rpt"), "report design")
        OpenMainScreen()
        OpenReport(StockReport, "stock.txt")
        Dim said As New List(Of String)

        said.AddRange(Click(Screen.cmdXMLOutput))
        ' The header value, a detail code and the footer total must all reach the XML.
        Dim Xml As String = File.ReadAllText(Out("XMLOutput/" & StockName & ".xml"))
        Assert.Contains("<Warehouse>NORTH</Warehouse>", Xml)
        Assert.Contains("<Code>K-200</Code>", Xml)
        Assert.Contains("<Total>52</Total>", Xml)
        Assert.True(File.Exists(Out("XMLOutput/" & StockName & ".dtd")))
        ' The XML export leaves frmBrowser's label holding the file's path in the program's
        ' backslash form.
        Assert.Equal(Root & "\XMLOutput\" & StockName & ".xml", frmBrowser.DefInstance.lblXMLFile.Text)

        said.AddRange(Click(Screen.cmdHTML))
        Assert.Contains("K-200", File.ReadAllText(Out("HTMLOutput/" & StockName & ".html")))
        said.AddRange(Click(Screen.cmdXMLandXSLT))
        Assert.True(File.Exists(Out("XMLOutput/XSLT/" & StockName & ".xslt")))
        ' After the XSLT export, the XML file refers to the .xslt.
        Assert.Contains(".xslt", File.ReadAllText(Out("XMLOutput/" & StockName & ".xml")))

        said.AddRange(Click(Screen.cmdProcess))
        ' One CSV row per detail line, with header and footer values repeated on each; every line,
        ' the heading included, ends in a separator.
        Assert.Equal({"Warehouse,Code,Qty,Total,", "NORTH,K-100,12,52,", "NORTH,K-200,40,52,"}, File.ReadAllLines(Out("ExcelOutput/" & StockName & ".csv")))
        ' Exactly one copy prefixed CSV is left in InputFiles.
        Assert.Single(Directory.GetFiles(Out("InputFiles"), "CSV*_" & StockName & ".csv"))

        said.AddRange(Click(Screen.cmdPDF))
        Assert.Contains("<Code>K-200</Code>", File.ReadAllText(Out("PDF/" & StockName & ".pdf")))
        ' None of the five exports raised a dialog.
        Assert.Empty(said)
    End Sub

    <Fact>
    Public Sub Exports_RefuseAReportThatIsNotCertified()
        ' A licence whose year code is 71 to 80 lets through only the reports listed as certified.
        YearRepVar = 72
        ' Certif_List does not name ACME STOCK REPORT, so the XML export refuses and writes
        ' nothing.
        Certif_List = {"OTHER REPORT", "ANOTHER", ""}
        OpenMainScreen()
        OpenReport(StockReport, "stock.txt")
        Assert.Equal({"The report is not certified"}, Click(Screen.cmdXMLOutput))
        Assert.False(File.Exists(Out("XMLOutput/" & StockName & ".xml")))
    End Sub

    <Fact>
    Public Sub CsvSettings_DefineReorderSaveAndView_ThenTheMainScreenExportsTheFile()
        OpenMainScreen()
        OpenReport(OrdersFile, "orders.csv")
        Dim c As frmCsvSettings = Menu(Of frmCsvSettings)("mCsvSettings")
        FormTest.RunOnUi(Sub()
                             c.cmbDelimiter.Text = "Comma"
                             ' Grid row 2 is the labels line, and columns 1 to 16 span the 16
                             ' characters of Name,City,Amount.
                             c.Grid1.Row = 2
                             c.Grid1.Col = 1
                             c.Grid1.ColSel = 16
                         End Sub)
        Click(c.cmdAddFields)
        Assert.Equal("Name,City,Amount", c.txtTextSelection.Text)
        ' The File Identifier is the heading right above the labels line.
        FormTest.RunOnUi(Sub()
                             ' Row 1, columns 1 to 18 span the 18 characters of the heading ORDERS
                             ' EXPORT 2026.
                             c.Grid1.Row = 1
                             c.Grid1.Col = 1
                             c.Grid1.ColSel = 18
                         End Sub)
        Click(c.cmdSearchCriteria)
        Assert.Equal("ORDERS EXPORT 2026", c.txtSearch.Text)
        FormTest.RunOnUi(Sub() c.txtCSVTitle.Text = "Orders")
        ' Five lines are read, and four have the labels' field count: the labels line and the
        ' three data rows.
        Assert.Equal({"5 text lines have been verified and 4 delimited text lines match the Fields Labels"}, Click(c.cmdAdd))

        ' Moving the first field down gives the order 2;1;3 seen in the saved record, and City
        ' before Name in the final CSV.
        Click(c.cmdChangeOrder)
        Dim o As frmCsvOrd = Application.OpenForms.OfType(Of frmCsvOrd)().Single()
        Click(o.cmdDown)
        Click(o.cmdSave)
        Click(o.cmdClose)
        Click(c.cmdSaveSettings)
        Dim Saved As String() = File.ReadAllLines(Out("SetFiles/DorvitiaSet.fss"))
        ' Nine records: the eight Stock records plus the new delimited title.
        Assert.Equal(9, Saved.Length)
        ' The title holds Delimited_, the identifier, two spaces, an underscore and the labels,
        ' followed by the layout name, the separator and the field order.
        Assert.Equal(Q("Title") & "," & Q("Delimited_ORDERS EXPORT 2026  _Name,City,Amount") & ",0,0,0,0," & Q("Orders") & "," & Q(",") & "," & Q("2;1;3") & ",0,0", Saved(0))

        ' CreateDTD is "yes" in FSI_Parameters.
        Click(c.cmdCSV_XML)
        ' Output names are Delimited_ plus the title typed into txtCSVTitle.
        Assert.Contains("<City>Oslo</City>", File.ReadAllText(Out("XMLOutput/Delimited_Orders.xml")))
        Assert.True(File.Exists(Out("XMLOutput/Delimited_Orders.dtd")))
        Click(c.cmdCSV_HTML)
        Assert.Contains("Kyiv", File.ReadAllText(Out("HTMLOutput/Delimited_Orders.html")))
        Click(c.cmdCSV_XMLXSL)
        Assert.Contains("City", File.ReadAllText(Out("XMLOutput/XSLT/Delimited_Orders.xslt")))
        Click(c.cmdClose)

        ' Reopened on the main screen, the file now matches the delimited layout, and Process
        ' writes the columns in saved order without the trailing separator the Stock CSV has.
        OpenReport(OrdersFile, "orders.csv")
        Assert.Equal({"Delimited File###Orders"}, Screen.cmbTitles.Items.Cast(Of String)().ToArray())
        Click(Screen.cmdProcess)
        Assert.Equal({"City,Name,Amount", "Oslo,Ann,10", "Rome,Bob,20", "Kyiv,Cid,30"}, File.ReadAllLines(Out("ExcelOutput/Delimited_Orders.csv")))
    End Sub

    <Fact>
    Public Sub CsvSettings_WithoutATitle_IsNeitherValidatedNorSaved()
        OpenMainScreen()
        OpenReport(OrdersFile, "orders.csv")
        Dim c As frmCsvSettings = Menu(Of frmCsvSettings)("mCsvSettings")
        ' Captured before any click, so the last assert proves the settings file was not touched.
        Dim Before As String = File.ReadAllText(FileSettings)
        FormTest.RunOnUi(Sub()
                             c.cmbDelimiter.Text = "Comma"
                             c.txtTextSelection.Text = "Name,City,Amount"
                         End Sub)
        ' Validation stops at the empty title, and Save then refuses because no validation passed.
        Assert.Equal({"Please input the Title"}, Click(c.cmdAdd))
        Assert.Equal({"Please Click Validate Settings Button"}, Click(c.cmdSaveSettings))
        Assert.Equal(Before, File.ReadAllText(FileSettings))
    End Sub

    <Fact>
    Public Sub Import_MergesNewTitlesSkipsKnownOnesAndKeepsABackup_ButRefusesAMalformedFile()
        ' ACME STOCK REPORT is already known and is skipped; PAYROLL is new, and its two records
        ' are appended.
        WriteSettings(Out("other.fss"),
            {"Title", "ACME STOCK REPORT", 1, 1, 17, "Stock", "", "", 0, 0},
            {"HeaderPivot", "Warehouse:", 2, 1, 10, "Warehouse:", "", "", 0, 0},
            {"Title", "PAYROLL", 1, 1, 7, "Pay", "", "", 0, 0},
            {"DetailPivot", "$", 3, 9, 1, "Dollar", "", "", 0, 0})
        OpenMainScreen()
        Dim i As frmImport = Menu(Of frmImport)("mImportSettings")
        Click(i.cmdImport, Out("other.fss"))
        Assert.Equal("1 Dorvitia Stream Reports Settings have been loaded", i.lblComment.Text)
        Dim Merged As String() = File.ReadAllLines(FileSettings)
        ' Eight existing records plus PAYROLL's Title and DetailPivot make 10, and the new title
        ' lands at index 8, right after the old records.
        Assert.Equal(10, Merged.Length)
        Assert.StartsWith(Q("Title") & "," & Q("PAYROLL"), Merged(8))
        ' Substring(11) drops the 11 letters of DorvitiaSet, and exactly one .fss file may have
        ' the numeric suffix of a backup.
        Assert.Single(Directory.GetFiles(Out("SetFiles"), "DorvitiaSet*.fss"), Function(b) IsNumeric(Path.GetFileNameWithoutExtension(b).Substring(11)))
        Assert.Contains("<Report_Title>PAYROLL</Report_Title>", File.ReadAllText(FS_Settings_XML))
        Click(i.cmdClose)

        ' Too few fields for a record: the import must refuse and leave the merged file unchanged.
        File.WriteAllText(Out("other.fss"), Q("Title") & "," & Q("BROKEN") & ",3,7" & vbCrLf)
        i = Menu(Of frmImport)("mImportSettings")
        Assert.Equal("This File does not have a correct format", Click(i.cmdImport, Out("other.fss")).Last())
        Assert.Equal(Merged, File.ReadAllLines(FileSettings))
    End Sub

    <Fact>
    Public Sub Import_AFileWhoseRecordCannotBeRead_LeavesTheSettingsAsTheyWere()
        ' A row value of x cannot be read as a number.
        File.WriteAllText(Out("other.fss"), Q("Title") & "," & Q("PAYROLL") & ",x,7,11,0," & Q("Pay") & "," & Q("") & "," & Q("") & ",0,0" & vbCrLf)
        Dim Before As String = File.ReadAllText(FileSettings)
        OpenMainScreen()
        Dim i As frmImport = Menu(Of frmImport)("mImportSettings")
        Assert.Equal("This File does not have a correct format", Click(i.cmdImport, Out("other.fss")).Last())
        Assert.Equal(Before, File.ReadAllText(FileSettings))
        Click(i.cmdClose)
        ' Management still lists only the Stock layout, so no part of PAYROLL got in.
        Dim m As frmManagement = Menu(Of frmManagement)("mManagement")
        Assert.Equal({"Stock ### ACME STOCK REPORT"}, m.cmbManagement.Items.Cast(Of String)().ToArray())
    End Sub

    <Fact>
    Public Sub SettingsXml_AfterARecordThatCannotBeRead_HoldsEachRecordOnce()
        Dim Layout As String = File.ReadAllText(FileSettings)
        ' A record with an unreadable row value is appended after the eight good ones.
        File.AppendAllText(FileSettings, Q("DetailColumn") & "," & Q("XXX") & ",x,7,11,0," & Q("Bad") & "," & Q("") & "," & Q("") & ",0,5" & vbCrLf)
        OpenMainScreen()
        Assert.Single(Click(Menu(Of frmImport)("mImportSettings").cmdClose))
        File.WriteAllText(FileSettings, Layout)
        ' With the good file back, closing raises no dialog, and the XML must hold 8 Settings_Row
        ' entries, not the rows of the failed pass a second time.
        Assert.Empty(Click(Menu(Of frmImport)("mImportSettings").cmdClose))
        Assert.Equal(8, System.Text.RegularExpressions.Regex.Matches(File.ReadAllText(FS_Settings_XML), "<Settings_Row>").Count)
    End Sub

    <Fact>
    Public Sub Management_DeletesTheChosenLayoutOnYes_AndKeepsItOnNo()
        WriteSettings(FileSettings,
            {"Title", "ACME STOCK REPORT", 1, 1, 17, "Stock", "", "", 0, 0},
            {"HeaderPivot", "Warehouse:", 2, 1, 10, "Warehouse:", "", "", 0, 0},
            {"Title", "Delimited_Name,City,Amount    _Name,City,Amount", 0, 0, 0, "Orders", ",", "1;2;3", 0, 0})
        OpenMainScreen()
        Dim m As frmManagement = Menu(Of frmManagement)("mManagement")
        ' A delimited entry shows as Delimited_ plus its name, then the labels; the Stock entry
        ' shows its name, then its title.
        Assert.Equal({"Delimited_Orders ### Name,City,Amount", "Stock ### ACME STOCK REPORT"}, m.cmbManagement.Items.Cast(Of String)().ToArray())
        ' Index 1 is the Stock layout.
        FormTest.RunOnUi(Sub() m.cmbManagement.SelectedIndex = 1)
        ' Answering No keeps all three records.
        Click(m.cmdDelRep, MsgBoxResult.No)
        Assert.Equal(3, File.ReadAllLines(FileSettings).Length)

        ' Yes removes both Stock records, so only the delimited title is left and the XML loses
        ' every ACME entry.
        Click(m.cmdDelRep, MsgBoxResult.Yes)
        Dim Kept As String() = File.ReadAllLines(FileSettings)
        Assert.StartsWith(Q("Title") & "," & Chr(34) & "Delimited_", Assert.Single(Kept))
        Dim Xml As String = File.ReadAllText(FS_Settings_XML)
        Assert.DoesNotContain("ACME", Xml)
        Assert.Contains("<Report_MyTitle>Orders</Report_MyTitle>", Xml)
    End Sub
    <Fact>
    Public Sub Process_ReadsTheWholeReport_WhenADetailReferenceLiesTenRowsBelow()
        ' The Stock layout plus a detail reference 10 rows below the pivot: the widest span is 10.
        Dim Layout As String = File.ReadAllText(FileSettings)
        ' WriteSettings overwrites, so this writes the extra record alone, and the next line puts
        ' the saved layout in front of it. Row 14 against the pivot's row 4 is the span of 10.
        WriteSettings(FileSettings, {"DetailRowRef", "XXX", 14, 1, 5, "Far", "", "DetailPivot", 10, 5})
        File.WriteAllText(FileSettings, Layout & File.ReadAllText(FileSettings))
        OpenMainScreen()
        OpenReport(StockReport, "stock.txt")
        Assert.Empty(Click(Screen.cmdProcess))
        ' The Far column is empty on both detail lines, and Process raises no dialog.
        Assert.Equal({"Warehouse,Code,Qty,Total,Far,", "NORTH,K-100,12,52,,", "NORTH,K-200,40,52,,"}, File.ReadAllLines(Out("ExcelOutput/" & StockName & ".csv")))
    End Sub
End Class
