Imports System.Reflection
Imports ZenneNor

''' <summary>
''' The text-report settings editor (frmSettings, with frmSelection, frmFldOrder and frmDelChgOrd)
''' and the list-of-values editor (frmListValues), opened from the main window's Tools menu. Each
''' test starts behind the licence check: it sets the flag a passed check leaves on frmStart.
''' </summary>
Public Class SettingsEditorTests
    Const Root As String = ZenneNorRoot.Root
    Const Work As String = "/tmp/z8_settings_tests"

    Private Start As frmStart

    Public Sub New()
        ZenneNorRoot.Install()
        Directory.CreateDirectory("/Dorvitia Stream/Dorvitia Stream Integration/Log")
        Directory.CreateDirectory("/Dorvitia Stream/Dorvitia Stream Integration/InputFiles")
        Directory.CreateDirectory("/Dorvitia Stream/Dorvitia Stream Integration/SetFiles")
        ' The shipped files (after install.sh, ListOfValues.xml there is a link to ZenneNor's).
        Dim repo As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."))
        For Each f As String In {"FSI_Parameters.xml", "ListOfValues.xml", "Certified_Reports.xml"}
            File.Copy(Path.Combine(repo, "SetFiles", f), "/Dorvitia Stream/Dorvitia Stream Integration/SetFiles/" & f, True)
        Next
        If Directory.Exists(Work) Then Directory.Delete(Work, True)
        Directory.CreateDirectory(Work & "/out")
        ' Files of these tests in place of the settings files Sub Main names.
        FileSettings = RootDirectory & "\SetFiles\z8_DorvitiaSet.fss"
        FS_Settings_XML = RootDirectory & "\SetFiles\z8_Settings_XML.xml"
        XML_ListOfValues = RootDirectory & "\SetFiles\z8_ListOfValues.xml"
        File.Copy(Root & "/SetFiles/DorvitiaSet.fss", Root & "/SetFiles/z8_DorvitiaSet.fss", True)
        File.Copy(Root & "/SetFiles/ListOfValues.xml", Root & "/SetFiles/z8_ListOfValues.xml", True)
    End Sub

    ''' <summary>Runs job on the UI thread with the main screen open behind a passed licence check, then closes every window.</summary>
    Private Function Run(ByVal job As Action, ByVal ParamArray answers() As Object) As List(Of String)
        Return FormTest.RunAnswering(Sub()
                                         Start = frmStart.DefInstance
                                         GetType(frmStart).GetField("ValidCopy", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Start, True)
                                         Try
                                             job()
                                         Finally
                                             ' Later tests find no window of this one open.
                                             For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                                 f.Dispose()
                                             Next
                                             ' As before the first start: Sub Main's frmMain becomes the default instance again.
                                             frmMain.DefInstance = Nothing
                                         End Try
                                     End Sub, answers)
    End Function

    Private Sub Menu(ByVal name As String)
        CType(GetType(frmStart).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Start), MenuItem).PerformClick()
    End Sub

    ''' <summary>"Select a text report", with the file picked in its dialog.</summary>
    Private Sub OpenReport(ByVal report As String)
        Start.CommonDialog1.FileName = report
        GetType(frmStart).GetMethod("cmdOpenFile_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Start, New Object() {Start, EventArgs.Empty})
    End Sub

    ''' <summary>A sales report: title, column labels, two detail lines with the decimal point in column 44.</summary>
    Private Shared Function SalesReport() As String
        Dim lines As New List(Of String)
        lines.Add("SALES REPORT".PadRight(40) & "Page: 1")
        lines.Add("")
        lines.Add("")
        lines.Add("Item".PadRight(10) & "Description".PadRight(20) & "Qty".PadLeft(5) & "Amount".PadLeft(11))
        lines.Add("A100".PadRight(10) & "Widget".PadRight(20) & "2".PadLeft(5) & "10.50".PadLeft(11))
        lines.Add("B200".PadRight(10) & "Gadget".PadRight(20) & "1".PadLeft(5) & "5.25".PadLeft(11))
        File.WriteAllText(Work & "/sales.txt", String.Join(vbCrLf, lines) & vbCrLf)
        Return Work & "/sales.txt"
    End Function

    ''' <summary>Marks cells col1..col2 of a line in the settings grid and opens frmSelection on them.</summary>
    Private Shared Function SelectPiece(ByVal row As Integer, ByVal col1 As Integer, ByVal col2 As Integer) As frmSelection
        With frmSettings.DefInstance
            .Grid1.Row = row
            .Grid1.Col = col1
            .Grid1.ColSel = col2
            .cmdSelection.PerformClick()
        End With
        Return frmSelection.DefInstance
    End Function

    Private Shared Function Entry(ByVal typ As String, ByVal text As String, ByVal row As Short, ByVal col As Short, ByVal len As Short, ByVal label As String, ByVal ord As Long) As SelSt
        Dim s As SelSt
        s.SelType = typ : s.SelText = text : s.SelRow = row : s.SelCol = col : s.SelLen = len
        s.selLabel = label : s.ListName = "" : s.selRef = "" : s.OrdNbr = ord
        Return s
    End Function

    ''' <summary>A layout with a title, a detail pivot and three detail columns, as frmSelection leaves it.</summary>
    Private Shared Sub ThreeColumns()
        ReDim STY(5)
        STY(1) = Entry("Title", "SALES REPORT", 1, 1, 12, "Sales", 0)
        STY(2) = Entry("DetailPivot", ".", 5, 44, 1, "", 0)
        STY(3) = Entry("DetailColumn", "A100", 5, 1, 10, "Item", 1)
        STY(4) = Entry("DetailColumn", "2", 5, 31, 5, "Qty", 2)
        STY(5) = Entry("DetailColumn", "10.50", 5, 36, 11, "Amount", 3)
    End Sub

    Private Shared Function SavedRows() As DataRow()
        Dim ds As New DataSet
        ds.ReadXml(Root & "/SetFiles/z8_Settings_XML.xml")
        Return ds.Tables("Settings_Row").Select()
    End Function

    ''' <summary>The saved fields of a type as label=order, in file order.</summary>
    Private Shared Function Labels(ByVal typ As String) As String
        Return String.Join(",", SavedRows().Where(Function(r) CStr(r("Sel_Type")) = typ).Select(Function(r) r("Sel_Label") & "=" & r("Ord_Nbr")))
    End Function

    <Fact>
    Public Sub SelectedTitleLabelsAndColumn_AreSavedRecognisedAndConvertedBySolmeVio()
        Dim report As String = SalesReport()
        Dim proposed As String = ""
        Dim titles As New List(Of String)
        Run(Sub()
                OpenReport(report)
                Menu("mNewSettings")
                Dim s As frmSelection = SelectPiece(1, 1, 12)
                s.txtLabel.Text = "Sales"
                s.cmdSave_Click(Nothing, Nothing)
                ' The decimal point of the amounts is the detail pivot; the second Save takes the list name.
                s = SelectPiece(5, 44, 44)
                s.cmdSave_Click(Nothing, Nothing)
                s.cmdSave_Click(Nothing, Nothing)
                s = SelectPiece(4, 1, 46)
                s.cmbSelList.Text = "ColumnsLabels"
                s.cmdSave_Click(Nothing, Nothing)
                ' A detail column: the first Save proposes its label from the column-label line.
                s = SelectPiece(5, 11, 30)
                s.cmdSave_Click(Nothing, Nothing)
                proposed = s.txtLabel.Text
                s.cmdSave_Click(Nothing, Nothing)
                frmSettings.DefInstance.cmdSaveSettings.PerformClick()
            End Sub)
        ' Each run answers a dialog form once, and Mono shows the file dialog again in the same form.
        Run(Sub()
                OpenReport(report)
                titles.AddRange(Start.cmbTitles.Items.Cast(Of Object).Select(Function(o) o.ToString()))
            End Sub)
        Assert.Equal("Description", proposed)
        Assert.Equal("Description=1", Labels("DetailColumn"))
        Assert.Contains("SALES REPORT###Sales", titles)

        SolmeVioBehindCheck.Convert(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SolmeVio.exe"), False,
            {"XML", report.Replace("/", "\"), (Root & "/SetFiles/z8_Settings_XML.xml").Replace("/", "\"), (Work & "/out").Replace("/", "\"), ""})
        Dim xml As New DataSet
        xml.ReadXml(Work & "/out/SALES REPORT Sales.xml")
        Assert.Equal({"Widget", "Gadget"}, xml.Tables("detail_values").Select().Select(Function(r) CStr(r("Description"))).ToArray())
    End Sub

    <Fact>
    Public Sub FieldDeletedWithDelChgOrd_AndReorderedWithFldOrder()
        Run(Sub()
                OpenReport(SalesReport())
                Menu("mNewSettings")
                ThreeColumns()
                Dim f As frmSettings = frmSettings.DefInstance
                f.cmdDelChgOrd.PerformClick()
                Dim del As frmDelChgOrd = Application.OpenForms.OfType(Of frmDelChgOrd)().Single()
                del.DataGridSel.CurrentCell = New DataGridCell(0, 0)
                del.cmdDelete.PerformClick()
                del.cmdSave.PerformClick()
                del.Close()
                f.cmdFldOrder.PerformClick()
                Dim ord As frmFldOrder = Application.OpenForms.OfType(Of frmFldOrder)().Single()
                ord.GridOrd.Row = 2
                ord.cmdUp.PerformClick()
                ord.cmdSave.PerformClick()
                f.cmdSaveSettings.PerformClick()
            End Sub)
        ' Item deleted; Amount moved above Qty.
        Assert.Equal("Qty=2,Amount=1", Labels("DetailColumn"))
    End Sub

    <Fact>
    Public Sub NewSettingsMayNotRepeatASavedTitle_ChangedSettingsReplaceIt()
        Dim loaded As Integer
        Dim said As List(Of String) = Run(Sub()
                                              OpenReport(SalesReport())
                                              Menu("mNewSettings")
                                              ThreeColumns()
                                              frmSettings.DefInstance.cmdSaveSettings.PerformClick()
                                              frmSettings.DefInstance.Dispose()
                                              Menu("mNewSettings")
                                              ThreeColumns()
                                              ReDim Preserve STY(4)
                                              frmSettings.DefInstance.cmdSaveSettings.PerformClick()
                                          End Sub)
        ' Tools > Change Text Report Settings starts from the saved fields of the recognised title.
        Run(Sub()
                OpenReport(SalesReport())
                Menu("mChgSettings")
                loaded = UBound(STY)
                ReDim Preserve STY(4)
                frmSettings.DefInstance.cmdSaveSettings.PerformClick()
            End Sub)
        Assert.Contains(said, Function(m) m.Contains("already exist"))
        Assert.Equal(5, loaded)
        Assert.Equal("Item=1,Qty=2", Labels("DetailColumn"))
        Assert.Equal(1, SavedRows().Count(Function(r) CStr(r("Sel_Type")) = "Title"))
    End Sub

    <Fact>
    Public Sub ListWithTwoValues_IsOfferedByFrmSelection()
        Dim offered As New List(Of String)
        Run(Sub()
                Menu("mChangeList")
                Dim lv As frmListValues = Application.OpenForms.OfType(Of frmListValues)().Single()
                lv.cmbListVal.Text = "Currencies"
                Dim t As DataTable = CType(lv.DataGrid1.DataSource, DataSet).Tables("Tmp_LV")
                t.Rows.Add("USD")
                t.Rows.Add("EUR")
                lv.cmdSave.PerformClick()
                ' A detail pivot's first Save offers the lists.
                filex = SalesReport()
                Menu("mNewSettings")
                ReDim STY(1)
                STY(1) = Entry("Title", "SALES REPORT", 1, 1, 12, "Sales", 0)
                Dim s As frmSelection = SelectPiece(5, 44, 44)
                s.cmdSave_Click(Nothing, Nothing)
                offered.AddRange(s.cmbListOfValuesTypes.Items.Cast(Of Object).Select(Function(o) o.ToString()))
            End Sub)
        Assert.Contains("Currencies", offered)
        CreateListOfValues("Currencies")
        Assert.Equal({"USD", "EUR"}, ListOfValues.Skip(1).ToArray())
    End Sub

    <Fact>
    Public Sub EmptyLabelOrListNameIsRefused()
        Dim before As String = File.ReadAllText(Root & "/SetFiles/z8_ListOfValues.xml")
        Dim asked As Boolean
        Dim said As List(Of String) = Run(Sub()
                                              filex = SalesReport()
                                              Menu("mNewSettings")
                                              Dim s As frmSelection = SelectPiece(1, 1, 12)
                                              s.cmdSave_Click(Nothing, Nothing)
                                              asked = s.txtLabel.Visible
                                              Menu("mChangeList")
                                              Dim lv As frmListValues = Application.OpenForms.OfType(Of frmListValues)().Single()
                                              lv.cmbListVal.Text = " "
                                              CType(lv.DataGrid1.DataSource, DataSet).Tables("Tmp_LV").Rows.Add("USD")
                                              lv.cmdSave.PerformClick()
                                          End Sub)
        Assert.True(asked)
        Assert.Equal(0, UBound(STY))
        Assert.Contains("Please input the List Name", said)
        Assert.Equal(before, File.ReadAllText(Root & "/SetFiles/z8_ListOfValues.xml"))
    End Sub
End Class
