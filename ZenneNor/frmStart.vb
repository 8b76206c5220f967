Option Strict Off
Option Explicit On

Imports System
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Imports stdole

''' <summary>
''' Drives the main screen, shown as an MDI child of frmMain, from the startup licence check to the
''' export buttons. On load, Expire_Date sets ValidCopy, and that flag decides which menus and
''' buttons stay usable. cmdOpenFile_Click copies the chosen report to a temporary file and reads
''' its first 50 lines. It then scans the settings file to find which saved titles and pivot fields
''' really occur, fills cmbTitles with "text###label" entries, and loads the shared ST list and the
''' Certif_val flag. The export buttons rely on that shared module state (ST, STV, DelimFile, filex,
''' Certif_val), so a report must be opened first, and opening one re-enables them. Each export sets
''' a browser flag such as XMLBrowser before showing frmBrowser and clears it afterwards.
''' </summary>
Friend Class frmStart
	''' <summary>
	''' Record buffer reused by every settings-file read loop: each pass overwrites all eleven
	''' fields with the next record before it is copied into ST.
	''' </summary>
	Dim VarSTX As SelSt
    ''' <summary>
    ''' Built up by CreateMyMenu and then assigned to Me.Menu, which replaces the designer's
    ''' MainMenu2 on this form.
    ''' </summary>
    Private mainMenu1 As New MainMenu
    Private menuItem1 As New MenuItem("&File")
    ''' <summary>
    ''' Disabled during load for the FSIClient and StdClient values of VersionFSI.
    ''' </summary>
    Private mUsers As New MenuItem("& FSI Clients Access Setup")
    Private mRegional As New MenuItem("&Options")
    Private mexitProgram As New MenuItem("E&xit")
	'-- TOOLS MENU ITEMS
    Private menuItem2 As New MenuItem("&Tools")
    ''' <summary>
    ''' Starts disabled and is turned on only by cmdOpenFile_Click, when at least one title reaches
    ''' status "B".
    ''' </summary>
    Private mChgSettings As New MenuItem("&Change Text Report Settings")
    ''' <summary>
    ''' Enabled once the settings-file scan of cmdOpenFile_Click has started.
    ''' </summary>
    Private mNewSettings As New MenuItem("&New Text Report Settings")
    Private mCsvSettings As New MenuItem("C&SV and Delimited files Settings")
    Private mImportSettings As New MenuItem("&Import Settings")
    Private mChangeList As New MenuItem("&List of Values")
    Private mManagement As New MenuItem("&Reports Settings List")
    Private mGenerateBatch As New MenuItem("&Generate Batch")
    Private mCreateHTMLInterface As New MenuItem("Create &HTML Interface")
    Private mDatabaseConnection As New MenuItem("&Database Connection")
    Private mChangeDatSetTypes As New MenuItem("Change Dataset &Fields Types ")
    Private mChangeTableTypes As New MenuItem("Change Table Fields Types - &Append Table ")
	'-- HELP MENU
    Private menuItem3 As New MenuItem("&Help")
    Private mhelp As New MenuItem("&Help")
    Private about As New MenuItem("&About")
    Private register As New MenuItem("&Register")
    ''' <summary>
    ''' One wait form kept for the life of this form; cmdOpenFile_Click shows and hides it instead
    ''' of closing it, so it can be shown again on the next open.
    ''' </summary>
    Private fWaitEx As New frmWait
    ''' <summary>
    ''' Byte length of the last file passed to Check_file_size.
    ''' </summary>
    Private maxfilesize As Long
    ''' <summary>
    ''' Set only by Expire_Date; while False, load disables file opening and most tools, and
    ''' cmdOpenFile_Click returns before reading anything.
    ''' </summary>
    Private ValidCopy As Boolean
    ''' <summary>
    ''' Scratch string used by Expire_Date to build "Mon d,yyyy" text for CDate.
    ''' </summary>
    Private DateVar As String
    Private ExcelWasNotRunning As Boolean
    Private TrialCopy As Boolean
    Private ProdID As Double

	Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As Long) As Long
	Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As Long, ByVal wMsg As Long, ByVal wParam As Long, ByVal lParam As Long) As Long
	
	''' <summary>
	''' Registers the VB6-style default instance: when the DefInstance getter is building the form
	''' (m_InitializingDefInstance), or when this type holds the program entry point, the first
	''' instance becomes the shared default, and a reflection failure there is ignored. After
	''' InitializeComponent it makes itself a child of frmMain's default instance and shows both
	''' forms, so constructing a frmStart always puts it on screen.
	''' </summary>
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try 
					'For the start-up form, the first instance created is the default instance.
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		Me.MdiParent = frmMain.DefInstance
		frmMain.DefInstance.Show()
		Me.Show()
	End Sub
#Region "Upgrade Support "
	''' <summary>
	''' Shared default instance handed out by DefInstance.
	''' </summary>
	Private Shared m_vb6FormDefInstance As frmStart
	''' <summary>
	''' True only while the DefInstance getter runs New, so the constructor can tell it must take
	''' over as default instance.
	''' </summary>
	Private Shared m_InitializingDefInstance As Boolean
	''' <summary>
	''' Lazily creates the default form when none exists or the previous one was disposed. Since the
	''' constructor calls Show, reading this after the form was closed opens a fresh start screen.
	''' </summary>
	Public Shared Property DefInstance() As frmStart
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New frmStart
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As frmStart)
			m_vb6FormDefInstance = Value
		End Set
	End Property
	#End Region
	
	' -- defined this procedure for $100 version
	Private Sub cmdNewExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim X As Exception
		' Empties the shared field list and, together with STPosition = 0, makes frmSettings open
		' with no fields loaded.
		ReDim ST(0)
		Try 
			' The export buttons read ST, which is being reset here, so they stay disabled until
			' cmdOpenFile_Click validates a report again.
			cmdXMLOutput.Enabled = False
			cmdHTML.Enabled = False
			cmdXMLandXSLT.Enabled = False
			cmdProcess.Enabled = False
			cmdPDF.Enabled = False
			cmdExcelCr.Enabled = False
			cmdWord.Enabled = False
			STPosition = 0
			'-- NOT ONLY ONE INSTANCE OF THIS FORM IS DISPLAYED ON SCREEN.
			frmSettings.DefInstance.Show 
			frmSettings.DefInstance.Text = "Settings"
		Catch X
		End Try
	End Sub
	Private Sub cmdProcess_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		' Clears the shared ExcelExist flag that cmdProcess_Click sets to True.
		ExcelExist = False
	End Sub
	Private Sub cmdSettings_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim X As Exception
		Try 
			cmdXMLOutput.Enabled = False
			cmdHTML.Enabled = False
			cmdXMLandXSLT.Enabled = False
			cmdProcess.Enabled = False
			cmdPDF.Enabled = False
			cmdExcelCr.Enabled = False
			cmdWord.Enabled = False
			' cmbTitles is a DropDownList filled only with "text###label" entries. For
			' "INVOICES###Monthly", AppTitleY gets the text before ### ("INVOICES") and MyTitleY
			' the text after it ("Monthly").
			If Not cmbTitles.Text = "" Then
				AppTitleY = Mid(cmbTitles.Text, 1, VB.InStr(1, cmbTitles.Text, "###") - 1)
				MyTitleY = Mid(cmbTitles.Text, InStr(1, cmbTitles.Text, "###") + 3)
			End If
			'-- NOT ONLY ONE INSTANCE OF THIS FORM IS DISPLAYED ON SCREEN
			frmSettings.DefInstance.Show 
			frmSettings.DefInstance.Text = "Settings"
		Catch X
		End Try
	End Sub
	Private Sub cmdXMLandXSLT_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim X As Exception
		Try 
			' Resets the flags cmdXMLandXSLT_Click raises; the Try has no effect on two
			' assignments.
			XSLTExist = False
			XMLBrowser = False
		Catch X
		End Try
	End Sub
	Private Sub cmdXMLOutput_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		' Clears the flag cmdXMLOutput_Click sets before showing the browser.
		XMLBrowser = False
	End Sub
	Private Sub frmStart_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Every export button and the settings-edit menus start disabled; only cmdOpenFile_Click
        ' turns them on again, after a report matches a saved layout.
        Me.WindowState = FormWindowState.Maximized
        mChgSettings.Enabled = False
        cmdProcess.Enabled = False
        mNewSettings.Enabled = False
        mCsvSettings.Enabled = False
        mGenerateBatch.Enabled = True
        mCreateHTMLInterface.Enabled = True
        mDatabaseConnection.Enabled = True
        cmdXMLOutput.Enabled = False
        cmdHTML.Enabled = False
        cmdXMLandXSLT.Enabled = False
        cmdViewTextFile.Enabled = False
        cmdPDF.Enabled = False
        cmdExcelCr.Enabled = False
        cmdWord.Enabled = False
        Me.Height = 1000
        Me.Width = 1200
        ' SET THE WIDTH OF THE FORM
        Panel1.Width = Me.Width * 0.95

        ' Must run before the ValidCopy checks below, because it is the only code that sets
        ' ValidCopy and the expiry text in lblComment.
        Expire_Date()
        If ValidCopy = False Then
            cmdOpenFile.Enabled = False
        End If
        ' Called once per form; a second call would add every menu item and every Click handler
        ' again.
        CreateMyMenu()
        ' Makes the first 20 characters of the label a link whose LinkData is the target that
        ' LinkLabel1_LinkClicked opens.
        LinkLabel1.Links.Add(0, 20, "www.reportco.example")

        ' An invalid copy leaves these tools disabled and returns before the certified-title list
        ' and version labels are loaded.
        If ValidCopy = False Then
            cmdViewTextFile.Enabled = False
            mImportSettings.Enabled = False
            mCsvSettings.Enabled = False
            mChangeList.Enabled = False
            mGenerateBatch.Enabled = False
            mCreateHTMLInterface.Enabled = False
            mDatabaseConnection.Enabled = False
            Exit Sub
        End If

        ' Certif_List keeps one spare slot at the end: each row grows the array by one and writes
        ' at UBound-1. After two rows UBound is 2, and the titles sit at 0 and 1.
        ReDim Certif_List(0)
        Try
            Dim ds As New DataSet
            ' A missing Certified_Reports file or a missing Report_Row table raises here; the
            ' empty Catch then leaves Certif_List with no titles (UBound 0).
            ds.ReadXml(Certified_Reports)
            Dim dt As DataTable = ds.Tables("Report_Row")
            Dim dr As DataRow = dt.NewRow
            For Each dr In dt.Rows
                ReDim Preserve Certif_List(UBound(Certif_List) + 1)
                ' Only the first column of each Report_Row row is kept.
                Certif_List(UBound(Certif_List) - 1) = dr(0)
            Next
        Catch ex As Exception
        End Try

        '  WRITE THE CLIENT OR  STANDALONE VERSION IN THE WINDOWS TITLE
        Try
            ' Both client values hide the admin tools (batch, HTML interface, database connection,
            ' table types, client access setup).
            If VersionFSI = "FSIClient" Or VersionFSI = "StdClient" Then
                lblDorvaDex.Text = "Dorvitia Stream Reports"
                mGenerateBatch.Enabled = False
                mCreateHTMLInterface.Enabled = False
                mDatabaseConnection.Enabled = False
                mChangeTableTypes.Enabled = False
                mUsers.Enabled = False
            End If

            If VersionFSI = "FSIClient" Then
                lblFSIVersion.Text = "ZenneNor Client"
            End If
            If VersionFSI = "StdClient" Then
                lblFSIVersion.Text = "ZenneNor Standalone"
            End If
            Dim myPATH As String
            ' The shared Crystal folder is shown only when that setting is non-empty; otherwise
            ' the label keeps its designer text.
            myPATH = GetFSISetting("Crystal_Folder") 'Get the path where the crystal reports are stored

            If myPATH <> "" Then
                lblSharedPath.Text = myPATH
            End If
        Catch ex As Exception

        End Try
    End Sub

    ' FIRST APP MENUS
    Public Sub CreateMyMenu()
        ' Items appear in the order they are added, so the Add calls set the menu order. Each
        ' handler is attached here rather than with Handles, which is why a second call would
        ' duplicate them.
        mainMenu1.MenuItems.Add(menuItem1)
        mainMenu1.MenuItems.Add(menuItem2)
        mainMenu1.MenuItems.Add(menuItem3)
        menuItem1.MenuItems.Add(mRegional)
        menuItem1.MenuItems.Add(mUsers)
        menuItem1.MenuItems.Add(mexitProgram)
        '-- TOOLS MENU   
        menuItem2.MenuItems.Add(mChgSettings)
        menuItem2.MenuItems.Add(mNewSettings)
        menuItem2.MenuItems.Add(mCsvSettings)
        menuItem2.MenuItems.Add(mImportSettings)
        menuItem2.MenuItems.Add(mChangeList)
        menuItem2.MenuItems.Add(mManagement)
        menuItem2.MenuItems.Add(mGenerateBatch)
        menuItem2.MenuItems.Add(mCreateHTMLInterface)
        menuItem2.MenuItems.Add(mDatabaseConnection)
        menuItem2.MenuItems.Add(mChangeDatSetTypes)
        menuItem2.MenuItems.Add(mChangeTableTypes)
        '-- HELP MENU
        menuItem3.MenuItems.Add(mhelp)
        menuItem3.MenuItems.Add(about)
        menuItem3.MenuItems.Add(register)


        AddHandler mManagement.Click, AddressOf mManagement_Click
        AddHandler mRegional.Click, AddressOf mRegional_Click
        AddHandler mUsers.Click, AddressOf mUsers_Click
        AddHandler mexitProgram.Click, AddressOf mexitProgram_Click

        AddHandler mChgSettings.Click, AddressOf mChgSettings_Click
        AddHandler mNewSettings.Click, AddressOf mNewSettings_Click
        AddHandler mImportSettings.Click, AddressOf mImportSettings_Click
        AddHandler mCsvSettings.Click, AddressOf mCsvSettings_Click
        AddHandler mChangeList.Click, AddressOf mChangeList_Click
        AddHandler mGenerateBatch.Click, AddressOf mGenerateBatch_Click
        AddHandler mCreateHTMLInterface.Click, AddressOf mCreateHTMLInterface_Click
        AddHandler mDatabaseConnection.Click, AddressOf mDatabaseConnection_Click
        AddHandler mChangeDatSetTypes.Click, AddressOf mChangeDatSetTypes_Click
        AddHandler mChangeTableTypes.Click, AddressOf mChangeTableTypes_Click

        AddHandler mhelp.Click, AddressOf mhelp_Click
        AddHandler about.Click, AddressOf about_Click
        AddHandler register.Click, AddressOf register_Click
        ' Replaces MainMenu2 from InitializeComponent as the visible menu.
        Me.Menu = mainMenu1
    End Sub
    '-- MANAGEMENT OF THE REPORTS SETTING IN THE DATABASE
    Private Sub mManagement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Each click creates a new form instance, so several copies can be open at once; any
            ' exception is shown in full in a message box. The other tool menus below follow the
            ' same pattern.
            Dim frmThis As New frmManagement
            frmThis.Show()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub
    '-- SET UP PARAMETERS FOR FSI CLIENTS
    Private Sub mUsers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim frmThis As New frmClientSetup
            frmThis.Show()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub
    '-- SET THE REGIONAL OPTIONS
    Private Sub mRegional_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim frmThis As New frmRegional
            frmThis.Show()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub
    '-- EXIT PROGRAM
    Private Sub mexitProgram_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Ends the message loop for the whole application, not only this child form.
        Application.Exit()
    End Sub
    '-- INFOR ABOUT REGISTRATION STATUS
    Private Sub register_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim frmReg As New frmRegister
            frmReg.Show()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub
    '-- GENERATE HTML FILES THAT WILL SEND TO QUERRY STRING THE TEXT INFO
    Private Sub mCreateHTMLInterface_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim frmWeb As New frmWeb
            frmWeb.Show()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub
    '-- 'SETS IF TRUE ODBC CONNECTION
    Private Sub mDatabaseConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim frmDb As New frmDbConnection
            frmDb.Show()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub
    '-- GENERATE SQL SERVER BATCH
    Private Sub mGenerateBatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim frmSet As New frmBatch
            frmSet.Show()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub
    '-- changes from Decimal to TEXT the fields type in case for the dataset
    Private Sub mChangeDatSetTypes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim frmSet As New frmDatSetFieldsType
            frmSet.Show()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub
    '-- changes from Decimal to TEXT the fields type in case of append 
    Private Sub mChangeTableTypes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim frmSet As New frmDbTableFldTypes
            frmSet.Show()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub
    '-- TOOLS MENU
    '-- CHANGES THE WIDTHS AND FIELDS POSITIONS
    Private Sub mChgSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' False tells the settings form to edit existing settings. ST is not cleared here, so
            ' it still holds the fields loaded by cmdOpenFile_Click or cmbTitles_Leave for the
            ' selected title.
            NewSettingsVal = False
            cmdXMLOutput.Enabled = False
            cmdHTML.Enabled = False
            cmdXMLandXSLT.Enabled = False
            cmdProcess.Enabled = False
            cmdPDF.Enabled = False
            cmdExcelCr.Enabled = False
            cmdWord.Enabled = False
            If Not cmbTitles.Text = "" Then
                AppTitleY = Mid(cmbTitles.Text, 1, VB.InStr(1, cmbTitles.Text, "###") - 1)
                MyTitleY = Mid(cmbTitles.Text, InStr(1, cmbTitles.Text, "###") + 3)
            End If
            ' Same shared settings window as the other settings entries, only with NewSettingsVal
            ' switched.
            frmSettings.DefInstance.Show
            frmSettings.DefInstance.Text = "Settings"
        Catch ex As Exception

        End Try
    End Sub
    '-- CREATE NEW SETTINGS FOR TEXT REPORTS
    Private Sub mNewSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' New settings start from empty ST and STY lists and NewSettingsVal = True.
        ReDim ST(0)
        ReDim STY(0)
        Try
            NewSettingsVal = True
            cmdXMLOutput.Enabled = False
            cmdHTML.Enabled = False
            cmdXMLandXSLT.Enabled = False
            cmdProcess.Enabled = False
            cmdPDF.Enabled = False
            cmdExcelCr.Enabled = False
            cmdWord.Enabled = False

            STPosition = 0
            frmSettings.DefInstance.Show

            frmSettings.DefInstance.Text = "Settings"
        Catch ex As Exception
        End Try
    End Sub
    '-- IMPORT SETTINGS FROM OTHER FSI INSTALLATION
    Private Sub mImportSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Unlike the other menu handlers, there is no Try here, so an exception from frmImport is
        ' not caught in this method.
        Dim frmThis As New frmImport
        frmThis.Show()
    End Sub
    '--- SAVES SETTINGS TO TAKE DATA FROM A DELIMITED .CSV FILE
    Private Sub mCsvSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The form instance is created before the Try, so a failure while constructing it is not
        ' caught by the handler's Catch.
        Dim frmCsv As New frmCsvSettings
        ReDim ST(0)
        ReDim STY(0)
        Try
            NewSettingsVal = True
            cmdXMLOutput.Enabled = False
            cmdHTML.Enabled = False
            cmdXMLandXSLT.Enabled = False
            cmdProcess.Enabled = False
            cmdPDF.Enabled = False
            cmdExcelCr.Enabled = False
            cmdWord.Enabled = False

            STPosition = 0
            frmCsv.Show()

        Catch ex As Exception
        End Try
    End Sub
    '-- DISPLAY THE LIST OF VALUES THAT ARE USED IN INDETERMINATE REPORTS
    Private Sub mChangeList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Also opens without a Try; the list it edits feeds CreateListOfValues, which is used when
        ' DetailPivot fields are validated.
        Dim frmLst As New frmListValues
        frmLst.Show()
    End Sub
    '--- DISPLAY HELP PROGRAM
    Private Sub mhelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' The help file path is built from RootDirectory at click time; a missing file raises
            ' into the empty Catch.
            Help.ShowHelp(Me, RootDirectory & "\bin\ZenneNor Help.chm")
        Catch ex As Exception
        End Try
    End Sub
    '-- DISPLAY INFORMATION ABOUT
    Private Sub about_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frmAb As New frmAbout
        frmAb.Show()
    End Sub
    Private Sub cmbTitles_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTitles.Leave
        ' Reloads ST for the title chosen in the combo box, using the same record loop as
        ' cmdOpenFile_Click.
        Dim Title, MyTitle As String
        Dim MyStartTitle As Boolean
        Try
            ' Splits "text###label" in the same way cmdSettings_Click does.
            Title = Mid(cmbTitles.Text, 1, InStr(cmbTitles.Text, "###") - 1)
            MyTitle = Mid(cmbTitles.Text, InStr(cmbTitles.Text, "###") + 3)
            ' Settings records are comma-delimited values read with Input, eleven per record in a
            ' fixed order; a reader that takes a different number of fields would shift every
            ' later record.
            FileOpen(6, FileSettings, OpenMode.Input)
            ' ST(0) stays unused; matched records start at index 1.
            ReDim ST(0)
            MyStartTitle = False
            Do While Not EOF(6)
                Input(6, VarSTX.SelType)  ' Type
                Input(6, VarSTX.SelText)  ' Text
                Input(6, VarSTX.SelRow)  ' Row
                Input(6, VarSTX.SelCol)  ' Column
                Input(6, VarSTX.SelLen)  ' Length
                Input(6, VarSTX.NbrChar) ' Characters considered
                Input(6, VarSTX.selLabel) ' Field Name
                Input(6, VarSTX.ListName) ' Flags or table name for lookup
                Input(6, VarSTX.selRef)  ' Field reference
                Input(6, VarSTX.RefRows) ' Nbr of rows back  to qualify the reference
                Input(6, VarSTX.OrdNbr)  ' Field Order Nbr

                ' Stored positions are kept multiplied, so they are divided and truncated: a
                ' stored row of 38 gives Int(38/3) = 12, a stored column of 70 gives 10, and a
                ' stored length of 90 gives 8.
                VarSTX.SelRow = Int(VarSTX.SelRow / 3)
                VarSTX.SelCol = Int(VarSTX.SelCol / 7)
                VarSTX.SelLen = Int(VarSTX.SelLen / 11)
                ' Tested before the match below, so the matching Title record itself does not stop
                ' the loop; the next Title after it does.
                If VarSTX.SelType = "Title" And MyStartTitle Then
                    Exit Do   ' In order to exit the loop because the first title was found
                End If
                ' The chosen title is found by comparing both its text and its label, trimmed, so
                ' two titles with the same text but different labels stay apart.
                If Trim(VarSTX.SelText) = Trim(Title) And Trim(VarSTX.selLabel) = Trim(MyTitle) Then
                    MyStartTitle = True
                End If

                ' ST receives the matched Title record followed by all of its field records, up to
                ' the next Title.
                If MyStartTitle Then
                    ReDim Preserve ST(UBound(ST) + 1)
                    ST(UBound(ST)) = VarSTX
                End If

            Loop
            FileClose(6)
        Catch ex As Exception
            FileClose(6)
        End Try
    End Sub
    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Keep track of the link clicked by setting the Visited property to true. 
        LinkLabel1.Links(LinkLabel1.Links.IndexOf(e.Link)).Visited = True
        ' Opens the LinkData text through the shell's default handler for it.
        System.Diagnostics.Process.Start(e.Link.LinkData.ToString())
    End Sub
    ' Get the file Size
    Public Sub Check_file_size(ByVal filewatch As Object)
        ' The Object parameter is converted to a path string through late binding (Option Strict
        ' Off); a bad path raises to the caller.
        Dim FileInf As New System.IO.FileInfo(filewatch)
        maxfilesize = FileInf.Length
    End Sub
	''' <summary>
	''' Runs the whole open-and-validate sequence: pick a file, copy it to InputFiles\tmp_filex.txt,
	''' normalise its line ends, and keep its first 50 lines. It then scans the settings file to
	''' grade each saved title, fills cmbTitles and enables the exports, rebuilds ST for the first
	''' valid title, and finally sets Certif_val.
	''' </summary>
	Private Sub cmdOpenFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpenFile.Click
        Dim FieldX(50) As String
        Dim LL0, LX, D4K, DSEXT, LCR As Short
        Dim ListVal(), VarField(,) As String
        Dim ListVal1(0), ListVal2(0) As String
        Dim Output, IJ, IJ1, VRow, I As Integer
        Dim ValFound, C, MySetting, DateString, FirstTitle, myStart, TitleExists1 As Boolean
        Dim CheckLine, MyFileName, MyRead, Disp, VarDisp, VarA, VarB, VarC, VarD, VarTitle, MyTitle As String
        Dim SourcefInfo, FILEX1 As String
        Dim FileBName As String
        Dim fsize As Long
        Dim beforeSel As String
        Dim AfterSel As String
        Dim strPath As String
        Dim fileExists As Boolean
        Dim IsDocNbrReport As Boolean
        Dim DTitle As SelSt
        Dim FS0 As Integer
        ' Default separators used when a DetailPivot field is "." or "/". Both are taken from
        ' settings only when DecimalSep is non-empty.
        VarC = "."
        VarD = "/"
        If GetFSISetting("DecimalSep") <> "" Then
            VarC = GetFSISetting("DecimalSep")
            VarD = GetFSISetting("DateSep")
        End If
        ' Clears the state of any earlier report and disables every export until this run
        ' validates the new one.
        STPosition = 0
        myStart = False
        ValFound = False
        FirstTitle = True
        mChgSettings.Enabled = False
        mNewSettings.Enabled = False
        cmbTitles.Visible = True
        cmdProcess.Enabled = False
        cmdXMLOutput.Enabled = False
        cmdHTML.Enabled = False
        cmdXMLandXSLT.Enabled = False
        cmdViewTextFile.Enabled = True
        cmbTitles.Text = ""
        lblComment.Visible = False
        cmdPDF.Enabled = False
        cmdExcelCr.Enabled = False
        cmdWord.Enabled = False
        ' The wait form is shown only for a valid copy, which matches the early exit below, where
        ' nothing is read.
        If ValidCopy = True Then
            fWaitEx.Show()
        End If
        Try
            ' Fixed temporary path; every run overwrites the previous copy.
            FILEX1 = RootDirectory & "\InputFiles\tmp_filex.txt"

            cmbTitles.Items.Clear()
            If ValidCopy = False Then
                cmdViewTextFile.Enabled = False
                Exit Sub
            End If
            '-- OPEN RECORD TYPES OF THE DESIGNATED FILE
            lblComment.Text = ""
            ' A cancelled dialog ends the open here while no file was chosen before; otherwise
            ' filex takes FileName, which after a cancel is still the file opened last.
            If CommonDialog1.ShowDialog() <> System.Windows.Forms.DialogResult.OK AndAlso CommonDialog1.FileName = "" Then
                CommonDialog1.InitialDirectory = RootDirectory
                fWaitEx.Hide()
                Exit Sub
            End If
            ' Assigned after ShowDialog, so it only affects the next time the dialog opens.
            CommonDialog1.InitialDirectory = RootDirectory
            ' filex is shared with the export routines, so they always work on the most recently
            ' opened report.
            filex = CommonDialog1.FileName
            FileBName = filex

        Catch

        End Try



        Try
            ' After the copy, filex points at the temporary file, so ExtendFile, ReadUnix and
            ' AddBlankLines work on the copy while lblSelectedFile still shows the original name.
            ' If the copy fails, the error is shown and the open stops.
            FileCopy(filex, FILEX1)
            filex = FILEX1
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
            fWaitEx.Hide()
            Exit Sub
        End Try

        Try
            Refresh()
            ' The label shows Round(bytes / 1023 + 1) KB: 2048 bytes gives 2.002 + 1, which rounds
            ' to 3, and an empty file shows 1, so the figure is never 0.
            Check_file_size(filex)
            ' Write the selectet file with its name and size
            lblSelectedFile.Text = FileBName & " ( Size:" & CStr(Math.Round(maxfilesize / 1023 + 1)) & " KB)"
        Catch
        End Try

        '--OPEN SETTINGS FILE TO GET ALL FIELDS OF EACH REPORT TITLE
        Try
            '-- SEE IF THE REPORT HAS CR-LF AT THE END OF LINE
            Dim LineReturn As String
            ' Set True when a carriage-return character is found near the start of the file; the
            ' name is used as it stands.
            Dim NoLineReturn As Boolean
            NoLineReturn = False
            FileOpen(7, filex, OpenMode.Input)
            Dim MyCount1 As Integer
            MyCount1 = 0
            ' Reads one character at a time and stops after the 601st, so a carriage return
            ' further in is not seen, and such a file goes to ReadUnix.
            Do While Not EOF(7)
                MyCount1 = MyCount1 + 1
                LineReturn = InputString(7, 1)

                If LineReturn = Chr(13) Then
                    NoLineReturn = True
                End If
                If MyCount1 > 600 Then
                    Exit Do
                End If
            Loop
            FileClose(7)
            ' Selects ExtendFile when a carriage return was seen and ReadUnix otherwise; both
            ' receive the temporary copy.
            If NoLineReturn Then
                ExtendFile(filex)
            Else
                ReadUnix((filex))
            End If
            '-- READ THE FIRST 50 LINES OF THE SELECTED FILE
            '-- MODIFIED 05/27/2004 PREVIOUSLY WAS FIXED TO 30 ROWS
            FileOpen(5, filex, OpenMode.Input)
            ' FieldX(1) to FieldX(50) hold the first 50 lines and FieldX(0) is never filled; a
            ' shorter file leaves the later slots unset.
            LL0 = 0
            LX = 0
            Do While Not EOF(5) And LL0 < 50
                '-- EXTRACTS EACH ROW
                MyRead = LineInput(5)
                LL0 = LL0 + 1
                FieldX(LL0) = MyRead
            Loop
            FileClose(5)
            ' Channel 6 stays open for the whole scan and is closed after the loop, or in the
            ' Catch when an exception inside the loop ends the scan.
            FileOpen(6, FileSettings, OpenMode.Input)
            ReDim ST(0)
            ' DelimFile goes True only when a "Delimited_" title is matched below; the exports
            ' later use it to choose between the text-report and CSV routines.
            DelimFile = False

            Dim TitleOK As Boolean
            Dim TsavedOK, DsavedOK, FsavedOK As Boolean
            Dim DetailExists As Boolean
            Dim count As Integer
            ' STV(1) receives the matched delimited title record.
            ReDim STV(1)
            ' Collects one entry per DetailPivot record.
            Dim ListVal3(0) As SelSt '-- THIS VARIABLE IS USED FOR TITLE STATUS
            DsavedOK = False
            '-- VALIDATE TITLES STATUS
            ReDim ListVal2(0)
            ' Creating new settings is allowed as soon as a report is open, whether or not any
            ' saved title matches it.
            mNewSettings.Enabled = True
            mCsvSettings.Enabled = True

            ' Each title is graded in ListVal1, in the slot that matches its ListVal2 entry: "A"
            ' when the title text is found, "B" once a pivot check passes, and "C" once any pivot
            ' check fails. "C" sticks, because the "B" branch requires that the slot is not
            ' already "C".
            Do While Not EOF(6)
                Input(6, VarSTX.SelType)  ' Type
                Input(6, VarSTX.SelText)  ' Text
                Input(6, VarSTX.SelRow)  ' Row
                Input(6, VarSTX.SelCol)  ' Column
                Input(6, VarSTX.SelLen)  ' Length
                Input(6, VarSTX.NbrChar) ' Characters considered
                Input(6, VarSTX.selLabel) ' Field Name
                Input(6, VarSTX.ListName) ' Flags or table name for lookup
                Input(6, VarSTX.selRef)  ' Field reference
                Input(6, VarSTX.RefRows) ' Nbr of rows back  to qualify the reference
                Input(6, VarSTX.OrdNbr)  ' Field Order Nbr

                ' Same truncating division as in cmbTitles_Leave. A stored column below 7 becomes
                ' 0, and Mid with start 0 raises, which ends the whole scan through the Catch.
                VarSTX.SelRow = Int(VarSTX.SelRow / 3)
                VarSTX.SelCol = Int(VarSTX.SelCol / 7)
                VarSTX.SelLen = Int(VarSTX.SelLen / 11)
                '-- START READING THE SETTINGS TITLES
                If VarSTX.SelType = "Title" And myStart Then
                    ' Every new Title record switches myStart off, so later pivot records are
                    ' checked only if they belong to a title that was found.
                    myStart = False
                End If
                If VarSTX.SelType = "Title" Or VarSTX.SelType = "DetailPivot" Or VarSTX.SelType = "HeaderPivot" Or VarSTX.SelType = "FooterPivot" Then
                    '-- CHECK IF THE CORESPONDING TITLE EXISTS
                    If VarSTX.SelType = "Title" Then
                        ' The title text may appear anywhere in its configured row among the first
                        ' 50 lines. A row above 50 indexes past FieldX and ends the scan through
                        ' the Catch.
                        If InStr(FieldX(VarSTX.SelRow), VarSTX.SelText) > 0 Then
                            myStart = True
                            ' ListVal2 and ListVal1 grow together; ListVal1 is kept one slot
                            ' larger, and the current title's status is always read at
                            ' UBound(ListVal2).
                            ReDim Preserve ListVal2(UBound(ListVal2) + 1)
                            ReDim Preserve ListVal1(UBound(ListVal2) + 1)
                            ListVal2(UBound(ListVal2)) = VarSTX.SelText & "###" & VarSTX.selLabel
                            ListVal1(UBound(ListVal2)) = "A"
                        End If
                    End If
                    '-- VALIDATES EXISTENCE OF HEADER PIVOT FIELD
                    If VarSTX.SelType = "HeaderPivot" And myStart Then
                        ' The pivot text must match exactly at its stored column and length. The
                        ' first 50 lines are tried first, and then the whole file.
                        TitleOK = False
                        '-- CHECKS FOR THE ENTIRE REPORT IN CASE THAT 
                        'Fix "HeaderPivot" validation 03/06/2002
                        LL0 = 1
                        Do
                            ' Form-feed characters at either end are stripped from FieldX in
                            ' place, so later pivot checks compare against the stripped lines.
                            If Microsoft.VisualBasic.Right(FieldX(LL0), 1) = Chr(12) Then
                                FieldX(LL0) = Microsoft.VisualBasic.Left(FieldX(LL0), Microsoft.VisualBasic.Len(FieldX(LL0)) - 1)
                            End If
                            If VB.Left(FieldX(LL0), 1) = Chr(12) Then
                                FieldX(LL0) = Mid(FieldX(LL0), 2)
                            End If
                            ' There is no early exit, so when several rows match, SelRow ends on
                            ' the last one.
                            If Mid(FieldX(LL0), VarSTX.SelCol, VarSTX.SelLen) = VarSTX.SelText Then
                                TitleOK = True
                                VarSTX.SelRow = LL0
                            End If
                            LL0 = LL0 + 1
                        Loop While LL0 <= 50

                        ' This fallback re-reads the full temporary file on channel 8 and stops at
                        ' the first match.
                        If TitleOK = False Then
                            FileOpen(8, filex, OpenMode.Input)
                            Do While Not EOF(8)
                                MyRead = LineInput(8)
                                If Microsoft.VisualBasic.Right(MyRead, 1) = Chr(12) Then
                                    MyRead = Microsoft.VisualBasic.Left(MyRead, Microsoft.VisualBasic.Len(MyRead) - 1)
                                End If
                                If Microsoft.VisualBasic.Left(MyRead, 1) = Chr(12) Then
                                    MyRead = Mid(MyRead, 2)
                                End If
                                If Mid(MyRead, VarSTX.SelCol, VarSTX.SelLen) = VarSTX.SelText Then
                                    TitleOK = True
                                    Exit Do
                                End If
                            Loop
                            FileClose(8)
                        End If

                        ' A passing pivot grades the title "B" unless an earlier pivot already
                        ' made it "C".
                        If TitleOK And Not ListVal1(UBound(ListVal2)) = "C" Then
                            ListVal1(UBound(ListVal2)) = "B"
                        Else
                            ListVal1(UBound(ListVal2)) = "C"
                        End If
                    End If
                    ' Footer pivots are validated exactly like header pivots.
                    If VarSTX.SelType = "FooterPivot" And myStart Then
                        TitleOK = False
                        'Fix HeaderPivot validation 03/06/2002
                        '-- CHECKS FOR THE ENTIRE REPORT IN CASE THAT
                        LL0 = 1
                        Do
                            If Microsoft.VisualBasic.Right(FieldX(LL0), 1) = Chr(12) Then
                                FieldX(LL0) = Microsoft.VisualBasic.Left(FieldX(LL0), Microsoft.VisualBasic.Len(FieldX(LL0)) - 1)
                            End If
                            If VB.Left(FieldX(LL0), 1) = Chr(12) Then
                                FieldX(LL0) = Mid(FieldX(LL0), 2)
                            End If
                            If Mid(FieldX(LL0), VarSTX.SelCol, VarSTX.SelLen) = VarSTX.SelText Then
                                TitleOK = True
                                VarSTX.SelRow = LL0
                            End If
                            LL0 = LL0 + 1
                        Loop While LL0 <= 50

                        If TitleOK = False Then
                            FileOpen(8, filex, OpenMode.Input)
                            Do While Not EOF(8)
                                MyRead = LineInput(8)
                                If Microsoft.VisualBasic.Right(MyRead, 1) = Chr(12) Then
                                    MyRead = Microsoft.VisualBasic.Left(MyRead, Microsoft.VisualBasic.Len(MyRead) - 1)
                                End If
                                If Microsoft.VisualBasic.Left(MyRead, 1) = Chr(12) Then
                                    MyRead = Mid(MyRead, 2)
                                End If
                                If Mid(MyRead, VarSTX.SelCol, VarSTX.SelLen) = VarSTX.SelText Then
                                    TitleOK = True
                                    Exit Do
                                End If
                            Loop
                            FileClose(8)
                        End If

                        If TitleOK And Not ListVal1(UBound(ListVal2)) = "C" Then
                            ListVal1(UBound(ListVal2)) = "B"
                        Else
                            ListVal1(UBound(ListVal2)) = "C"
                        End If
                    End If
                    ' A detail pivot also passes when the text in its column equals any entry of
                    ' its list of values.
                    If VarSTX.SelType = "DetailPivot" And myStart Then
                        DetailExists = False
                        ReDim Preserve ListVal3(UBound(ListVal3) + 1)
                        ListVal3(UBound(ListVal3)) = ST(FS0)
                        ' -- VARIABLE USED TO DISABLE PROCESS BUTTUN
                        ' -- SET COMAS TO DOTS AND CHANGE DATE SEPARATOR ACCORDING WITH THE SETTINGS
                        DsavedOK = True
                        ' --- LOOK IF A LIST OF VALUES WAS CREATED AND USED FOR THIS FIELD
                        ReDim ListOfValues(0)
                        ' ListOfValues is emptied for every DetailPivot and filled from the list
                        ' named by that record, if any.
                        If Not VarSTX.ListName = "" Then
                            CreateListOfValues(VarSTX.ListName)
                        End If
                        'SEARCHES THE ENTIRE REPORT IN CASE THAT SOMETHING
                        'GoesWrong. If I find a detailPivot field  in the first 50 lines I exit Do
                        ' -- ANALYZE THE FIRST 50 LINES
                        LL0 = 1
                        Do
                            VarDisp = VarSTX.SelText
                            'IF THE FIELD IS NOT NUMERIC REEMPLACES COMMA BT A DOT

                            If VarDisp = "." Then
                                ' A field text of exactly "." or "/" is replaced by the configured
                                ' separator: with DecimalSep set to ",", the check looks for ","
                                ' in that column.
                                VarDisp = VarC
                            End If
                            If VarDisp = "/" Then
                                VarDisp = VarD
                            End If
                            If Microsoft.VisualBasic.Right(FieldX(LL0), 1) = Chr(12) Then
                                FieldX(LL0) = Microsoft.VisualBasic.Left(FieldX(LL0), Microsoft.VisualBasic.Len(FieldX(LL0)) - 1)
                            End If
                            If VB.Left(FieldX(LL0), 1) = Chr(12) Then
                                FieldX(LL0) = Mid(FieldX(LL0), 2)
                            End If
                            If Mid(FieldX(LL0), VarSTX.SelCol, VarSTX.SelLen) = VarDisp Then
                                DetailExists = True
                                VarSTX.SelRow = LL0
                            End If
                            ' Any entry of the list found at the field's column also counts as a
                            ' hit.
                            If UBound(ListOfValues) >= 1 Then
                                Dim J As Integer
                                For J = 1 To UBound(ListOfValues)
                                    '-- SEARCHES IN LIST OF VALUES
                                    If Microsoft.VisualBasic.Mid(FieldX(LL0), VarSTX.SelCol, VarSTX.SelLen) = ListOfValues(J) Then
                                        DetailExists = True
                                        VarSTX.SelRow = LL0
                                    End If
                                Next
                            End If

                            LL0 = LL0 + 1
                        Loop While LL0 <= 50

                        ' Full-file fallback. A direct text match stops reading, but a
                        ' list-of-values match keeps reading to the end of the file.
                        If Not DetailExists Then
                            FileOpen(8, filex, OpenMode.Input)
                            Do While Not EOF(8)
                                MyRead = LineInput(8)
                                If Microsoft.VisualBasic.Right(MyRead, 1) = Chr(12) Then
                                    MyRead = Microsoft.VisualBasic.Left(MyRead, Microsoft.VisualBasic.Len(MyRead) - 1)
                                End If
                                If Microsoft.VisualBasic.Left(MyRead, 1) = Chr(12) Then
                                    MyRead = Mid(MyRead, 2)
                                End If

                                If Mid(MyRead, VarSTX.SelCol, VarSTX.SelLen) = VarDisp Then
                                    DetailExists = True
                                    Exit Do
                                End If
                                If UBound(ListOfValues) >= 1 Then
                                    Dim J As Integer
                                    For J = 1 To UBound(ListOfValues)
                                        '-- SEARCHES IN LIST OF VALUES
                                        If Microsoft.VisualBasic.Mid(MyRead, VarSTX.SelCol, VarSTX.SelLen) = ListOfValues(J) Then DetailExists = True
                                    Next
                                End If
                            Loop
                            FileClose(8)
                        End If

                        ' Same grading rule as for header and footer pivots.
                        If DetailExists And Not ListVal1(UBound(ListVal2)) = "C" Then
                            ListVal1(UBound(ListVal2)) = "B"
                        Else
                            ListVal1(UBound(ListVal2)) = "C"
                        End If
                    End If
                    '-- CHECK THE FOLLOWING COLUMN AND STATES THAT ON IS A DELIMITEDFILE..THAT COULD BE CONVERTED
                    If VarSTX.SelType = "Title" And Mid(VarSTX.SelText, 1, 10) = "Delimited_" Then
                        ' The marker is characters 11 to 30 of the title text, trimmed:
                        ' "Delimited_CUSTOMER_ID" gives "CUSTOMER_ID". It must be longer than 5
                        ' characters and appear in one of the first 50 lines.
                        LL0 = 1
                        '-- LL0 CONTAINS LINE NBR WHERE THE TITLE "DELIMITED_" IS FOUND
                        '-- CHECKS THAT THE DELIMITER FLAG IS FILLED IN AND ALSO SAVES THE LINE ON STV VARIABLE
                        'Fix "Delimited Title" validation 03/06/2002
                        Do
                            If Microsoft.VisualBasic.Right(FieldX(LL0), 1) = Chr(12) Then
                                FieldX(LL0) = Microsoft.VisualBasic.Left(FieldX(LL0), Microsoft.VisualBasic.Len(FieldX(LL0)) - 1)
                            End If
                            If VB.Left(FieldX(LL0), 1) = Chr(12) Then
                                FieldX(LL0) = Mid(FieldX(LL0), 2)
                            End If
                            If InStr(FieldX(LL0), Trim(Mid(VarSTX.SelText, 11, 20))) > 0 AndAlso Len(Trim(Mid(VarSTX.SelText, 11, 20))) > 5 Then
                                DelimFile = True
                                ' A ListName of "T" is replaced by a tab character as the
                                ' delimiter.
                                If VarSTX.ListName = "T" Then
                                    VarSTX.ListName = Chr(9)
                                End If
                                ' The matched record goes to STV(1), and the combo gets a
                                ' "Delimited File###label" entry, which is selected.
                                STV(1) = VarSTX
                                myStart = True
                                cmbTitles.Items.Add("Delimited File###" & STV(1).selLabel)
                                cmbTitles.SelectedIndex = 0
                                Exit Do
                            End If
                            LL0 = LL0 + 1
                        Loop While LL0 <= 50
                    End If
                End If

                '-- CHECKING DELIMITED FILE STATUS
                If DelimFile Then
                    ' Once a delimited title is matched, ST takes that Title record and its field
                    ' records. FirstTitle turns False at the next Title, when ST already has
                    ' entries, so only the first delimited layout is kept.
                    If VarSTX.SelType = "Title" And UBound(ST) > 0 Then FirstTitle = False
                    If FirstTitle And myStart Then
                        ReDim Preserve ST(UBound(ST) + 1)
                        ST(UBound(ST)) = VarSTX
                    End If
                    ' For a delimited file, every record read after the match re-enables the
                    ' exports, even before the scan ends.
                    cmdProcess.Enabled = True
                    cmdXMLOutput.Enabled = True
                    cmdHTML.Enabled = True
                    cmdXMLandXSLT.Enabled = True
                    cmdPDF.Enabled = True
                    cmdExcelCr.Enabled = True
                    cmdWord.Enabled = True
                End If
            Loop

            ' The combo is refilled only when at least one title matched; the Clear also drops a
            ' "Delimited File" entry added during the scan.
            FileClose(6)
            '-- FILL THE COMBO BOX WITH THE REPORT TITLES
            If UBound(ListVal2) > 0 Then
                ' Only titles graded "B" are listed. A title whose text matched but had no pivot
                ' records stays "A" and is not shown.
                cmbTitles.Items.Clear()
                ValFound = False
                For I = 1 To UBound(ListVal2)
                    If ListVal1(I) = "B" Then
                        cmbTitles.Items.Add(ListVal2(I))
                        ValFound = True
                    End If
                Next I
                ' With no "B" entries the list is empty, so this raises; the Catch absorbs it, and
                ' the buttons stay disabled because ValFound is False.
                cmbTitles.SelectedIndex = 0
                '--- ENABLE NEW AND CHANGE SETTINGS BUTTON
                If ValFound Then
                    ' Enabling only when ValFound is True ties every export to at least one fully
                    ' validated title.
                    cmdProcess.Enabled = True
                    mChgSettings.Enabled = True ' -- MODIFIED THIS BUTTON FROM .ENABLED=FALSE
                    cmdXMLOutput.Enabled = True
                    cmdHTML.Enabled = True
                    cmdXMLandXSLT.Enabled = True
                    cmdPDF.Enabled = True
                    cmdExcelCr.Enabled = True
                    cmdWord.Enabled = True
                End If
            End If
            lblComment.Visible = False
        Catch
            FileClose(6)
        End Try
        '-- END OPEN SETTINGS FILE TO GET ALL FIELDS OF EACH REPORT TITLE
        '--MODIFIED ON 12/17/2003
        '--ONE WAS COMMENTED AND THE OTHER IS ONLY FOR TEXT REPORTS
        '-- GENERATES THE TEXT REPORT LIST OF VALUES


        Try
            Dim TitleOK As Boolean
            ' Takes the first "B" title, which is the one shown first in the combo, and splits it
            ' into text and label.
            If UBound(ListVal2) > 0 Then
                For I = 1 To UBound(ListVal2)
                    If ListVal1(I) = "B" Then
                        '-- MAKE A LIST OF VAUES THAT CAN CONFIRM IF THERE IS A CERTIFIED CNM REPORT
                        VarTitle = Mid(ListVal2(I), 1, VB.InStr(ListVal2(I), "###") - 1)
                        MyTitle = Mid(ListVal2(I), VB.InStr(ListVal2(I), "###") + 3)
                        '-- LOOK FOR THE SAVED TITLE SETTINGS
                        Exit For
                    End If
                Next
            End If

            ' Same record loop as cmbTitles_Leave: ST is rebuilt from scratch with the chosen
            ' Title record and its fields, stopping at the next Title.
            FileOpen(6, FileSettings, OpenMode.Input)
            ReDim ST(0)
            TitleOK = False
            Do While Not EOF(6)
                '-- Get the info from the Disk File and Assigns each field as a single variable
                Input(6, VarSTX.SelType) ' Type
                Input(6, VarSTX.SelText) ' Text
                Input(6, VarSTX.SelRow) ' Row
                Input(6, VarSTX.SelCol) ' Column
                Input(6, VarSTX.SelLen) ' Length
                Input(6, VarSTX.NbrChar) ' Characters considered
                Input(6, VarSTX.selLabel) ' Field Name
                Input(6, VarSTX.ListName) ' Flags or table name for lookup
                Input(6, VarSTX.selRef) ' Field reference
                Input(6, VarSTX.RefRows) ' Nbr of rows back  to qualify the reference
                Input(6, VarSTX.OrdNbr) ' Field Order Nbr

                VarSTX.SelRow = Int(VarSTX.SelRow / 3)
                VarSTX.SelCol = Int(VarSTX.SelCol / 7)
                VarSTX.SelLen = Int(VarSTX.SelLen / 11)
                If VarSTX.SelType = "Title" And TitleOK Then
                    Exit Do '-- In order to exit the loop because the first title was found
                End If
                If Trim(VarSTX.SelText) = Trim(VarTitle) And Trim(VarSTX.selLabel) = Trim(MyTitle) Then TitleOK = True

                If TitleOK Then
                    ReDim Preserve ST(UBound(ST) + 1)
                    ST(UBound(ST)) = VarSTX
                End If
            Loop
            FileClose(6)
            ' DTitle ends as the chosen Title record, since ST holds only one Title.
            For FS0 = 1 To UBound(ST)
                If ST(FS0).SelType = "Title" Then DTitle = ST(FS0)
                ' A "doc_nbr" field label makes AddBlankLines run on the temporary copy after this
                ' loop.
                If ST(FS0).selLabel = "doc_nbr" Then IsDocNbrReport = True
                ' A "fs_field6" field label sets the shared TryConsolidated flag to True; this
                ' loop never sets it back to False.
                If ST(FS0).selLabel = "fs_field6" Then TryConsolidated = True
            Next
            If IsDocNbrReport = True Then AddBlankLines(filex)
            '-- CERTIFICATION AS IS WAS OR NOT
            Certif_val = True
            ' Outside 71 to 80, Certif_val stays True. Inside that range, the title must appear
            ' among the first YearRepVar - 70 entries of Certif_List; for example, YearRepVar 73
            ' checks indexes 0 to 2.
            If YearRepVar > 70 And YearRepVar <= 80 Then
                Certif_val = False
                For FS0 = 0 To YearRepVar - 70 - 1
                    ' Indexes at or past UBound(Certif_List) are skipped, because the last slot is
                    ' the empty spare left by Form_Load.
                    If FS0 < UBound(Certif_List) Then
                        If Certif_List(FS0) = DTitle.SelText Then
                            Certif_val = True
                        End If
                    End If
                Next FS0
            End If

        Catch
            FileClose(6)
        End Try
        ' Reached whether the scan succeeded or not, since every stage above catches its own
        ' errors.
        fWaitEx.Hide()
    End Sub
	' DELETES CSV FILES
	Private Sub cmdProcess_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			' Deletes the numbered CSV copies that cmdProcess_Click leaves in InputFiles; Kill
			' raises when nothing matches, and the Catch ignores that.
			Kill(RootDirectory & "\InputFiles\CSV*.csv")
		Catch
		End Try
	End Sub
    ' validate the registration date
    Public Sub Expire_Date()
        ' Reads the main code (Zl8) and the second code (Zl9), decides whether the copy may run,
        ' and writes the status text. On a first run it writes a new trial code to both registry
        ' stores. Any exception shows a message box and leaves ValidCopy as it was when the
        ' exception happened.
        Dim FirstKey5, SecondKey5, DateKey, ThirdKey As String
        Dim DF As Long
        Dim Dmm() As String = {"Null", "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec"}
        Dim Zl7 As Boolean
        Dim FbufXX, Zl8, Zl9, Zl10, STring1 As String
        Dim MonthKey, DayKey, YearKey As String
        Dim S432 As String
        Try
            ' Default client count, replaced only when the code ends in "888".
            NbrClients = 3
            ' GetSetting reads the per-user registry store used by the VB Interaction functions
            ' and returns "" when a key is missing.
            Zl8 = GetSetting(Appname:="VB_Winset", Section:="Setup", Key:="Value3", Default:="")
            Zl9 = GetSetting(Appname:="VB_Winset", Section:="Setup", Key:="Value4", Default:="")
            Try
                ' When this file can be read, its first line, passed through Decript, replaces the
                ' registry value of Zl8. If the file is missing, the exception is swallowed and
                ' the registry value stays.
                FbufXX = RootDirectory & "\Bin\ResAddress.ini"
                FileOpen(12, FbufXX, OpenMode.Input)
                S432 = LineInput(12)
                FileClose(12)
                Zl8 = Decript(S432)
            Catch
            End Try

            ' A client with a server product ID takes both codes from the server values instead.
            If VersionFSI = "FSIClient" And Not SvrProductID = "" Then
                Zl8 = SvrRegCodeMain
                Zl9 = SvrRegCodeSec
            End If
            '-- VALIDATES PRODUCT ID FOR UPGRADE PURPOSE - IF YES REGISTRATION CODE HAS 7 CHAR
            If Len(Zl8) = 0 Or Len(Zl8) = 16 Then
                ' -- DIVIDE THE KEY TO GET THE PRODUCT ID   ITEM IS SAVED WITHOUT DECIMAL VALUES
                If Len(Zl8) = 16 Then
                    ' CLng then "/" gives a Double, which is stored back as a string, so the
                    ' length test below applies to the quotient's text.
                    Zl8 = CLng(Zl8) / 13
                End If
                If Len(Zl9) = 16 Then
                    Zl9 = CLng(Zl9) / 13
                End If
            Else
                ' Any code that is neither empty nor 16 characters long is rejected before the
                ' machine-name checks.
                If Not VersionFSI = "FSIClient" Then lblComment.Text = "TRIAL VERSION EXPIRED. - PLEASE REGISTER FSI -"
                ValidCopy = False
                Exit Sub
            End If
            If VersionFSI = "FSIClient" And Not SvrProductID = "" Then
                ' For clients, three characters come from two-digit groups of the server product
                ' ID divided by 13, each taken as a character code with Chr.
                DateKey = SvrProductID / 13
                FirstKey5 = Chr(Mid(DateKey, 1, 2))
                SecondKey5 = Chr(Mid(DateKey, 3, 2))
                ThirdKey = Chr(Mid(DateKey, 5, 2))
            Else
                ' -- GETS THE MACHINE NAME AND COLLECT 3 INFO FROM THAT NAME
                ' -- GET COMPUTER NAME
                DateKey = Environment.MachineName.ToString()
                ' The three characters are the last, second-last and third-last characters of the
                ' machine name. A name shorter than three characters makes Mid raise, which jumps
                ' to the Catch with ValidCopy still False.
                FirstKey5 = Mid(DateKey, Len(DateKey), 1)
                SecondKey5 = Mid(DateKey, Len(DateKey) - 1, 1)
                ThirdKey = Mid(DateKey, Len(DateKey) - 2, 1)

            End If

            '--'-- VALIDATES LENGTH OF THE KEY
            Zl7 = False
            ' Only a 15-character code goes through the checks below; any other length, including
            ' the empty first-run value, takes the Else branch that writes a new code.
            If Len(Zl8) = 15 Then
                Zl7 = True
            Else
                Zl7 = False
            End If
            ' From here the copy counts as valid until one of the checks below clears ValidCopy.
            ValidCopy = True
            TrialCopy = True

            If Zl7 Then
                ' Everything from character 13 on must be "999" or "888"; any other ending rejects
                ' the copy.
                If Not Mid(Zl8, 13) = "999" And Not Mid(Zl8, 13) = "888" Then
                    ValidCopy = False
                    'VARIABLE THAT CHECKS THE CONPUTER NAME NOT IN USE YET
                    If Not VersionFSI = "FSIClient" Then lblComment.Text = "TRIAL VERSION EXPIRED. - PLEASE REGISTER FSI"
                    Exit Sub
                End If
                '-- ONLY FOR UPGRADES
                If Mid(Zl8, 13) = "888" Then
                    ' Digits 3–4, 7–8 and 11–12 must equal, as decimal text, the character codes
                    ' of the three machine-name characters. For a name ending in "A12", they must
                    ' read "50", "49" and "65".
                    If Not Mid(Zl8, 3, 2) = CStr(Asc(FirstKey5)) Or Not Mid(Zl8, 7, 2) = CStr(Asc(SecondKey5)) Or Not Mid(Zl8, 11, 2) = CStr(Asc(ThirdKey)) Then
                        ValidCopy = False
                        'LIMITATION FOR COMPUTER NAME
                        If Not VersionFSI = "FSIClient" Then lblComment.Text = "TRIAL VERSION EXPIRED. - PLEASE REGISTER FSI"
                        Exit Sub
                    End If
                    ' The remaining pairs, each minus 13, give month, day and year. The month
                    ' indexes Dmm, so a month pair of 14 gives "Jan", and YearRepVar and
                    ' NbrClients keep the year and day values.
                    MonthKey = Mid(Zl8, 1, 2)
                    DayKey = Mid(Zl8, 5, 2)
                    YearKey = Mid(Zl8, 9, 2)
                    YearRepVar = CInt(YearKey) - 13
                    NbrClients = CInt(DayKey) - 13
                    ' --NBR OF THE  CLIENTS ALLOWED
                    DateVar = Dmm(CInt(MonthKey) - 13) & " " & CInt(DayKey) - 13 & ","
                    ' A one-digit year value gets "200" prefixed and a two-digit one "20", so
                    ' CDate always receives a four-digit year.
                    If Len(CStr(CInt(YearKey) - 13)) = 2 Then
                        DateVar = DateVar & "20" & (CInt(YearKey) - 13)
                    Else
                        DateVar = DateVar & "200" & (CInt(YearKey) - 13)
                    End If
                    'NOW CHECKS DATE LENGTH COMPARING WITH SYSTEM CURRENT DATE
                    DF = DateDiff(DateInterval.Day, CDate(DateVar), Date.Today)
                    ' DF is today minus the decoded date, in days; a future date clears TrialCopy.
                    If DF < 0 Then TrialCopy = False

                    ' After 30 days the copy is invalid. Days 0 to 29 show a countdown of 30 - DF.
                    ' Day 30 itself passes with no message.
                    If DF > 30 Then
                        ValidCopy = False
                        If Not VersionFSI = "FSIClient" Then lblComment.Text = "TRIAL VERSION EXPIRED. - PLEASE REGISTER FSI"
                    End If
                    ' -- CHECKS BEFORE 30 DAYS
                    'UPGRADES HAS ONLY A 3 DAYS LIMITATION WARNING
                    If DF < 30 And DF >= 0 Then
                        If Not VersionFSI = "FSIClient" Then lblComment.Text = "THE FSI REGISTRATION EXPIRES IN: " & " " & 30 - DF & " " & " DAYS"
                    End If
                End If
                If Mid(Zl8, 13) = "999" Then
                    ' Sets the shared DemoVersion flag for any main code ending in "999", before
                    ' its checks run.
                    DemoVersion = True
                    ' The pairs at 1–2, 5–6 and 9–10 must agree after subtracting 22, 11 and 33:
                    ' with 30 first, the other two must be 19 and 41. These are the same offsets
                    ' the generator below adds.
                    If Not (CInt(Mid(Zl8, 1, 2)) - 22 = CInt(Mid(Zl8, 5, 2)) - 11) Or Not (CInt(Mid(Zl8, 1, 2)) - 22 = CInt(Mid(Zl8, 9, 2)) - 33) Then
                        ValidCopy = False
                        If Not VersionFSI = "FSIClient" Then lblComment.Text = "TRIAL VERSION EXPIRED. --PLEASE REGISTER FSI ----"
                        Exit Sub
                    End If
                    'ALLOWS A 30 DAY GRACE PERIOD
                    MonthKey = Mid(Zl8, 3, 2)
                    ' The date pairs sit at 3–4, 7–8 and 11–12, each minus 13, and are decoded the
                    ' same way as in the "888" branch.
                    DayKey = Mid(Zl8, 7, 2)
                    YearKey = Mid(Zl8, 11, 2)
                    DateVar = Dmm(CInt(MonthKey) - 13) & " " & CInt(DayKey) - 13 & ","
                    If Len(CStr(CInt(YearKey) - 13)) = 2 Then
                        DateVar = DateVar & "20" & (CInt(YearKey) - 13)
                    Else
                        DateVar = DateVar & "200" & (CInt(YearKey) - 13)
                    End If
                    DF = DateDiff(DateInterval.Day, CDate(DateVar), Date.Today)

                    ' -- CHECKS AFTER 30 DAYS OF UPGRADE NOT AVAILABLE
                    If DF > 30 Then
                        If Not VersionFSI = "FSIClient" Then lblComment.Text = "TRIAL VERSION EXPIRED. --PLEASE REGISTER FSI-----"
                        ValidCopy = False
                    End If
                    'MAKES IT AVAILABLE UNTIL  30 DAYS
                    If DF >= 0 And DF <= 30 Then
                        ' Days 0 to 30 are allowed, and the countdown shows 31 - DF, from 31 on
                        ' day 0 down to 1 on day 30.
                        If Not VersionFSI = "FSIClient" Then lblComment.Text = "THE TRIAL VERSION EXPIRES IN: " & " " & 31 - DF & " " & " DAYS"
                    End If
                    ' A decoded date later than today also invalidates the copy.
                    If DF < 0 Then
                        ValidCopy = False
                        If Not VersionFSI = "FSIClient" Then lblComment.Text = "TRIAL VERSION EXPIRED. PLEASE REGISTER FSI **"
                    End If
                End If
                '-- CHECKS SECOND REG CODE FOR TRIAL VERSION
                If Mid(Zl9, 13) = "999" Then
                    ' The second code goes through the same consistency check as the main trial
                    ' code.
                    If Not (CInt(Mid(Zl9, 1, 2)) - 22 = CInt(Mid(Zl9, 5, 2)) - 11) Or Not (CInt(Mid(Zl9, 1, 2)) - 22 = CInt(Mid(Zl9, 9, 2)) - 33) Then
                        ValidCopy = False
                        If Not VersionFSI = "FSIClient" Then lblComment.Text = "TRIAL VERSION EXPIRED. -PLEASE REGISTER FSI ****"
                        Exit Sub
                    End If
                    'YEAR NOW TREATED LIKE MAIN
                    MonthKey = Mid(Zl9, 3, 2)
                    DayKey = Mid(Zl9, 7, 2)
                    YearKey = Mid(Zl9, 11, 2)
                    DateVar = Dmm(CInt(MonthKey) - 13) & " " & CInt(DayKey) - 13 & ","
                    If Len(CStr(CInt(YearKey) - 13)) = 2 Then
                        DateVar = DateVar & "20" & (CInt(YearKey) - 13)
                    Else
                        DateVar = DateVar & "200" & (CInt(YearKey) - 13)
                    End If
                    DF = DateDiff(DateInterval.Day, CDate(DateVar), Date.Today)
                    ' When the second code's date is not in the future, it is regenerated from
                    ' today's date and saved again, so each passing run moves it forward.
                    If DF < 0 Then
                        If Not VersionFSI = "FSIClient" Then lblComment.Text = "TRIAL VERSION EXPIRED. --PLEASE REGISTER FSI*******"
                        ValidCopy = False
                    Else
                        DateVar = CStr(Date.Today)
                        MonthKey = Trim(CStr(Month(CDate(DateVar))))
                        If Len((MonthKey)) = 1 Then
                            MonthKey = "0" & MonthKey
                        End If
                        DayKey = Trim(CStr(VB.Day(CDate(DateVar))))
                        If Len((DayKey)) = 1 Then
                            DayKey = "0" & DayKey
                        End If
                        YearKey = CStr(Year(CDate(DateVar)))
                        '--ALFA KEY FOR THREAL VERSION
                        YearKey = Mid(YearKey, 3)
                        ' -- GENERATE THE ENCODED DATE FOR DEMO VERSION
                        Dim Dayz2 As String() = {CStr(CInt(CDbl(DayKey) + 22)), CStr(CInt(CDbl(MonthKey) + 13)), CStr(CInt(CDbl(DayKey) + 11)), CStr(CInt(CDbl(DayKey) + 13)), CStr(CInt(CDbl(DayKey) + 33)), CStr(CInt(CDbl(YearKey) + 13)), CStr(999)}
                        ' Every slot is two digits for any day, month and two-digit year below 87,
                        ' so the code has 15 digits plus "999". Multiplied by 13 it has 16 digits,
                        ' which is the length the decoding step above accepts.
                        Dim TrialKey2 As String = Dayz2(0) & Dayz2(1) & Dayz2(2) & Dayz2(3) & Dayz2(4) & Dayz2(5) & Dayz2(6)
                        'save the new key value for the installation
                        SaveSetting(Appname:="Dorvitia Stream",
                           Section:="Startup",
                           Key:="SecondKey2",
                           Setting:=Trim(CStr(CLng(TrialKey2) * 13)))

                        ' The same value goes to both registry stores; this one is the Value4 key
                        ' that Zl9 is read from on the next start.
                        SaveSetting(Appname:="VB_Winset",
                       Section:="Setup",
                       Key:="Value4",
                       Setting:=Trim(CStr(CLng(TrialKey2) * 13)))
                    End If
                    ' Leaves before the first-run branch; when the second code does not end in
                    ' "999", the method simply ends after the main-code checks.
                    Exit Sub
                End If
            Else
                '-- FIRST RUN: GENERATE THE TRIAL KEY
                DateVar = CStr(Date.Today)
                ' First-run path: builds a code from today's date in the same layout as the
                ' second-code regeneration above and saves it under all four keys.
                MonthKey = Trim(CStr(Month(CDate(DateVar))))
                If Len((MonthKey)) = 1 Then
                    MonthKey = "0" & MonthKey
                End If
                DayKey = Trim(CStr(VB.Day(CDate(DateVar))))
                If Len((DayKey)) = 1 Then
                    DayKey = "0" & DayKey
                End If
                YearKey = CStr(Year(CDate(DateVar)))
                YearKey = Mid(YearKey, 3)
                ' -- GENERATE THE ENCODED DATE FOR DEMO VERSION
                Dim Dayz2 As String() = {CStr(CInt(CDbl(DayKey) + 22)), CStr(CInt(CDbl(MonthKey) + 13)), CStr(CInt(CDbl(DayKey) + 11)), CStr(CInt(CDbl(DayKey) + 13)), CStr(CInt(CDbl(DayKey) + 33)), CStr(CInt(CDbl(YearKey) + 13)), CStr(999)}
                ' A Long holds the product of 13 and the 15-digit key without overflow.
                Dim TrialKey2 As String = Dayz2(0) & Dayz2(1) & Dayz2(2) & Dayz2(3) & Dayz2(4) & Dayz2(5) & Dayz2(6)
                'save the new key value for the installation
                SaveSetting(Appname:="Dorvitia Stream",
                   Section:="Startup",
                   Key:="EnterKey2",
                   Setting:=Trim(CStr(CLng(TrialKey2) * 13)))
                ' Writes the same value under every key, so the main and second codes start out
                ' identical.
                SaveSetting(Appname:="Dorvitia Stream",
                   Section:="Startup",
                   Key:="SecondKey2",
                   Setting:=Trim(CStr(CLng(TrialKey2) * 13)))
                SaveSetting(Appname:="VB_Winset",
                   Section:="Setup",
                   Key:="Value3",
                   Setting:=Trim(CStr(CLng(TrialKey2) * 13)))
                SaveSetting(Appname:="VB_Winset",
                   Section:="Setup",
                   Key:="Value4",
                   Setting:=Trim(CStr(CLng(TrialKey2) * 13)))
                ' A first run also stores the default decimal and date separators that
                ' cmdOpenFile_Click reads.
                SaveFSISetting("DecimalSep", ".")
                SaveFSISetting("DateSep", "/")
                SaveFSISetting("LeadingZeroes", "yes")
            End If
        Catch ex As Exception
            ' The error text is shown in a message box, and ValidCopy keeps whatever value it had
            ' reached before the exception.
            MsgBox(ex.ToString)

        End Try
    End Sub
    Private Sub cmdViewTextFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdViewTextFile.Click
        Dim Output As Object
        ' -- OPEN THE SELECTED FILES WITH NOTEPAD
        Try
            ' Opens filex, which after cmdOpenFile_Click is the temporary copy, including any
            ' changes ExtendFile, ReadUnix or AddBlankLines made to it.
            Output = Shell("NOTEPAD.EXE " & filex, 1)
        Catch
        End Try
    End Sub
    Private Sub cmdXMLandXSLT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdXMLandXSLT.Click
        ' A new wait form for each click; it is closed on the normal path and in the Catch.
        Dim fwait1 As New frmWait
        Try
            fwait1.Show()
            ' -- CHANGED 02/23/2004  RELEASE 3.0.2a
            If Certif_val Then
                ' Fixed-layout reports write the style template before the XML, while delimited
                ' files write their CSV XML first and the CSV style template afterwards.
                If DelimFile = False Then
                    StyleTemplate()
                    If GetFSISetting("CreateDTD") = "yes" Then
                        Create_DTD()
                    End If
                    ' These flags are raised before the browser form is shown and cleared right
                    ' after Show returns.
                    XSLTExist = True
                    XMLBrowser = True
                    CreateXML()
                Else
                    If GetFSISetting("CreateDTD") = "yes" Then
                        CreateCSV_DTD()
                    End If
                    XSLTExist = True
                    CSV_XMLBrowser = True
                    CreateCSV_XML()
                    Style_Template_CSV()
                End If
                ' Uses the browser's shared default instance, so repeated clicks reuse one window.
                Call frmBrowser.DefInstance.Show()
                XSLTExist = False
                XMLBrowser = False
            Else
                MsgBox("The report is not certified")
            End If
            ' Both browser flags end False whichever branch ran.
            fwait1.Close()
            XMLBrowser = False
            CSV_XMLBrowser = False
        Catch ex As Exception
            fwait1.Close()
            MessageBox.Show(ex.ToString)
        End Try
    End Sub
    Private Sub cmdHTML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHTML.Click
        Dim fwait1 As New frmWait
        Try
            fwait1.Show()
            ' -- CHANGED 02/23/2004  RELEASE 3.0.2a. ADDED CERTIFICATION PROCESS

            If Certif_val Then
                ' Each branch writes the XML first and then the HTML built from it.
                If DelimFile = False Then
                    HTMLBrowser = True
                    CreateXML()
                    CreateHTML()

                Else
                    CSV_HTMLBrowser = True
                    CreateCSV_XML()
                    CreateCSV_HTML()
                End If
                ' Unlike the XML buttons, this creates a new browser window on every click.
                Dim frmBrowser1 As New frmBrowser
                frmBrowser1.Show()

            Else
                MsgBox("The report is not certified")

            End If
            fwait1.Close()
            ' Cleared after the browser is shown, so each export starts from False.
            CSV_HTMLBrowser = False
            HTMLBrowser = False
        Catch ex As Exception
            fwait1.Close()
            MessageBox.Show(ex.ToString)
        End Try

    End Sub
	Private Sub cmdHTML_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		' Clears the flag cmdHTML_Click raises.
		HTMLBrowser = False
	End Sub
	Private Sub cmdPDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPDF.Click
        Dim FileA0 As System.IO.FileInfo
        Dim sFile As String = "ffff"
        Dim PDFPath1 As String
        FileA0 = New System.IO.FileInfo(sFile) 'file to return the path
        Dim myPath1 As String
        Dim fwait1 As New frmWait
        Dim pcode, pname As String
        Dim retval As Object

        Try
            fwait1.Show()
            ' -- CHANGED 02/23/2004  RELEASE 3.0.2a
            If Certif_val Then
                ' Order matters: CreateXML feeds Create_DataSet, which feeds the Crystal export;
                ' GoodPDF and OpenCrystalOutput are set by those routines.
                CreateXML()
                Create_DataSet()
                Create_Crystal("PDF")
                'Excel addin; procedure converts it to a pdf file
                If GoodPDF Then
                    If OpenCrystalOutput Then
                        ' The viewer is launched only when the file name of the configured path,
                        ' as returned by Dir$, equals this literal exactly.
                        PDFPath1 = GetFSISetting("AdobePath")
                        pname = Dir$(PDFPath1)
                        If pname = "AcroRd32.exe" Then
                            'SHOW THE PATH STORED IN DATABASE
                            pname = Chr(34) & PDFPath1 & Chr(34) ' RETURN PCHAR IN PATH
                            ' Both the program path and the output file are quoted, so paths with
                            ' spaces reach the viewer whole.
                            pcode = Chr(34) & PDFFileOutput & Chr(34) 'RETURNS PNAME IN PATH
                            ' Shell starts the viewer without waiting for it to exit.
                            retval = Shell(pname & " " & pcode, vbNormalFocus, False)
                        End If
                    End If
                End If
            Else
                MsgBox("The report is not certified")
            End If
            fwait1.Close()
        Catch ex As Exception
            fwait1.Close()
            MessageBox.Show(ex.ToString)
        End Try

    End Sub
    Private Sub cmdExcelCr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExcelCr.Click
        Dim FileA0 As System.IO.FileInfo
        Dim sFile As String = "ffff"
        Dim ExcelPath1 As String
        FileA0 = New System.IO.FileInfo(sFile) 'file to return the path
        Dim myPath1 As String
        Dim fwait1 As New frmWait
        Dim pcode, pname As String
        Dim retval As Object

        Try
            fwait1.Show()
            ' -- CHANGED 02/23/2004  RELEASE 3.0.2a
            If Certif_val Then
                CreateXML()
                Create_DataSet()

                ' Same XML, dataset and Crystal sequence as the PDF export, with "ExcelCr" as the
                ' output kind.
                Create_Crystal("ExcelCr")
                If GoodPDF Then
                    If OpenCrystalOutput Then
                        ExcelPath1 = GetFSISetting("ExcelPath")
                        pname = Dir$(ExcelPath1)
                        ' The spreadsheet opens only when the configured path's file name equals
                        ' this literal exactly.
                        If pname = "EXCEL.EXE" Then
                            'SHOW THE PATH STORED IN DATABASE
                            pname = Chr(34) & ExcelPath1 & Chr(34) ' RETURN PCHAR IN PATH
                            pcode = Chr(34) & ExcelCrFileOutput & Chr(34) 'RETURNS PNAME IN PATH
                            retval = Shell(pname & " " & pcode, vbNormalFocus, False)
                        End If
                    End If
                End If
            Else
                MsgBox("The report is not certified")
            End If
            fwait1.Close()
        Catch ex As Exception
            fwait1.Close()
            MessageBox.Show(ex.ToString)
        End Try

    End Sub
    Private Sub cmdWord_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWord.Click
        Dim WordPath1 As String
        Dim fwait1 As New frmWait
        Dim pcode, pname As String
        Dim retval As Object

        Try
            fwait1.Show()
            ' -- CHANGED 02/23/2004  RELEASE 3.0.2a
            If Certif_val Then
                CreateXML()
                Create_DataSet()
                ' Same sequence again, with "WordCr" as the output kind.
                Create_Crystal("WordCr")
                If GoodPDF Then
                    If OpenCrystalOutput Then
                        WordPath1 = GetFSISetting("WordPath")
                        pname = Dir$(WordPath1)
                        ' The document opens only when the configured path's file name equals this
                        ' literal exactly.
                        If pname = "WINWORD.EXE" Then
                            'SHOW THE MSWORD WORDPATH STORED IN DATABASE
                            pname = Chr(34) & WordPath1 & Chr(34) ' RETURN PCHAR IN PATH
                            pcode = Chr(34) & WordFileOutput & Chr(34) 'RETURNS PNAME IN PATH
                            retval = Shell(pname & " " & pcode, vbNormalFocus, False)
                        End If

                    End If
                End If
            Else
                MsgBox("The report is not certified")
            End If
            fwait1.Close()
        Catch ex As Exception
            fwait1.Close()
            MessageBox.Show(ex.ToString)
        End Try

    End Sub
    Private Sub cmdProcess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProcess.Click
        Dim I As Integer
        Dim xFName, myTempName As String

        Dim fwait1 As New frmWait
        Try
            fwait1.Show()
            ' -- CHANGED 02/23/2004  RELEASE 3.0.2a
            Dim NumberG As Integer = (Date.Now.Millisecond + 1) * (Date.Now.Minute + 1)
            ' A suffix that differs from run to run: (ms + 1)(min + 1)(sec + 1)(Rnd + 1),
            ' truncated. With ms 499, min 9, sec 4 and Rnd 0.5 this gives 500 × 10 × 5 × 1.5 =
            ' 37500. The maximum, about 7.2 million, fits in an Integer.
            I = CInt(Int(NumberG * (Date.Now.Second + 1) * (Rnd() + 1)))
            ' Fixed-layout reports need Certif_val before any output is built, while delimited
            ' files always run CreateCSV, even when the certificate check fails afterwards.
            If DelimFile = False Then
                If Certif_val Then
                    CreateXML()
                    Create_DataSet()
                    Create_Excel_Dataset()
                    'Excel add in; fills the dataset
                    '-- NUMBER USED FOR CREATE RANDOM NUMBERS USED FOR NBR OF COPIES AND FOR CSV FILENAMES

                End If

            Else
                CreateCSV()
            End If
            ' Set unconditionally, so the ExcelExist test below always passes here.
            ExcelExist = True
            If Certif_val Then
                If ExcelExist Then
                    Dim ExcelPath1 As String
                    ExcelPath1 = GetFSISetting("ExcelPath")
                    myTempName = Dir$(ExcelPath1)
                    Dim pcode, pname As String
                    Dim retval As Integer
                    ' The output is copied to InputFiles\CSV<suffix>_<CsvFile>, so each run opens
                    ' a separate file; these are the files matched by the CSV*.csv pattern in
                    ' cmdProcess_Enter.
                    xFName = ExcelFileOutput
                    ' -- CHANGED 02/23/2004  RELEASE 3.0.2a
                    FileCopy(xFName, RootDirectory & "\InputFiles\CSV" & CStr(I) & "_" & Trim(CsvFile))
                    ' The copy is opened only when the configured path's file name equals this
                    ' literal exactly.
                    If myTempName = "EXCEL.EXE" Then

                        pname = Chr(34) & ExcelPath1 & Chr(34) ' RETURN PCHAR IN PATH
                        pcode = Chr(34) & RootDirectory & "\InputFiles\CSV" & CStr(I) & "_" & Trim(CsvFile) & Chr(34) 'RETURNS PNAME IN PATH
                        retval = Shell(pname & " " & pcode, vbNormalFocus, False)
                    End If
                End If
            Else
                MsgBox("The report is not certified")
            End If
            fwait1.Close()
        Catch ex As Exception
            fwait1.Close()
            MessageBox.Show(ex.ToString)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Runs the same key checks as Expire_Date, but reads only the registry (no ResAddress.ini and
    ''' no server codes) and never sets NbrClients or DemoVersion. It writes lblComment whatever
    ''' VersionFSI is.
    ''' </summary>
    Public Sub Expire_Date_OLD()
        Dim FirstKey5, SecondKey5, DateKey, ThirdKey As String
        Dim DF As Long
        Dim Dmm() As String = {"Null", "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec"}
        Dim Zl7 As Boolean
        Dim Zl8, Zl9, STring1 As String
        Dim MonthKey, DayKey, YearKey As String
        Try
            ' Both codes come from the same registry keys that Expire_Date reads first.
            Zl8 = GetSetting(Appname:="VB_Winset", Section:="Setup", Key:="Value3", Default:="")

            Zl9 = GetSetting(Appname:="VB_Winset", Section:="Setup", Key:="Value4", Default:="")
            '-- VALIDATES PRODUCT ID FOR UPGRADE PURPOSE - IF YES REGISTRATION CODE HAS 7 CHAR
            If Len(Zl8) = 0 Or Len(Zl8) = 16 Then
                '--SECOND AND THIRD R.C. OF UPGRADES ONLY HAS 7 CHARACTERS
                ' -- DIVIDE THE KEY TO GET THE PRODUCT ID   ITEM IS SAVED WITHOUT DECIMAL VALUES
                If Len(Zl8) = 16 Then
                    Zl8 = CLng(Zl8) / 13
                End If
                If Len(Zl9) = 16 Then
                    Zl9 = CLng(Zl9) / 13
                End If

            Else
                lblComment.Text = "TRIAL VERSION EXPIRED. PLEASE REGISTER FSI"
                ValidCopy = False
                Exit Sub
            End If
            ' -- GETS THE MACHINE NAME AND COLLECT 3 INFO FROM THAT NAME
            ' -- GET COMPUTER NAME
            DateKey = Environment.MachineName.ToString()
            FirstKey5 = Mid(DateKey, Len(DateKey), 1)
            SecondKey5 = Mid(DateKey, Len(DateKey) - 1, 1)
            ThirdKey = Mid(DateKey, Len(DateKey) - 2, 1)
            '--'''-- VALIDATES LENGTH OF THE KEY
            Zl7 = False
            If Len(Zl8) = 15 Then
                Zl7 = True
            Else
                Zl7 = False
            End If
            ValidCopy = True
            TrialCopy = True

            If Zl7 Then
                'THIRD 2 CHARACTERS OF UPGRADES
                If Not Mid(Zl8, 13) = "999" And Not Mid(Zl8, 13) = "888" Then
                    ValidCopy = False
                    'VARIABLE THAT CHECKS THE CONPUTER NAME NOT IN USE YET
                    lblComment.Text = "TRIAL VERSION EXPIRED. PLEASE REGISTER FSI"
                    Exit Sub
                End If
                '-- ONLY FOR UPGRADES
                If Mid(Zl8, 13) = "888" Then
                    If Not Mid(Zl8, 3, 2) = CStr(Asc(FirstKey5)) Or Not Mid(Zl8, 7, 2) = CStr(Asc(SecondKey5)) Or Not Mid(Zl8, 11, 2) = CStr(Asc(ThirdKey)) Then
                        ValidCopy = False
                        'LIMITATION FOR COMPUTER NAME
                        lblComment.Text = "TRIAL VERSION EXPIRED. PLEASE REGISTER FSI"
                        Exit Sub
                    End If
                    MonthKey = Mid(Zl8, 1, 2)
                    DayKey = Mid(Zl8, 5, 2)
                    YearKey = Mid(Zl8, 9, 2)
                    YearRepVar = CInt(YearKey) - 13
                    DateVar = Dmm(CInt(MonthKey) - 13) & " " & CInt(DayKey) - 13 & ","
                    If Len(CStr(CInt(YearKey) - 13)) = 2 Then
                        DateVar = DateVar & "20" & (CInt(YearKey) - 13)
                    Else
                        DateVar = DateVar & "200" & (CInt(YearKey) - 13)
                    End If
                    'NOW CHECKS DATE LENGTH COMPARING WITH SYSTEM CURRENT DATE
                    DF = DateDiff(DateInterval.Day, CDate(DateVar), Date.Today)
                    If DF < 0 Then TrialCopy = False

                    If DF > 30 Then
                        ValidCopy = False
                        lblComment.Text = "TRIAL VERSION EXPIRED. PLEASE REGISTER FSI"
                    End If
                    ' -- CHECKS BEFORE 30 DAYS
                    'UPGRADES HAS ONLY A 3 DAYS LIMITATION WARNING
                    If DF < 30 And DF >= 0 Then
                        lblComment.Text = "THE FSI REGISTRATION EXPIRES IN: " & " " & 30 - DF & " " & " DAYS"

                    End If
                End If

                If Mid(Zl8, 13) = "999" Then
                    If Not (CInt(Mid(Zl8, 1, 2)) - 22 = CInt(Mid(Zl8, 5, 2)) - 11) Or Not (CInt(Mid(Zl8, 1, 2)) - 22 = CInt(Mid(Zl8, 9, 2)) - 33) Then
                        ValidCopy = False
                        lblComment.Text = "TRIAL VERSION EXPIRED. PLEASE REGISTER FSI"
                        Exit Sub
                    End If
                    'ALLOWS A 30 DAY GRACE PERIOD
                    MonthKey = Mid(Zl8, 3, 2)
                    DayKey = Mid(Zl8, 7, 2)
                    YearKey = Mid(Zl8, 11, 2)
                    DateVar = Dmm(CInt(MonthKey) - 13) & " " & CInt(DayKey) - 13 & ","
                    If Len(CStr(CInt(YearKey) - 13)) = 2 Then
                        DateVar = DateVar & "20" & (CInt(YearKey) - 13)
                    Else
                        DateVar = DateVar & "200" & (CInt(YearKey) - 13)
                    End If
                    DF = DateDiff(DateInterval.Day, CDate(DateVar), Date.Today)

                    ' -- CHECKS AFTER 30 DAYS OF UPGRADE NOT AVAILABLE
                    If DF > 30 Then
                        lblComment.Text = "TRIAL VERSION EXPIRED. PLEASE REGISTER FSI"
                        ValidCopy = False
                    End If
                    'MAKES IT AVAILABLE UNTIL  30 DAYS
                    If DF >= 0 And DF <= 30 Then
                        lblComment.Text = "THE TRIAL VERSION EXPIRES IN: " & " " & 31 - DF & " " & " DAYS"
                    End If
                    If DF < 0 Then
                        ValidCopy = False
                        lblComment.Text = "TRIAL VERSION EXPIRED. PLEASE REGISTER FSI"
                    End If
                End If
                '-- CHECKS SECOND REG CODE FOR TRIAL VERSION
                If Mid(Zl9, 13) = "999" Then
                    If Not (CInt(Mid(Zl9, 1, 2)) - 22 = CInt(Mid(Zl9, 5, 2)) - 11) Or Not (CInt(Mid(Zl9, 1, 2)) - 22 = CInt(Mid(Zl9, 9, 2)) - 33) Then
                        ValidCopy = False
                        lblComment.Text = "TRIAL VERSION EXPIRED. PLEASE REGISTER FSI"
                        Exit Sub
                    End If
                    'YEAR NOW TREATED LIKE MAIN
                    MonthKey = Mid(Zl9, 3, 2)
                    DayKey = Mid(Zl9, 7, 2)
                    YearKey = Mid(Zl9, 11, 2)
                    DateVar = Dmm(CInt(MonthKey) - 13) & " " & CInt(DayKey) - 13 & ","
                    If Len(CStr(CInt(YearKey) - 13)) = 2 Then
                        DateVar = DateVar & "20" & (CInt(YearKey) - 13)
                    Else
                        DateVar = DateVar & "200" & (CInt(YearKey) - 13)
                    End If
                    DF = DateDiff(DateInterval.Day, CDate(DateVar), Date.Today)
                    If DF < 0 Then
                        lblComment.Text = "TRIAL VERSION EXPIRED. PLEASE REGISTER FSI"
                        ValidCopy = False
                    Else
                        DateVar = CStr(Date.Today)
                        MonthKey = Trim(CStr(Month(CDate(DateVar))))
                        If Len((MonthKey)) = 1 Then
                            MonthKey = "0" & MonthKey
                        End If
                        DayKey = Trim(CStr(VB.Day(CDate(DateVar))))
                        If Len((DayKey)) = 1 Then
                            DayKey = "0" & DayKey
                        End If
                        YearKey = CStr(Year(CDate(DateVar)))
                        '--ALFA KEY FOR THREAL VERSION
                        YearKey = Mid(YearKey, 3)
                        ' -- GENERATE THE ENCODED DATE FOR DEMO VERSION
                        Dim Dayz2 As String() = {CStr(CInt(CDbl(DayKey) + 22)), CStr(CInt(CDbl(MonthKey) + 13)), CStr(CInt(CDbl(DayKey) + 11)), CStr(CInt(CDbl(DayKey) + 13)), CStr(CInt(CDbl(DayKey) + 33)), CStr(CInt(CDbl(YearKey) + 13)), CStr(999)}
                        Dim TrialKey2 As String = Dayz2(0) & Dayz2(1) & Dayz2(2) & Dayz2(3) & Dayz2(4) & Dayz2(5) & Dayz2(6)
                        'save the new key value for the installation
                        SaveSetting(Appname:="Dorvitia Stream",
                           Section:="Startup",
                           Key:="SecondKey2",
                           Setting:=Trim(CStr(CLng(TrialKey2) * 13)))

                        SaveSetting(Appname:="VB_Winset",
                       Section:="Setup",
                       Key:="Value4",
                       Setting:=Trim(CStr(CLng(TrialKey2) * 13)))
                    End If
                    Exit Sub
                End If
            Else
                '-- FIRST RUN: GENERATE THE TRIAL KEY
                DateVar = CStr(Date.Today)
                MonthKey = Trim(CStr(Month(CDate(DateVar))))
                If Len((MonthKey)) = 1 Then
                    MonthKey = "0" & MonthKey
                End If
                DayKey = Trim(CStr(VB.Day(CDate(DateVar))))
                If Len((DayKey)) = 1 Then
                    DayKey = "0" & DayKey
                End If
                YearKey = CStr(Year(CDate(DateVar)))
                YearKey = Mid(YearKey, 3)
                ' -- GENERATE THE ENCODED DATE FOR DEMO VERSION
                Dim Dayz2 As String() = {CStr(CInt(CDbl(DayKey) + 22)), CStr(CInt(CDbl(MonthKey) + 13)), CStr(CInt(CDbl(DayKey) + 11)), CStr(CInt(CDbl(DayKey) + 13)), CStr(CInt(CDbl(DayKey) + 33)), CStr(CInt(CDbl(YearKey) + 13)), CStr(999)}
                Dim TrialKey2 As String = Dayz2(0) & Dayz2(1) & Dayz2(2) & Dayz2(3) & Dayz2(4) & Dayz2(5) & Dayz2(6)
                'save the new key value for the installation
                SaveSetting(Appname:="Dorvitia Stream",
                   Section:="Startup",
                   Key:="EnterKey2",
                   Setting:=Trim(CStr(CLng(TrialKey2) * 13)))
                SaveSetting(Appname:="Dorvitia Stream",
                   Section:="Startup",
                   Key:="SecondKey2",
                   Setting:=Trim(CStr(CLng(TrialKey2) * 13)))
                SaveSetting(Appname:="VB_Winset",
                   Section:="Setup",
                   Key:="Value3",
                   Setting:=Trim(CStr(CLng(TrialKey2) * 13)))
                SaveSetting(Appname:="VB_Winset",
                   Section:="Setup",
                   Key:="Value4",
                   Setting:=Trim(CStr(CLng(TrialKey2) * 13)))
                SaveFSISetting("DecimalSep", ".")
                SaveFSISetting("DateSep", "/")
                SaveFSISetting("LeadingZeroes", "yes")
            End If

        Catch ex As Exception
            MsgBox(ex.ToString)

        End Try

    End Sub
    Private Sub cmdXMLOutput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdXMLOutput.Click
        Dim fwait1 As New frmWait
        Dim fwait2 As New frmWait
        Try
            fwait1.Show()
            ' -- CHANGED 02/23/2004  RELEASE 3.0.2a
            If Certif_val Then
                ' The DTD is written before the XML only when the CreateDTD setting is exactly
                ' "yes".
                If DelimFile = False Then
                    '--Adding the DTD option
                    If GetFSISetting("CreateDTD") = "yes" Then
                        Create_DTD()
                    End If
                    XMLBrowser = True
                    CreateXML()
                Else
                    If GetFSISetting("CreateDTD") = "yes" Then
                        CreateCSV_DTD()
                    End If
                    CSV_XMLBrowser = True
                    CreateCSV_XML()
                End If
                ' Shares the browser's default instance with the XML and style-sheet export.
                frmBrowser.DefInstance.Show()
            Else
                MsgBox("The report is not certified")
            End If
            ' The flags are reset after the browser is shown. On an exception the Catch closes
            ' fwait1 and shows the error.
            fwait1.Close()
            CSV_XMLBrowser = False
            XMLBrowser = False
        Catch ex As Exception
            fwait1.Close()
            MessageBox.Show(ex.ToString)
        End Try
    End Sub
End Class
