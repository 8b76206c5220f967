' The tool screens of ZenneNor's menus: Generate Batch, Create HTML Interface, Options, FSI Clients
' Access Setup, Register and About. Each test works under a root of its own: the module's paths,
' which Sub Main sets from the install root, point there while it runs and are put back after.
' Generate Batch and Create HTML Interface open only once the licence check has passed (frmStart
' leaves them enabled when ValidCopy is True): these tests start from there.
Imports ZenneNor.modMain

''' <summary>
''' Each test builds one of the tool forms on the UI thread, fills its controls, clicks its buttons,
''' then checks the messages FormTest.RunAnswering collected and the XML and batch files the click
''' wrote under Root. The constructor wipes and rebuilds Root, copies the repository's SetFiles into
''' it and repoints the module's paths. Dispose writes the captured values back. Table and Param
''' reread a file from disk at each call, so an assertion sees what the form saved, not what it
''' holds in memory.
''' </summary>
Public Class ToolScreensTests
    Implements IDisposable

    Const Root As String = "/tmp/z10_zennenor"
    ''' <summary>
    ''' Field initializers run before the constructor body, so this captures the module values
    ''' before New replaces them; NbrClients is included because two tests set it, although New does
    ''' not.
    ''' </summary>
    Private ReadOnly Saved() As Object = {RootDirectory, FSI_Parameters, XML_BatchList, NbrClients}

    Public Sub New()
        ' The whole tree is deleted first, so BatchList.xml, HtmlPages.xml or scripts left by an
        ' earlier test cannot satisfy the next test's assertions.
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
        ' Batch/BatchDetail receives the generated scripts, Web the page, Shared/Settings and
        ' Shared/DataType/DatasetType the published client files, and Shared must exist for the
        ' Crystal folder check in Options.
        For Each d As String In {"SetFiles", "Batch/BatchDetail", "In", "Out", "Web", "Shared/Settings", "Shared/DataType/DatasetType", "DataType/DatasetType"}
            Directory.CreateDirectory(Root & "/" & d)
        Next
        ' Five levels up from the test binaries' folder is the repository, whose SetFiles holds
        ' the shipped settings files.
        Dim repo As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."))
        For Each f As String In Directory.GetFiles(Path.Combine(repo, "SetFiles"))
            ' Copy without overwrite is enough because SetFiles was just created empty.
            File.Copy(f, Root & "/SetFiles/" & Path.GetFileName(f))
        Next
        ' Paths use backslashes after the root, and Root has no trailing separator.
        RootDirectory = Root
        FSI_Parameters = Root & "\SetFiles\FSI_Parameters.xml"
        XML_BatchList = Root & "\SetFiles\BatchList.xml"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RootDirectory = Saved(0) : FSI_Parameters = Saved(1) : XML_BatchList = Saved(2) : NbrClients = Saved(3)
    End Sub

    Private Shared Function Table(ByVal file As String, ByVal name As String) As DataTable
        Dim ds As New DataSet
        ds.ReadXml(file)
        Return ds.Tables(name)
    End Function

    Private Shared Function Param(ByVal name As String) As String
        Return CStr(Table(Root & "/SetFiles/FSI_Parameters.xml", "Parameters").Rows(0)(name))
    End Function

    <Fact>
    Public Sub GenerateBatchSavesTheBatchLineAndWritesTheScripts()
        File.WriteAllText(Root & "/In/a.txt", "x")
        File.WriteAllText(Root & "/In/b.txt", "y")
        File.WriteAllText(Root & "/Sales.xml", "<Settings_XML/>")
        Dim said As List(Of String) = FormTest.RunAnswering(
            Sub()
                Dim f As New ZenneNor.frmBatch
                f.Show()
                f.cmbListVal.Text = "Z10Batch"
                ' The trailing backslash is dropped in the saved line (Root & "/In" at 361) but
                ' kept in the command line, which appends the file name directly: "/In\a.txt".
                f.txtInputFolder.Text = Root & "/In\"
                f.txtOutputFolder.Text = Root & "/Out"
                f.txtSettings.Text = Root & "/Sales.xml"
                f.txtSeq.Text = "1"
                f.CheckActive.Checked = True
                f.cmbOutputType.Text = "XML"
                f.txtInputFile.Text = "*.txt"
                f.txtSettingUsed.Text = "Sales"
                f.cmdAddLine.PerformClick()
                f.cmdSave.PerformClick()
                f.Close()
            End Sub)
        Assert.Contains("The batch Z10Batch has been created", said)

        Dim line As DataRow = Table(Root & "/SetFiles/BatchList.xml", "BatchLines").Rows.Cast(Of DataRow)().Single()
        ' ItemArray follows the BatchLines column order, so this also fixes where the name, output
        ' type, pattern, setting used, folders, active flag "True" and sequence "1" sit in the
        ' row.
        Assert.Equal({"Z10Batch", "XML", "*.txt", "Sales", "", "", Root & "/In", Root & "/Out", Root & "/Sales.xml", "", "True", "False", "1", "False", "False", "", "", "False"},
                     line.ItemArray.Select(Function(v) CStr(v)).ToArray())

        ' Only the SolmeVio.exe calls are kept, and they are sorted so the order in which the
        ' input folder lists a.txt and b.txt does not matter.
        Dim detail() As String = File.ReadAllLines(Root & "/Batch/BatchDetail/Z10Batch.bat").Where(Function(l) l.Contains("SolmeVio.exe")).OrderBy(Function(l) l).ToArray()
        ' {0} is the input file name; for "a.txt" the second argument becomes Root & "/In\a.txt",
        ' and the trailing empty pairs are the unused arguments.
        Dim cmd As String = """" & Root & "\bin\SolmeVio.exe"" ""XML"" """ & Root & "/In\{0}"" """ & Root & "/Sales.xml"" """ & Root & "/Out"" ""Sales"" """" """" "
        Assert.Equal({String.Format(cmd, "a.txt"), String.Format(cmd, "b.txt")}, detail)

        Dim main As List(Of String) = File.ReadAllLines(Root & "/Batch/Main_Batch.bat").ToList()
        ' The match is on the whole line including its trailing space, and at > 0 requires some
        ' line before it in Main_Batch.bat.
        Dim at As Integer = main.IndexOf("CALL "".\bin\FS_CreateBatch.exe"" ""Z10Batch"" ")
        Assert.True(at > 0)
        ' The detail script's CALL must follow directly after the FS_CreateBatch call of the same
        ' batch.
        Assert.Equal("CALL "".\Batch\BatchDetail\Z10Batch.bat""", main(at + 1))
        ' neither database output nor service: the batch stays out of the other scripts, which are still written
        For Each script As String In {"DB_Batch.bat", "TABLE_Batch.bat", "Batch_FS_Service.bat", "Desktop_Batch.bat"}
            Assert.DoesNotContain("Z10Batch", File.ReadAllText(Root & "/Batch/" & script))
        Next
    End Sub

    <Fact>
    Public Sub GenerateBatchWritesTheScriptsAgainAfterASequenceThatIsNotANumber()
        File.WriteAllText(Root & "/Sales.xml", "<Settings_XML/>")
        FormTest.RunAnswering(
            Sub()
                Dim f As New ZenneNor.frmBatch
                f.Show()
                f.cmbListVal.Text = "Z10Batch"
                f.txtInputFolder.Text = Root & "/In"
                f.txtOutputFolder.Text = Root & "/Out"
                f.txtSettings.Text = Root & "/Sales.xml"
                ' An empty sequence on the first Save, then "1" on the second, checks that a
                ' refused save does not block the next one.
                f.txtSeq.Text = ""
                f.CheckActive.Checked = True
                f.cmbOutputType.Text = "XML"
                f.txtInputFile.Text = "a.txt"
                f.cmdAddLine.PerformClick()
                f.cmdSave.PerformClick()
                f.txtSeq.Text = "1"
                f.cmdSave.PerformClick()
                f.Close()
            End Sub, MsgBoxResult.Ok, MsgBoxResult.Ok, MsgBoxResult.Yes)
        ' Only the second Save, with a numeric sequence, can have put this line in Main_Batch.bat.
        Assert.Contains("CALL "".\Batch\BatchDetail\Z10Batch.bat""", File.ReadAllLines(Root & "/Batch/Main_Batch.bat"))
    End Sub

    <Fact>
    Public Sub GenerateBatchRefusesALineWithoutOutputType()
        Dim lines As Integer = -1
        Dim said As List(Of String) = FormTest.RunAnswering(
            Sub()
                Dim f As New ZenneNor.frmBatch
                f.Show()
                f.cmbListVal.Text = "Z10Batch"
                f.cmbOutputType.Text = ""
                f.txtInputFile.Text = "a.txt"
                f.cmdAddLine.PerformClick()
                ' The row count is read before Close, while the grid's DataSet is still reachable.
                lines = CType(f.DataGrid1.DataSource, DataSet).Tables("Tmp_LV").Rows.Count
                f.Close()
            End Sub)
        Assert.Contains("Error. Please select Output Type", said)
        Assert.Equal(0, lines)
    End Sub

    <Fact>
    Public Sub HtmlInterfaceSavesThePageAndWritesWebFilesBat()
        Dim said As List(Of String) = FormTest.RunAnswering(
            Sub()
                Dim f As New ZenneNor.frmWeb
                f.Show()
                f.cmbListVal.Text = "Z10Page"
                ' As with batches, the saved page path loses the trailing backslash (Root & "/Web"
                ' at 442) while Web_Files.bat keeps it before the page name: "/Web\Z10Page.html".
                f.txtPagePath.Text = Root & "/Web\"
                f.txtPatern.Text = "*.pdf"
                f.txtFilesFolder.Text = Root & "/Out"
                f.txtPath.Text = Root & "/Out"
                f.txtSeq.Text = "2"
                f.CheckActive.Checked = True
                ' Colour index 6 is saved as "#FF9797", as the row at 442 checks.
                f.cmbColor.SelectedIndex = 6
                f.txtHtmlTitle.Text = "Monthly reports"
                f.cmdAddLine.PerformClick()
                f.cmdSave.PerformClick()
                f.Close()
            End Sub)
        Assert.Contains("The batch Web_Files.bat has been updated", said)

        Dim page As DataRow = Table(Root & "/SetFiles/HtmlPages.xml", "PageLines").Rows.Cast(Of DataRow)().Single()
        ' In PageLines the sequence comes first, then the page name, page path, pattern, the two
        ' folders, the active flag, colour and title.
        Assert.Equal({"2", "Z10Page", Root & "/Web", "*.pdf", Root & "/Out", Root & "/Out", "True", "#FF9797", "Monthly reports"},
                     page.ItemArray.Select(Function(v) CStr(v)).ToArray())
        Assert.Contains("CALL """ & Root & "\bin\FS_FilesList.exe"" ""Z10Page"" """ & Root & "/Web\Z10Page.html""",
                        File.ReadAllLines(Root & "/Batch/Web_Files.bat"))
    End Sub

    <Fact>
    Public Sub HtmlInterfaceSavesAPageIntoAnEmptyPagesFile()
        ' A root element with no PageLines table: saving must create the table rather than add to
        ' a shipped one.
        File.WriteAllText(Root & "/SetFiles/HtmlPages.xml", "<FS_HTMLPages />")
        FormTest.RunAnswering(
            Sub()
                Dim f As New ZenneNor.frmWeb
                f.Show()
                f.cmbListVal.Text = "Z10Page"
                f.txtPagePath.Text = Root & "/Web"
                f.txtFilesFolder.Text = Root & "/Out"
                f.txtPath.Text = Root & "/Out"
                f.txtSeq.Text = "1"
                f.cmdAddLine.PerformClick()
                f.cmdSave.PerformClick()
                f.Close()
            End Sub)
        ' Column 1 holds the page name, as in the full row checked above.
        Assert.Equal("Z10Page", Table(Root & "/SetFiles/HtmlPages.xml", "PageLines").Rows.Cast(Of DataRow)().Single()(1))
    End Sub

    <Fact>
    Public Sub HtmlInterfaceRefusesASequenceThatIsNotANumber()
        Dim said As List(Of String) = FormTest.RunAnswering(
            Sub()
                Dim f As New ZenneNor.frmWeb
                f.Show()
                f.cmbListVal.Text = "Z10Page"
                f.txtPagePath.Text = Root & "/Web"
                f.txtFilesFolder.Text = Root & "/Out"
                f.txtPath.Text = Root & "/Out"
                f.txtSeq.Text = "two"
                f.cmdAddLine.PerformClick()
                f.cmdSave.PerformClick()
                f.Close()
            End Sub)
        Assert.Contains("Sequence must be Integer number", said)
        ' No PageLines row and no Web_Files.bat show the refusal came before anything was written.
        Assert.Null(Table(Root & "/SetFiles/HtmlPages.xml", "PageLines").Rows.Cast(Of DataRow)().FirstOrDefault())
        Assert.False(File.Exists(Root & "/Batch/Web_Files.bat"))
    End Sub

    <Fact>
    Public Sub OptionsSaveEveryKeyToFsiParameters()
        Dim said As List(Of String) = FormTest.RunAnswering(
            Sub()
                Dim f As New ZenneNor.frmRegional
                f.Show()
                f.txtDecimal.Text = ","
                f.txtDate.Text = "."
                f.txtCsvSep.Text = ";"
                f.txtDTD.Text = "yes"
                f.txtCSV.Text = "yes"
                ' The trailing backslash is stripped on save, giving Root & "/xslt" below.
                f.txtXSLTPath.Text = Root & "/xslt\"
                f.txtCreateLog.Text = "no"
                ' Root/Shared was created in the constructor, so this folder passes the existence
                ' check.
                f.txtCrystal.Text = Root & "/Shared"
                f.txtDatagridRows.Text = "200"
                f.txtEncoding.Text = "UTF-8"
                f.txtRealTime.Text = "yes"
                f.btnSave.PerformClick()
                f.Close()
            End Sub)
        Assert.Equal({"The options have been saved"}, said)
        ' The two arrays pair up by position: value i is expected under key i.
        Assert.Equal({",", ".", ";", "yes", "yes", Root & "/xslt", "no", Root & "/Shared", "200", "UTF-8", "yes"},
                     {"DecimalSep", "DateSep", "CsvSep", "CreateDTD", "LeadingZeroes", "XSLT_Path", "GenerateLog", "Crystal_Folder", "Datagrid_Rows", "Encoding", "Real_Time"}.Select(AddressOf Param).ToArray())
    End Sub

    <Fact>
    Public Sub OptionsRefuseACrystalFolderThatDoesNotExist()
        ' Captured from the shipped copy so the refused save can be shown to leave it unchanged.
        Dim before As String = Param("Crystal_Folder")
        Dim said As List(Of String) = FormTest.RunAnswering(
            Sub()
                Dim f As New ZenneNor.frmRegional
                f.Show()
                f.txtCrystal.Text = Root & "/NoSuchFolder"
                f.txtDatagridRows.Text = "300"
                f.btnSave.PerformClick()
                f.Close()
            End Sub)
        Assert.Equal({"Crystal Reports Folder does not exist"}, said)
        Assert.Equal(before, Param("Crystal_Folder"))
        ' "150" is the value already in the copied file; 300 was not stored, so a failed folder
        ' check saves none of the keys.
        Assert.Equal("150", Param("Datagrid_Rows"))
    End Sub

    <Fact>
    Public Sub ClientAccessSavesTheUsersAndPublishesToTheSharedFolder()
        NbrClients = 3   ' as frmStart's licence check leaves it for a copy without a client count
        ' Publishing copies into this folder's Settings and DataType subfolders.
        SaveFSISetting("Crystal_Folder", Root & "/Shared")
        ' One settings line whose title is "Z10", with a dataset-type file of the same name beside
        ' it; the test checks both are published.
        File.WriteAllText(Root & "/SetFiles/DorvitiaSet.fss", """Title"",""Z10"",1,1,3,0,""t"","""","""",0,0" & vbCrLf)
        File.WriteAllText(Root & "/DataType/DatasetType/DataSet_Z10.xml", "<DataSet_Type/>")
        Dim said As List(Of String) = FormTest.RunAnswering(
            Sub()
                Dim f As New ZenneNor.frmClientSetup
                f.Show()
                Dim users As DataTable = CType(f.DataGrid1.DataSource, DataSet).Tables("Users")
                users.Rows.Add("Ann", "1234567")
                users.Rows.Add("Bob", "7654321")
                f.cmdSave.PerformClick()
                f.cmdPublish.PerformClick()
                f.Close()
            End Sub)
        ' Each Users row holds a name and a code, in the order they were added.
        Assert.Equal({"Ann 1234567", "Bob 7654321"},
                     Table(Root & "/SetFiles/Usage_FSI.xml", "Users").Rows.Cast(Of DataRow)().Select(Function(r) r(0) & " " & r(1)).ToArray())
        ' The encrypted copy carries a number made from the machine name's last three characters;
        ' on a shorter name that step throws (the licence code's own result) and the copy is not written.
        If Len(Environment.MachineName) >= 3 Then
            Assert.Contains("The FSI users access has been updated", said)
            Assert.Equal(2, Table(Root & "/Shared/Settings/UsersSetup.xml", "Set_Fields").Rows.Count)
        End If
        Assert.Contains("The FSI settings file has been transfered to the Shared Folder", said)
        ' The published settings file must match the source text exactly.
        Assert.Equal(File.ReadAllText(Root & "/SetFiles/DorvitiaSet.fss"), File.ReadAllText(Root & "/Shared/Settings/DorvitiaSet.fss"))
        Assert.True(File.Exists(Root & "/Shared/DataType/DatasetType/DataSet_Z10.xml"))
    End Sub

    <Fact>
    Public Sub ClientAccessRefusesMoreUsersThanLicensed()
        ' Four users against a count of 1 must be refused, and the message carries that count.
        NbrClients = 1
        Dim said As List(Of String) = FormTest.RunAnswering(
            Sub()
                Dim f As New ZenneNor.frmClientSetup
                f.Show()
                Dim users As DataTable = CType(f.DataGrid1.DataSource, DataSet).Tables("Users")
                For Each u As String In {"Ann", "Bob", "Cid", "Dee"}
                    users.Rows.Add(u, "1")
                Next
                f.cmdSave.PerformClick()
                f.Close()
            End Sub)
        Assert.Equal({"Warning. ZenneNor is licensed for 1 users"}, said)
        ' Relies on the copied Usage_FSI.xml holding an empty Users table: nothing was written.
        Assert.Empty(Table(Root & "/SetFiles/Usage_FSI.xml", "Users").Rows)
    End Sub

    <Fact>
    Public Sub RegisterWritesTheRegistrationFileAndRefusesAKeyThatDoesNotVerify()
        ' frmRegister sets RootDirectory back to the install root when it loads.
        Dim install As String = "/Dorvitia Stream/ZenneNor"
        ' The registration text file is written under the install root's SetFiles.
        Directory.CreateDirectory(install & "/SetFiles")
        Dim ini As String = install & "/Bin/ResAddress.ini"
        ' Nothing stands for a missing file, compared the same way at 621.
        Dim iniBefore As String = If(File.Exists(ini), File.ReadAllText(ini), Nothing)
        Dim keyBefore As String = Nothing
        Dim prodId As String = Nothing
        Dim status As String = Nothing
        Dim job As Action =
            Sub()
                Dim f As New ZenneNor.frmRegister
                f.Show()
                prodId = f.txtProdID.Text
                ' Read after the form has loaded, so the value compared at 620 is the one in place
                ' just before Register is clicked.
                keyBefore = GetSetting("VB_Winset", "Setup", "Value3", "")
                f.txtUser.Text = "Ann Tester"
                f.txtOrg.Text = "Z10 Org"
                f.txtCity.Text = "Sampletown"
                f.cmdRegFile.PerformClick()
                ' A key made of repeated digits, which the test expects to fail verification.
                f.txtCode1.Text = "1234"
                f.txtCode2.Text = "1234"
                f.txtCode3.Text = "1234"
                f.txtCode4.Text = "1234"
                f.txtCode5.Text = "123456"
                f.cmdRegister.PerformClick()
                status = f.txtStatus.Text
                f.Close()
            End Sub
        Try
            FormTest.RunAnswering(job)
        Catch ex As Reflection.TargetInvocationException When Len(Environment.MachineName) < 3 AndAlso TypeOf ex.InnerException Is ArgumentException
            ' The Product ID is made from the machine name's last three characters: on a shorter
            ' name the screen's load stops there (the licence code's own result), and the job goes on.
        End Try
        Dim reg() As String = File.ReadAllLines(install & "/SetFiles/Register_FS_Integration.txt")
        ' VB treats Nothing as equal to "", so a Product ID left unset by a stopped load is
        ' expected as "0".
        Assert.Contains("  Product ID:      " & If(prodId = "", "0", prodId), reg)
        Assert.Contains("  Name:            Ann Tester", reg)
        Assert.Contains("  Company:         Z10 Org", reg)
        Assert.Contains("  City:            Sampletown", reg)
        ' Read from this test's FSI_Parameters.xml under Root.
        Assert.Equal({"Ann Tester", "Z10 Org"}, {Param("User"), Param("Organization")})

        ' A refused key leaves the status, the stored registry value and ResAddress.ini as they
        ' were.
        Assert.NotEqual("REGISTERED", status)
        Assert.Equal(keyBefore, GetSetting("VB_Winset", "Setup", "Value3", ""))
        Assert.Equal(iniBefore, If(File.Exists(ini), File.ReadAllText(ini), Nothing))
    End Sub

    <Fact>
    Public Sub AboutShowsTheRegisteredUserAndOrganization()
        SaveFSISetting("User", "Ann Tester")
        SaveFSISetting("Organization", "Z10 Org")
        ' The current key is kept so the Finally block can put it back after the test.
        Dim key As String = GetSetting("Dorvitia Stream", "Startup", "EnterKey2", "")
        ' the key a registration or a trial start leaves
        SaveSetting("Dorvitia Stream", "Startup", "EnterKey2", "13")
        Dim shown() As String = Nothing
        Try
            FormTest.RunOnUi(
                Sub()
                    Dim f As New ZenneNor.frmAbout
                    f.Show()
                    shown = {f.lblUser.Text, f.lblOrg.Text, f.lblWarning.Text}
                    f.Close()
                End Sub)
        Finally
            ' When no key was stored before, GetSetting returned its "" default, so the test's key
            ' is deleted instead of restored.
            If key = "" Then DeleteSetting("Dorvitia Stream", "Startup", "EnterKey2") Else SaveSetting("Dorvitia Stream", "Startup", "EnterKey2", key)
        End Try
        Assert.Equal("Ann Tester", shown(0))
        Assert.Equal("Z10 Org", shown(1))
        ' Only the opening of the warning text is checked.
        Assert.StartsWith("Warning: This computer program is protected", shown(2))
    End Sub

End Class
