Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.ComponentModel
''' <summary>
''' Settings of a fixed-layout text report. The opened report (filex) is shown in Grid1 one
''' character a cell; a piece of a line selected in the grid goes to frmSelection as VarSTY, and
''' the saved selections are kept in the shared list STY.
''' </summary>
Partial Public Class frmSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared instance returned by DefInstance.
    ''' </summary>
    Private Shared m_vb6FormDefInstance As frmSettings
    ''' <summary>
    ''' True only while the DefInstance getter is constructing a form.
    ''' </summary>
    Private Shared m_InitializingDefInstance As Boolean
    ''' <summary>
    ''' Set when the selections may have changed and cleared by a save; OnClosing asks the save
    ''' question only while it is True.
    ''' </summary>
    Dim SaveWork As Boolean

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
    End Sub

    Public Shared Property DefInstance() As frmSettings
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New frmSettings()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As frmSettings)
            m_vb6FormDefInstance = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the report twice, as frmCsvSettings does: the first pass counts the lines and finds
    ''' the longest to size the grid, the second puts one character per cell. Changed settings
    ''' then start from the fields of the chosen title, which frmStart left in ST; new settings
    ''' start from the empty list.
    ''' </summary>
    Private Sub frmSettings_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim I, J, wCol As Integer
        Dim mRow As String
        Try
            If STY Is Nothing Then ReDim STY(0)
            FileOpen(1, filex, OpenMode.Input)
            NbrCols = 0
            wCol = 0
            For I = 1 To NbrRows
                If Not (EOF(1)) Then
                    mRow = LineInput(1)
                    wCol = wCol + 1
                    If Len(mRow) > NbrCols Then NbrCols = Len(mRow)
                End If
            Next I
            If wCol < NbrRows Then NbrRows = wCol
            NbrCols = NbrCols + 1
            FileClose(1)
            GridFormat(Grid1, NbrCols, NbrRows, Me.Width * 0.95, Me.Height * 0.8)
            Grid1.Visible = False
            FileOpen(1, filex, OpenMode.Input)
            For I = 1 To NbrRows
                mRow = LineInput(1)
                ' A form feed at either end of a line is dropped, so page breaks do not show.
                If VB.Right(mRow, 1) = Chr(12) Then mRow = Mid(mRow, 1, Len(mRow) - 1)
                If VB.Left(mRow, 1) = Chr(12) Then mRow = Mid(mRow, 2)
                With Grid1
                    For J = 1 To Len(mRow)
                        .Row = I
                        .Col = J
                        .Text = Mid(mRow, J, 1)
                    Next J
                End With
            Next I
            Grid1.Visible = True
            FileClose(1)
            SaveWork = False
            If Not NewSettingsVal Then
                ReDim STY(UBound(ST))
                For I = 1 To UBound(ST)
                    STY(I) = ST(I)
                    If STY(I).SelType <> "DetailColumn" Then RowStatus(STY(I).SelRow, STY(I).SelType)
                    If STY(I).SelType = "HeaderPivot" Or STY(I).SelType = "DetailPivot" Or STY(I).SelType = "FooterPivot" Then
                        MarkText(Grid1, STY(I).SelRow, STY(I).SelCol, STY(I).SelLen, System.Drawing.ColorTranslator.ToOle(Color.Orange).ToString())
                    ElseIf STY(I).SelType <> "ColumnsLabels" Then
                        MarkText(Grid1, STY(I).SelRow, STY(I).SelCol, STY(I).SelLen, System.Drawing.ColorTranslator.ToOle(Color.Cyan).ToString())
                    End If
                Next I
            End If
        Catch excep As Exception
            FileClose(1)
            MessageBox.Show(excep.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' The cells selected on one line become VarSTY (row, first column, length, text) and
    ''' frmSelection opens on it.
    ''' </summary>
    Private Sub cmdSelection_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSelection.Click
        Dim FromCol, ToCol, Rowx As Short
        Try
            If Grid1.Row < 1 Or Grid1.Col < 1 Then
                MsgBox("Please select a piece of a line")
                Exit Sub
            End If
            Rowx = Grid1.Row
            FromCol = Grid1.Col
            ToCol = Grid1.ColSel
            If ToCol < FromCol Then
                FromCol = Grid1.ColSel
                ToCol = Grid1.Col
            End If
            If FromCol < 1 Then FromCol = 1
            VarSTY.SelType = ""
            VarSTY.ListName = ""
            VarSTY.NbrChar = 0
            VarSTY.RefRows = 0
            VarSTY.selLabel = ""
            VarSTY.selRef = ""
            VarSTY.OrdNbr = 0
            VarSTY.SelRow = Rowx
            VarSTY.SelCol = FromCol
            VarSTY.SelLen = ToCol - FromCol + 1
            VarSTY.SelText = BuildString(Grid1, Rowx, FromCol, ToCol)
            SaveWork = True
            frmSelection.DefInstance.Show()
        Catch excep As Exception
            MessageBox.Show(excep.ToString())
        End Try
    End Sub
    Private Sub cmdDelChgOrd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelChgOrd.Click
        Dim frmDel As New frmDelChgOrd
        SaveWork = True
        frmDel.Show()
    End Sub
    Private Sub cmdFldOrder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdFldOrder.Click
        Dim frmOrd As New frmFldOrder
        SaveWork = True
        frmOrd.Show()
    End Sub
    ''' <summary>
    ''' Writes STY to FileSettings_Old (title first, reference fields with SelText "XXX"), then the
    ''' older records except the block of the title being replaced, copies _Old over the settings
    ''' file and that to _LastSave, as frmCsvSettings does, and rebuilds Settings_XML.xml. New
    ''' settings (NewSettingsVal) may not repeat a saved title and label; changed settings replace
    ''' the block of the title chosen in frmStart (AppTitleY, MyTitleY).
    ''' </summary>
    Private Sub cmdSaveSettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSaveSettings.Click
        Dim TitleSetting, TitleFound, DetailFound As Boolean
        Dim WorkTitle As SelSt
        Dim OldTitle, OldMyTitle As String
        Dim L1 As Short
        Try
            For L1 = 1 To UBound(STY)
                If STY(L1).SelType = "Title" Then
                    TitleFound = True
                    WorkTitle = STY(L1)
                End If
                If STY(L1).SelType = "DetailPivot" Then DetailFound = True
            Next
            If Not TitleFound Then
                MsgBox("Error: Title must be selected")
                Exit Sub
            End If
            If Not DetailFound Then
                MsgBox("Error: DetailPivot must be selected")
                Exit Sub
            End If
            If NewSettingsVal Then
                OldTitle = WorkTitle.SelText
                OldMyTitle = WorkTitle.selLabel
            Else
                OldTitle = AppTitleY
                OldMyTitle = MyTitleY
            End If
            FileOpen(8, FileSettings, OpenMode.Input)
            FileOpen(9, FileSettings & "_Old", OpenMode.Output)
            WriteLine(9, WorkTitle.SelType, WorkTitle.SelText, WorkTitle.SelRow * 3, WorkTitle.SelCol * 7, _
                      WorkTitle.SelLen * 11, WorkTitle.NbrChar, WorkTitle.selLabel, WorkTitle.ListName, _
                      WorkTitle.selRef, WorkTitle.RefRows, WorkTitle.OrdNbr)
            For L1 = 1 To UBound(STY)
                If STY(L1).SelType <> "" And STY(L1).SelType <> "Title" Then
                    If STY(L1).SelType = "HeaderRef" Or STY(L1).SelType = "DetailColumn" Or STY(L1).SelType = "DetailRowRef" Or STY(L1).SelType = "FooterRef" Then
                        STY(L1).SelText = "XXX"
                    End If
                    WriteLine(9, STY(L1).SelType, STY(L1).SelText, STY(L1).SelRow * 3, STY(L1).SelCol * 7, _
                              STY(L1).SelLen * 11, STY(L1).NbrChar, STY(L1).selLabel, STY(L1).ListName, _
                              STY(L1).selRef, STY(L1).RefRows, STY(L1).OrdNbr)
                End If
            Next
            Do While Not (EOF(8))
                Input(8, VarSTY.SelType)
                Input(8, VarSTY.SelText)
                Input(8, VarSTY.SelRow)
                Input(8, VarSTY.SelCol)
                Input(8, VarSTY.SelLen)
                Input(8, VarSTY.NbrChar)
                Input(8, VarSTY.selLabel)
                Input(8, VarSTY.ListName)
                Input(8, VarSTY.selRef)
                Input(8, VarSTY.RefRows)
                Input(8, VarSTY.OrdNbr)
                If VarSTY.SelType = "Title" Then
                    TitleSetting = (VB.Trim(VarSTY.SelText) = VB.Trim(OldTitle) And VB.Trim(VarSTY.selLabel) = VB.Trim(OldMyTitle))
                    If TitleSetting And NewSettingsVal Then
                        FileClose(8)
                        FileClose(9)
                        MsgBox("Error: Settings for this Title and My title already exist")
                        Exit Sub
                    End If
                End If
                If Not (TitleSetting) Then
                    WriteLine(9, VarSTY.SelType, VarSTY.SelText, VarSTY.SelRow, VarSTY.SelCol, VarSTY.SelLen, VarSTY.NbrChar, VarSTY.selLabel, VarSTY.ListName, VarSTY.selRef, VarSTY.RefRows, VarSTY.OrdNbr)
                End If
            Loop
            FileClose(8)
            FileClose(9)
            FileCopy(FileSettings & "_Old", FileSettings)
            FileCopy(FileSettings, FileSettings & "_LastSave")
            ' From now on the saved block is the one a further save replaces.
            NewSettingsVal = False
            AppTitleY = WorkTitle.SelText
            MyTitleY = WorkTitle.selLabel
            SaveWork = False
            Settings_XML()
            MsgBox("The report settings have been saved")
        Catch excep As Exception
            FileClose(8)
            FileClose(9)
            MessageBox.Show(excep.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' As in frmCsvSettings: with unsaved work, Yes keeps the form open so that Save Settings can
    ''' be pressed.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)
        Dim answer As MsgBoxResult = MsgBoxResult.No
        If SaveWork Then
            answer = MsgBox("Click SAVE SETTINGS button to save report settings. Do you want to save them? ", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical)
        End If
        If answer = MsgBoxResult.Yes Then
            e.Cancel = True
        End If
    End Sub
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
