Option Strict Off
Option Explicit On
Imports AxMSHierarchicalFlexGridLib
''' <summary>
''' Edits the shared selection list STY, which is 1-based because every loop here starts at index 1,
''' using VarSTY as the pending selection. Saving may take several clicks: each click that needs one
''' more value shows the control for it and exits, and a later click reads that value.
''' </summary>
Friend Class frmSelection
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the list-of-values XML read in Load; LoadListCombo reads its "ListOfValues" table and
    ''' OnClosing empties it.
    ''' </summary>
    Private ds As New DataSet("FS_ListOfValues")
    Private ds_temp As New DataSet
    ''' <summary>
    ''' Shared instance returned by DefInstance.
    ''' </summary>
    Private Shared m_vb6FormDefInstance As frmSelection
    ''' <summary>
    ''' True only while the DefInstance getter is constructing a form, so the constructor knows to
    ''' register that form as the shared instance.
    ''' </summary>
    Private Shared m_InitializingDefInstance As Boolean
    ''' <summary>
    ''' Column and length of the entry shown while browsing or after a delete; this class only
    ''' assigns them.
    ''' </summary>
    Private txtSelCol, txtSelLen As Short
    ''' <summary>
    ''' Signed count of delete-flagged rows found by the last CalculateReference scan: +1 per row
    ''' when scanning forward, -1 per row when scanning backward.
    ''' </summary>
    Private DiffRef As Short

    Public Sub New()
        MyBase.New()
        ' A new form becomes the shared instance only when none exists yet, and only if
        ' DefInstance is building it or this form type declares the assembly's entry point; the
        ' empty Catch ignores any failure while reading the entry point.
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
    End Sub

    Public Shared Property DefInstance() As frmSelection
        Get
            ' A disposed form, such as one closed with the Close button, is replaced by a fresh
            ' one, so callers get a usable form.
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New frmSelection()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As frmSelection)
            ' Setting Nothing makes the next Get construct a new form.
            m_vb6FormDefInstance = Value
        End Set
    End Property

    ''' <summary>
    ''' Disposing marks the form IsDisposed, so the next DefInstance access builds a new dialog with
    ''' fresh control state; VarSTY is left as it was.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        components.Dispose()
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Removes the entry at STPosition. Its text on Grid1 is recoloured black and, unless it is a
    ''' DetailColumn, its row status cleared, then the entry is blanked and the list is rebuilt without blank entries. Reference
    ''' entries numbered 1, 2, 3 lose number 2 and the 3 becomes 2, keeping OrdNbr contiguous; the
    ''' deleted entry is not renumbered because its SelType is already empty.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            Dim ans As MsgBoxResult
            ans = MsgBox("Do you like to delete this selection?", MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation)
            If ans = MsgBoxResult.Yes Then
                Dim OrdTmp As Long
                Dim ctr As Short
                MarkText(frmSettings.DefInstance.Grid1, STY(STPosition).SelRow, STY(STPosition).SelCol, STY(STPosition).SelLen, System.Drawing.ColorTranslator.ToOle(Color.Black).ToString())
                If STY(STPosition).SelType <> "DetailColumn" Then
                    RowStatus(STY(STPosition).SelRow, "")
                End If
                STY(STPosition).SelType = ""
                STY(STPosition).SelRow = 0
                STY(STPosition).SelCol = 0
                STY(STPosition).SelLen = 0
                STY(STPosition).SelText = ""
                STY(STPosition).ListName = ""
                STY(STPosition).selLabel = ""
                STY(STPosition).ListName = ""
                STY(STPosition).selRef = ""
                STY(STPosition).RefRows = 0
                OrdTmp = STY(STPosition).OrdNbr
                ' TempST fills from index 1, matching STY's 1-based use; only entries with
                ' non-empty SelText are copied.
                ReDim TempST(0)
                For ctr = 1 To UBound(STY)
                    If STY(ctr).SelType = "HeaderRef" Or STY(ctr).SelType = "DetailColumn" Or STY(ctr).SelType = "DetailRowRef" Or STY(ctr).SelType = "FooterRef" Then
                        If OrdTmp > 0 And STY(ctr).OrdNbr > OrdTmp Then
                            STY(ctr).OrdNbr = STY(ctr).OrdNbr - 1
                        End If
                    End If
                    If STY(ctr).SelText <> "" Then
                        ReDim Preserve TempST(UBound(TempST) + 1)
                        TempST(UBound(TempST)) = STY(ctr)
                    End If
                Next
                ' When no entries are left, STY is not shrunk and keeps the blanked entry, and
                ' STPosition becomes 0 below.
                If UBound(TempST) > 0 Then
                    ReDim STY(UBound(TempST))
                    For ctr = 1 To UBound(TempST)
                        STY(ctr) = TempST(ctr)
                    Next
                End If
                ' Keeps the position inside the shorter list: deleting the last of 4 entries moves
                ' STPosition from 4 to 3.
                If STPosition > UBound(TempST) Then
                    STPosition = UBound(TempST)
                End If
                cmbSelList.Text = STY(STPosition).SelType
                txtSelCol = STY(STPosition).SelCol
                txtSelLen = STY(STPosition).SelLen
                txtSelText.Text = STY(STPosition).SelText
            End If
        Catch exc As Exception
            MessageBox.Show(exc.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Shows the next saved entry read-only. The type combo and Save are disabled so a browsed
    ''' entry can't be saved again; at the last entry nothing changes.
    ''' </summary>
    Public Sub cmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        Try
            txtLabel.Visible = True
            txtLabel.Enabled = False
            lblLabel.Visible = True
            If STPosition < UBound(STY) Then
                STPosition = STPosition + 1
                Me.cmbSelList.Enabled = False
                Me.cmdSave.Enabled = False
                Me.cmbSelList.Text = STY(STPosition).SelType
                txtSelCol = STY(STPosition).SelCol
                txtSelLen = STY(STPosition).SelLen
                Me.txtSelText.Text = STY(STPosition).SelText
                Me.txtLabel.Text = STY(STPosition).selLabel
            End If
        Catch exc As Exception
            MessageBox.Show(exc.ToString)
        End Try

    End Sub
    Public Sub cmdPrev_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            txtLabel.Visible = True
            txtLabel.Enabled = False
            lblLabel.Visible = True
            ' Stops at 1 because index 0 of STY is never a saved entry.
            If STPosition > LBound(STY) And STPosition > 1 Then
                STPosition = STPosition - 1
                Me.cmbSelList.Enabled = False
                Me.cmdSave.Enabled = False
                Me.cmbSelList.Text = STY(STPosition).SelType
                txtSelCol = STY(STPosition).SelCol
                txtSelLen = STY(STPosition).SelLen
                Me.txtSelText.Text = STY(STPosition).SelText
                Me.txtLabel.Text = STY(STPosition).selLabel
            End If
        Catch exc As Exception
            MessageBox.Show(exc.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Validates VarSTY against the saved entries, asks for any missing value by revealing a
    ''' control and exiting, and on a complete pass colours the grid, appends the entry to STY and
    ''' closes. On the next click, a filled label box or a visible list combo shows that the value
    ''' has been given.
    ''' </summary>
    Public Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        Try
            Dim ctr As Short
            Dim tmp As Object
            Dim answer As Object
            Dim DetRowPivot As Short
            Dim Detail, Footer As Boolean
            Dim HdFtRef As Boolean
            Dim ExRow As Short
            Dim FtrRowRef As String
            Dim tmpText As String
            Dim Detailrp As Boolean
            Dim Titlep As Boolean
            Dim MaxOrd As Long
            Dim hptmp As Short
            Dim hpheader As Boolean
            tmp = False
            ' Save restarts the browse position at the first entry; it moves to the new entry only
            ' when one is appended.
            STPosition = 1
            hpheader = False
            Detail = False
            Footer = False
            Titlep = False
            HdFtRef = False
            Detailrp = False
            MaxOrd = 0
            VarSTY.selRef = ""

            ' The combo text must be a known type; DelSelectedRow passes this check although Load
            ' does not list it.
            If Not (cmbSelList.Text = "Title" Or cmbSelList.Text = "ColumnsLabels" Or cmbSelList.Text = "DetailPivot" Or cmbSelList.Text = "DetailColumn" Or cmbSelList.Text = "DetailRowRef" Or cmbSelList.Text = "HeaderPivot" Or cmbSelList.Text = "HeaderRef" Or cmbSelList.Text = "FooterPivot" Or cmbSelList.Text = "FooterRef" Or cmbSelList.Text = "DelSelectedRow") Then
                MsgBox("Invalid Value")
                cmbSelList.Focus()
                Exit Sub
            End If

            ' One pass both rejects conflicts and gathers values used later: whether Title,
            ' HeaderPivot, DetailPivot and FooterPivot exist and on which rows, the ColumnsLabels
            ' text and the highest order number.
            For ctr = 1 To UBound(STY)

                ' Title, ColumnsLabels and HeaderPivot may each be saved once.
                If cmbSelList.Text = "Title" And STY(ctr).SelType = "Title" Then
                    MsgBox("Error: The Report Title was selected")
                    Exit Sub
                End If

                If cmbSelList.Text = "ColumnsLabels" And STY(ctr).SelType = "ColumnsLabels" Then
                    MsgBox("Error: The row ColumnsLabels was selected")
                    Exit Sub
                End If

                If cmbSelList.Text = "HeaderPivot" And STY(ctr).SelType = "HeaderPivot" Then
                    MsgBox("Error: The Report HeaderPivot was selected")
                    Exit Sub
                End If

                If STY(ctr).SelType = "Title" Then
                    Titlep = True
                End If

                If STY(ctr).SelType = "HeaderPivot" Then
                    hpheader = True
                    hptmp = STY(ctr).SelRow
                End If

                ' Another DetailPivot is allowed only on the row of an existing one and only after
                ' the user confirms. Exit For then ends the scan, so entries after that one add
                ' nothing to the checks and values below.
                If cmbSelList.Text = "DetailPivot" And STY(ctr).SelType = "DetailPivot" Then
                    Detailrp = True
                    If VarSTY.SelRow <> STY(ctr).SelRow Then
                        MsgBox("A new DetailPivot selction must be on the same row as previous DetailPivot selections")
                        Exit Sub
                    Else
                        answer = MsgBox(" Warning: Do you like to save a new DetailPivot selection? ", MsgBoxStyle.YesNoCancel)
                        If answer = MsgBoxResult.No Or answer = MsgBoxResult.Cancel Then
                            Exit Sub
                        Else
                            Exit For
                        End If
                    End If
                End If

                If STY(ctr).SelType = "DetailPivot" Then
                    Detail = True
                    DetRowPivot = STY(ctr).SelRow
                End If

                If STY(ctr).SelType = "FooterPivot" Then
                    Footer = True
                    FtrRowRef = CStr(STY(ctr).SelRow)
                End If

                ' The type compared here is VarSTY.SelType, not the combo text.
                If STY(ctr).SelText = VarSTY.SelText And STY(ctr).SelCol = VarSTY.SelCol And STY(ctr).SelRow = VarSTY.SelRow And STY(ctr).SelType = VarSTY.SelType Then
                    MsgBox("Error: This selection is already saved")
                    Exit Sub
                End If

                ' Check if a reference label already exists
                If STY(ctr).SelType = "HeaderRef" Or STY(ctr).SelType = "DetailColumn" Or STY(ctr).SelType = "DetailRowRef" Or STY(ctr).SelType = "FooterRef" Then
                    ' Labels of reference-type entries are compared after trimming, so "Amount "
                    ' matches "Amount".
                    If Trim(STY(ctr).selLabel) = Trim(txtLabel.Text) Then
                        MsgBox("Error: Please change the label. It has been attached to another field")
                        Exit Sub
                    End If
                End If

                ExRow = 0
                If STY(ctr).SelType = "HeaderRef" Or STY(ctr).SelType = "FooterRef" Or cmbSelList.Text = "DetailRowRef" Then
                    HdFtRef = True
                End If

                ' The ColumnsLabels text is kept so DetailColumn labels can be suggested from it.
                If STY(ctr).SelType = "ColumnsLabels" Then
                    tmpText = STY(ctr).SelText
                End If

                ' MaxOrd is the base for numbering a new reference entry.
                If STY(ctr).OrdNbr > MaxOrd Then
                    MaxOrd = STY(ctr).OrdNbr
                End If

            Next

            If cmbSelList.Text = "Title" Then
                Titlep = True
            End If

            ' Title must already exist or be the type being saved. After that, a DetailPivot must
            ' exist before any type other than Title or DetailPivot can be saved.
            If Not Titlep Then
                MsgBox("Error: Title must be selected")
                Exit Sub
            End If

            ' If Title then DetailPivot is required
            If Titlep And Not Detail And Not cmbSelList.Text = "DetailPivot" And Not cmbSelList.Text = "Title" Then
                MsgBox("Error: DetailPivot must be selected")
                Exit Sub
            End If

            ' ColumnsLabels needs no label, list or reference, so it goes straight to colouring
            ' and saving.
            If cmbSelList.Text <> "ColumnsLabels" Then
                ' For the first DetailPivot, one click fills and shows the list-of-values combo,
                ' then exits. Its visibility tells the next click to store the chosen list name. A
                ' repeated DetailPivot skips this and falls to the blank-text check.
                If cmbSelList.Text = "DetailPivot" And Not Detailrp Then

                    If Not cmbListOfValuesTypes.Visible Then

                        cmbListOfValuesTypes.Items.Clear()
                        LoadListCombo()
                        Me.lblListOfValuesTypes.Visible = True
                        Me.cmbListOfValuesTypes.Visible = True
                        cmbListOfValuesTypes.Focus()
                        Exit Sub

                    Else
                        VarSTY.ListName = cmbListOfValuesTypes.Text
                    End If

                ElseIf cmbSelList.Text = "DetailColumn" Then
                    ' Suggests a label by cutting the selection's columns out of the ColumnsLabels
                    ' text: with "Code  Name   Amount", SelCol 7 and SelLen 4 give "Name". The
                    ' user can edit it before clicking Save again.
                    If txtLabel.Text = "" Then
                        If tmpText <> "" Then
                            txtLabel.Text = Trim(Mid(tmpText, VarSTY.SelCol, VarSTY.SelLen))
                        End If
                        Me.txtLabel.Visible = True
                        Me.txtLabel.Enabled = True
                        Me.lblLabel.Visible = True
                        Me.txtLabel.Focus()
                        Exit Sub
                    Else
                        VarSTY.selLabel = txtLabel.Text
                    End If
                ElseIf cmbSelList.Text = "Title" Then
                    If txtLabel.Text = "" Then
                        Me.txtLabel.Enabled = True
                        Me.lblLabel.Text = "My title"
                        Me.txtLabel.Visible = True
                        Me.lblLabel.Visible = True
                        Me.txtLabel.Focus()
                        Exit Sub
                    Else
                        VarSTY.selLabel = txtLabel.Text
                    End If

                Else

                    VarSTY.selRef = ""

                    ' DetailRowRef asks for a label only when a DetailPivot lies above the
                    ' selected row. Otherwise selLabel keeps whatever VarSTY held, and an empty
                    ' one is rejected.
                    If cmbSelList.Text = "DetailRowRef" Then
                        If Detail And DetRowPivot < VarSTY.SelRow Then
                            VarSTY.selRef = "DetailPivot"
                            If txtLabel.Text = "" Then
                                Me.lblLabel.Visible = True
                                Me.txtLabel.Enabled = True
                                Me.txtLabel.Visible = True
                                Me.txtLabel.Focus()
                                Exit Sub
                            Else
                                VarSTY.selLabel = txtLabel.Text
                            End If
                        End If
                        If VarSTY.selLabel = "" Then
                            MsgBox("Error: The referece for DetailPivot is not valid")
                            Exit Sub
                        End If

                        ' RefRows is the row distance from the DetailPivot row, less the
                        ' delete-flagged rows in between.
                        VarSTY.RefRows = CalculateReference(DetRowPivot, VarSTY.SelRow)

                    ElseIf cmbSelList.Text = "HeaderRef" Then
                        ' HeaderRef needs a HeaderPivot and must sit on or above the DetailPivot
                        ' row; its distance is measured from the HeaderPivot row.
                        If hpheader Then
                            If VarSTY.SelRow <= DetRowPivot Then
                                VarSTY.selRef = "HeaderPivot"
                                If txtLabel.Text = "" Then
                                    Me.lblLabel.Visible = True
                                    Me.txtLabel.Visible = True
                                    Me.txtLabel.Enabled = True
                                    Me.txtLabel.Focus()
                                    Exit Sub
                                Else
                                    VarSTY.selLabel = txtLabel.Text
                                End If
                            Else
                                MsgBox("Error. HeaderRef selection is in detail area")
                                Exit Sub
                            End If
                        Else
                            MsgBox("Error. HeaderPivot does not exist")
                            Exit Sub
                        End If
                        VarSTY.RefRows = CalculateReference(hptmp, VarSTY.SelRow)

                    ElseIf cmbSelList.Text = "FooterRef" Then
                        ' FooterRef needs a FooterPivot. Its distance is measured from the
                        ' FooterPivot row, which is held as a string in FtrRowRef and converted
                        ' back to a number.
                        If Footer Then
                            VarSTY.selRef = "FooterPivot"
                            If txtLabel.Text = "" Then
                                Me.lblLabel.Visible = True
                                Me.txtLabel.Enabled = True
                                Me.txtLabel.Visible = True
                                Me.txtLabel.Focus()
                                Exit Sub
                            Else
                                VarSTY.selLabel = txtLabel.Text
                            End If
                        End If
                        If VarSTY.selLabel = "" Then
                            MsgBox("Error: The reference for FooterPivot is not valid")
                            Exit Sub
                        End If
                        VarSTY.RefRows = CalculateReference(CShort(FtrRowRef), VarSTY.SelRow)

                    ElseIf cmbSelList.Text = "DetailColumn" Then
                        If txtLabel.Text <> "" Then
                            VarSTY.selLabel = txtLabel.Text
                        Else
                            Me.txtLabel.Focus()
                            Exit Sub
                        End If

                    ElseIf Trim(VarSTY.SelText) = "" And Not cmbSelList.Text = "DetailColumn" Then
                        MsgBox("Error: A blank selection can not be saved")
                        Me.Close()
                        Exit Sub
                    End If
                End If
            End If

            ' This second label check is exact and untrimmed, covers every saved entry and is
            ' keyed on VarSTY.SelType.
            If VarSTY.selLabel <> "" And (VarSTY.SelType = "HeaderRef" Or VarSTY.SelType = "DetailColumn" Or VarSTY.SelType = "DetailRowRef" Or VarSTY.SelType = "FooterRef") Then
                ' If header selections then check if a label already exists
                For ctr = 1 To UBound(STY)
                    If VarSTY.selLabel = STY(ctr).selLabel Then
                        MsgBox("Error! This label already exists")
                        txtLabel.Focus()
                        Exit Sub
                    End If
                Next
            End If

            ' MarkText takes a colour as the decimal string of its OLE colour value.
            Dim ocolor As String = System.Drawing.ColorTranslator.ToOle(Color.Orange).ToString()
            Dim dcolor As String = System.Drawing.ColorTranslator.ToOle(Color.Cyan).ToString()

            ' DetailColumn leaves the row status unchanged; every other type records its type as
            ' the status of its row.
            If cmbSelList.Text <> "DetailColumn" Then

                RowStatus(VarSTY.SelRow, cmbSelList.Text)

            End If

            ' Pivots are marked orange and other types cyan; ColumnsLabels text is not recoloured.
            If cmbSelList.Text = "HeaderPivot" Or cmbSelList.Text = "DetailPivot" Or cmbSelList.Text = "FooterPivot" Then
                MarkText(frmSettings.DefInstance.Grid1, VarSTY.SelRow, VarSTY.SelCol, VarSTY.SelLen, ocolor)
            ElseIf cmbSelList.Text <> "ColumnsLabels" Then
                MarkText(frmSettings.DefInstance.Grid1, VarSTY.SelRow, VarSTY.SelCol, VarSTY.SelLen, dcolor)
            End If

            ' An entry is appended only when the selection has text. Reference types get the next
            ' order number, so MaxOrd 3 gives OrdNbr 4; other types get 0.
            If VarSTY.SelText <> "" Then
                ReDim Preserve STY(UBound(STY) + 1)
                VarSTY.OrdNbr = 0
                If cmbSelList.Text = "HeaderRef" Or cmbSelList.Text = "DetailColumn" Or cmbSelList.Text = "DetailRowRef" Or cmbSelList.Text = "FooterRef" Then
                    VarSTY.OrdNbr = MaxOrd + 1
                End If
                If cmbSelList.Text = "Title" Then
                    VarSTY.SelText = Trim(VarSTY.SelText)
                End If
                STY(UBound(STY)).SelType = cmbSelList.Text
                STY(UBound(STY)).SelRow = VarSTY.SelRow
                STY(UBound(STY)).SelCol = VarSTY.SelCol
                STY(UBound(STY)).SelLen = VarSTY.SelLen
                STY(UBound(STY)).SelText = VarSTY.SelText
                STY(UBound(STY)).NbrChar = VarSTY.NbrChar
                STY(UBound(STY)).selLabel = VarSTY.selLabel
                STY(UBound(STY)).ListName = VarSTY.ListName
                STY(UBound(STY)).selRef = VarSTY.selRef
                STY(UBound(STY)).RefRows = VarSTY.RefRows
                STY(UBound(STY)).OrdNbr = VarSTY.OrdNbr
                STPosition = UBound(STY)

                ' VarSTY is cleared after the copy so the next selection starts without a leftover
                ' label, list name or reference.
                VarSTY.ListName = ""
                VarSTY.NbrChar = 0
                VarSTY.RefRows = 0
                VarSTY.SelCol = 0
                VarSTY.selLabel = ""
                VarSTY.SelLen = 0
                VarSTY.selRef = ""
                VarSTY.SelRow = 0
                VarSTY.SelText = ""
                VarSTY.SelType = ""
            End If

            ' The label must be emptied because a non-empty txtLabel counts as an answered prompt
            ' on the next Save.
            txtLabel.Enabled = False
            txtLabel.Text = ""
            Me.Close()

        Catch exc As Exception
            MessageBox.Show(exc.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Fills the type list once, resets the prompt controls and preselects a likely type from where
    ''' VarSTY sits relative to the saved DetailPivot row, then loads the list-of-values XML.
    ''' </summary>
    Private Sub frmSelection_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try
            Dim TitleExist As Boolean
            Dim DtlRowPivotPos As Long
            Dim DetailExist As Boolean
            Dim ctr As Long
            Dim HdrExist, FtrExist, CLabExist As Boolean
            If cmbSelList.Items.Count < 2 Then
                cmbSelList.Items.Add("Title")
                cmbSelList.Items.Add("ColumnsLabels")
                cmbSelList.Items.Add("DetailPivot")
                cmbSelList.Items.Add("DetailColumn")
                cmbSelList.Items.Add("DetailRowRef")
                cmbSelList.Items.Add("HeaderPivot")
                cmbSelList.Items.Add("HeaderRef")
                cmbSelList.Items.Add("FooterPivot")
                cmbSelList.Items.Add("FooterRef")
            End If
            ' DropDownList allows only listed types; the SelectedIndex values below follow the
            ' order of the Add calls.
            Me.cmbSelList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            cmbSelList.SelectedIndex = 0
            txtSelText.Text = VarSTY.SelText
            lblListOfValuesTypes.Visible = False
            cmbListOfValuesTypes.Visible = False
            Me.lblLabel.Text = " My Label"
            cmbListOfValuesTypes.Text = ""
            lblLabel.Visible = False
            txtLabel.Visible = False
            DetailExist = False
            FtrExist = False
            TitleExist = False
            HdrExist = False
            CLabExist = False
            For ctr = 1 To UBound(STY)
                If STY(ctr).SelType = "DetailPivot" Then
                    DetailExist = True
                    DtlRowPivotPos = STY(ctr).SelRow
                End If
                If STY(ctr).SelType = "HeaderPivot" Then
                    HdrExist = True
                End If
                If STY(ctr).SelType = "Title" Then
                    TitleExist = True
                End If
                If STY(ctr).SelType = "FooterPivot" Then
                    FtrExist = True
                End If
                If STY(ctr).SelType = "ColumnsLabels" Then
                    CLabExist = True
                End If
            Next
            If TitleExist And Not DetailExist Then
                cmbSelList.SelectedIndex = 2
            End If
            ' Later checks override earlier ones. With DetailPivot on row 10: row 10 gives
            ' DetailColumn, row 8 gives HeaderPivot or HeaderRef, row 11 gives DetailRowRef, and
            ' row 12 gives FooterPivot or FooterRef. A selection longer than 50 characters gives
            ' ColumnsLabels when none exists, unless its row is past 11.
            If DetailExist Then
                If VarSTY.SelRow = DtlRowPivotPos Then
                    cmbSelList.SelectedIndex = 3
                End If
                If VarSTY.SelRow < DtlRowPivotPos Then
                    If HdrExist Then
                        cmbSelList.SelectedIndex = 6
                    Else
                        cmbSelList.SelectedIndex = 5
                    End If
                End If
                If VarSTY.SelRow = DtlRowPivotPos + 1 Then
                    cmbSelList.SelectedIndex = 4
                End If
                If VarSTY.SelLen > 50 And Not CLabExist Then
                    cmbSelList.SelectedIndex = 1
                End If
                If VarSTY.SelRow > DtlRowPivotPos + 1 Then
                    If FtrExist Then
                        cmbSelList.SelectedIndex = 8
                    Else
                        cmbSelList.SelectedIndex = 7
                    End If
                End If
            End If

            ' OnClosing clears ds, so each Load reads into an empty set.
            Me.ds.ReadXml(XML_ListOfValues)

        Catch exc As Exception
            MessageBox.Show(exc.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Counts the rows from FromRowx to ToRowx, leaving out rows whose column 0 holds the
    ''' DelSelectedRow flag. From 10 to 15 with row 12 flagged gives 15-10-1 = 4. From 15 to 10 the
    ''' scan steps backward, DiffRef becomes -1 and the result is -4. Rows that are equal or one
    ''' apart are not scanned.
    ''' </summary>
    Public Function CalculateReference(ByRef FromRowx As Short, ByRef ToRowx As Short) As Short
        Dim DiffTo As Short
        Dim ctr, Steps As Short
        Try
            ' Delete flags are used as reference rows. But, they must be deducted from the total
            ' number of rows.
            Steps = 1
            DiffRef = 0
            If Math.Abs(FromRowx - ToRowx) > 1 Then
                If FromRowx > ToRowx Then
                    Steps = -1
                End If
                ' The scan includes both end rows and moves Grid1's current Row and Col, which
                ' stay on the last scanned cell.
                For ctr = FromRowx To ToRowx Step Steps
                    With frmSettings.DefInstance.Grid1
                        .Row = ctr
                        .Col = 0
                        If InStr(1, .Text, "DelSelectedRow") > 0 Then
                            DiffRef = DiffRef + Steps
                        End If
                    End With
                Next
            End If
            DiffTo = ToRowx - FromRowx - DiffRef
            ' On an exception the function returns 0, because its result is never assigned.
            CalculateReference = DiffTo

        Catch exc As Exception
        End Try
    End Function

    ''' <summary>
    ''' Adds to the combo each distinct non-empty value from the first column of the ListOfValues
    ''' table, in table order.
    ''' </summary>
    Public Sub LoadListCombo()
        Dim dt As DataTable = ds.Tables("ListOfValues")
        Dim found As Boolean
        Dim str(0) As String
        Dim ctr, ctr2 As Integer
        Try
            For ctr = 0 To dt.Rows.Count - 1
                found = False
                ' str fills from index 1, and index 0 is never compared.
                For ctr2 = 1 To UBound(str)
                    If dt.Rows(ctr)(0) = str(ctr2) Then
                        found = True
                    End If
                Next
                If Not found And dt.Rows(ctr)(0) <> "" Then
                    ReDim Preserve str(UBound(str) + 1)
                    str(UBound(str)) = dt.Rows(ctr)(0)
                    ' After the inner loop, ctr2 is one past the old upper bound, which after the
                    ' ReDim is the index of the value just stored. With two values already kept,
                    ' ctr2 ends at 3 and str(3) is the new value.
                    cmbListOfValuesTypes.Items.Add(str(ctr2))
                End If
            Next
        Catch exc As Exception
            MsgBox(exc.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Empties the list-of-values data when the form closes, so the next Load's ReadXml starts from
    ''' an empty set.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)

        ds.Clear()

    End Sub
End Class
