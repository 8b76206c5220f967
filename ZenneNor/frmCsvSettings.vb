Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.ComponentModel
Partial Public Class frmCsvSettings
	Inherits System.Windows.Forms.Form

    ' There are two levels in the StructuredValues array:
    '   [0] used as work areas
    '   [1...n] store actual n values
    Dim GetString1, InvalidSettings As Boolean
    ''' <summary>
    ''' Set True by cmdAdd_Click once validation starts and cleared on load and by a save. OnClosing
    ''' asks the save question only while it is True.
    ''' </summary>
    Dim SaveWork As Boolean
    ''' <summary>
    ''' The shared wait form. Several handlers declare a local fWait that hides this field, so Show
    ''' and Close in those methods act on their own instance.
    ''' </summary>
    Dim fWait As frmWait = New frmWait
    ''' <summary>
    ''' The delimiter picked in cmbDelimiter. In cmdAdd_Click it briefly holds the letter "T" for
    ''' Tab so that the letter can be stored in ListName, and it becomes Chr(9) before Delim_Check
    ''' splits any text.
    ''' </summary>
    Dim DelimChr As String
    ''' <summary>
    ''' Gate for saving, reordering and the view buttons. It is set True only by a passed
    ''' validation. It is reset to False by a failed check, by a grid selection that fills the
    ''' labels or the identifier, or by any edit to the title, the labels or the delimiter.
    ''' </summary>
    Dim AddValues As Boolean
    Dim First30(30) As String

    ''' <summary>
    ''' Builds the single Title record in STV(1). Its SelText is "Delimited_" plus a 20 character
    ''' identifier, "_" and the labels. For example, identifier "INV01" and labels "Name,Qty" give
    ''' "Delimited_INV01" followed by 15 spaces, then "_Name,Qty". LoadSettingsCSV reads the
    ''' identifier back from positions 11 to 30 and the labels from position 32 on.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
        Dim DefOrange As String
        DefOrange = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Orange).ToString
        Try
            ' the code verifies that all lines have the same number of delimiters
            fWait.Show()
            AddValues = False
            ' Labels and identifier end up as quoted string fields written by WriteLine and read
            ' back by Input, so an embedded quote character is refused here.
            If InStr(txtTextSelection.Text, """") > 0 Or InStr(txtSearch.Text, """") > 0 Then
                MsgBox("Error. Fields Labels or File Identifier can not contain Quote character")
                fWait.Hide()
                Exit Sub
            End If
            ' A title needs at least 3 characters. The labels need at least 5 here, while
            ' cmdSaveSettings asks for 6.
            If Len(txtCSVTitle.Text) < 3 Then
                MsgBox("Please input the Title")
                fWait.Hide()
                Exit Sub
            End If
            If Len(txtTextSelection.Text) < 5 Then
                MsgBox("Error. Fields Lables field can not be blank")
                fWait.Hide()
                Exit Sub
            End If
            ' Comma is the fallback when the combo text matches none of the four items.
            DelimChr = ","
            If cmbDelimiter.Text = "Comma" Then DelimChr = ","
            If cmbDelimiter.Text = "Space" Then DelimChr = " "
            If cmbDelimiter.Text = "Semicolon" Then DelimChr = ";"
            ' Tab is kept as the letter "T" so that the stored ListName value is printable.
            ' LoadSettingsCSV maps "T" back to "Tab".
            If cmbDelimiter.Text = "Tab" Then DelimChr = "T"
            ' VarSTY is a work record shared with other methods (cmdAddFields writes SelLen and
            ' SelRow into it), so every field is reset before the title record is built.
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
            VarSTY.OrdNbr = 0
            ' SaveWork is raised before the row and uniqueness checks, so closing the form asks
            ' about saving even when a later check fails.
            SaveWork = True
            AddValues = True
            VarSTY.SelType = "Title"
            VarSTY.selLabel = txtCSVTitle.Text
            VarSTY.ListName = DelimChr
            ' The "T" has already been copied into ListName above, so the real tab character is
            ' used from here on for splitting.
            If DelimChr = "T" Then DelimChr = Chr(9)
            Dim ASearch As String
            ASearch = txtSearch.Text
            ' A blank identifier becomes ten X characters, so the fixed-width slot is never all
            ' spaces.
            If VB.Trim(ASearch) = "" Then ASearch = "XXXXXXXXXX"
            ' The identifier is cut or padded to exactly 20 characters, which keeps the labels
            ' starting at position 32 of SelText.
            If Len(ASearch) > 20 Then ASearch = Mid(ASearch, 1, 20)
            If Len(ASearch) < 20 Then ASearch = ASearch & Space(20 - Len(ASearch))
            VarSTY.SelText = "Delimited" & "_" & ASearch & "_" & txtTextSelection.Text
            ' Discards any records loaded earlier. STV now holds only the title record at index 1,
            ' and index 0 is not used.
            ReDim STV(1)
            STV(1).SelType = VarSTY.SelType
            STV(1).SelRow = 0
            STV(1).SelCol = 0
            STV(1).SelLen = 0
            STV(1).SelText = VarSTY.SelText
            STV(1).NbrChar = VarSTY.NbrChar
            STV(1).selLabel = VarSTY.selLabel
            STV(1).ListName = VarSTY.ListName
            STV(1).selRef = VarSTY.selRef
            STV(1).RefRows = VarSTY.RefRows
            STV(1).OrdNbr = VarSTY.OrdNbr
            Dim Rows_Match As Boolean
            ' Delim_Check splits the labels into DLbl and reports whether enough file lines have
            ' the same number of fields.
            Delim_Check(Rows_Match)
            If Not (Rows_Match) Then
                MsgBox("Error. The transformation settings are not valid")
                AddValues = False
                fWait.Hide()
                Exit Sub
            End If
            ' Every label is compared with every entry of the copy, itself included, so a count of
            ' 1 is normal. For labels "A,B,A", the first label counts 2 and the check fails.
            Dim LblCopy(UBound(DLbl)) As String
            Dim L1, L2, l3 As Integer
            For L1 = 1 To UBound(DLbl)
                LblCopy(L1) = DLbl(L1)
            Next L1
            For L1 = 1 To UBound(DLbl)
                L2 = 0

                For l3 = 1 To UBound(LblCopy)
                    If DLbl(L1) = LblCopy(l3) Then L2 = L2 + 1
                Next l3
                If L2 > 1 Then
                    MsgBox("Error. The Fields Labels are not unique")
                    AddValues = False
                    fWait.Hide()
                    Exit Sub
                End If
            Next L1
            ' If a field order is known, Delim_Lbl splits it on ";" into DLbl, so DLbl then holds
            ' order numbers instead of labels. Each entry is converted to Integer, and a
            ' non-numeric entry raises an error that the Catch below shows. Without an order, or
            ' with one whose count differs from the labels, the fields keep their natural order 1..n.
            Dim Ord_Nbr(UBound(DLbl)) As Integer
            If TxtOrder <> "" Then
                Delim_Lbl(TxtOrder, ";")
            End If
            If TxtOrder <> "" AndAlso UBound(DLbl) = UBound(Ord_Nbr) Then
                For L1 = 1 To UBound(DLbl)
                    Ord_Nbr(L1) = CType(DLbl(L1), Integer)
                Next L1
            Else
                For L1 = 1 To UBound(Ord_Nbr)
                    Ord_Nbr(L1) = L1
                Next L1
            End If

            ' The order numbers are joined with ";". For three fields with no saved order this
            ' gives "1;2;3", which is stored in selRef and later returned to TxtOrder by
            ' LoadSettingsCSV.
            Dim TempText As String
            TempText = CStr(Ord_Nbr(1))
            For L1 = 2 To UBound(Ord_Nbr)
                TempText = TempText & ";" & CStr(Ord_Nbr(L1))
            Next L1
            VarSTY.selRef = TempText
            STV(1).selRef = VarSTY.selRef
            fWait.Hide()

        Catch excep As Exception

            AddValues = False
            MessageBox.Show(excep.ToString())

        End Try
    End Sub
    ''' <summary>
    ''' Rewrites the settings file in three steps. The current STV records go to FileSettings_Old
    ''' first, then the older records from FileSettings are appended except the block for this same
    ''' title. Finally _Old is copied over the settings file, and that file is copied to _LastSave.
    ''' </summary>
    Private Sub cmdSaveSettings_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSaveSettings.Click

        Dim TitleSetting, NoMatch As Boolean
        Dim WorkTitle As SelSt
        Dim fWait As frmWait = New frmWait
        Dim L1 As Short
        Try
            ' Saving needs a passed validation: STV must hold the title record and AddValues must
            ' still be True.
            If UBound(STV) = 0 Or AddValues = False Then
                MsgBox("Please Click Validate Settings Button")
                Exit Sub
            End If
            If Len(txtTextSelection.Text) < 6 Then
                MsgBox("Please input the Fields Labels ")
                Exit Sub
            End If
            'End search for errors
            SaveWork = False
            fWait.Show()

            ' File numbers 8 and 9 are also used by Delim_Check. The two methods never hold them
            ' open at the same time, because each closes them before returning.
            FileOpen(8, FileSettings, OpenMode.Input)
            FileOpen(9, FileSettings & "_Old", OpenMode.Output)
            ' Row, column and length are written multiplied by 3, 7 and 11. LoadSettingsCSV
            ' divides them back with Int, so a SelRow of 4 is stored as 12.
            For L1 = 1 To UBound(STV)
                ' For these record types SelText is replaced by "XXX" before it is written.
                If STV(L1).SelType = "HeaderRef" Or STV(L1).SelType = "DetailColumn" Or STV(L1).SelType = "DetailRowRef" Or STV(L1).SelType = "FooterRef" Then
                    STV(L1).SelText = "XXX"
                End If
                'store all values for verification 
                WriteLine(9, STV(L1).SelType, STV(L1).SelText, STV(L1).SelRow * 3, STV(L1).SelCol * 7, _
                          STV(L1).SelLen * 11, STV(L1).NbrChar, STV(L1).selLabel, STV(L1).ListName, _
                          STV(L1).selRef, STV(L1).RefRows, STV(L1).OrdNbr)
                If STV(L1).SelType = "Title" Then WorkTitle = STV(L1)
            Next

            ' Each stored record is eleven fields in the same order WriteLine uses. Old records
            ' are copied back as read, still scaled, so no multiplying is needed for them.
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
                'copy settings avoiding duplications 
                If VarSTY.SelType = "Title" And VarSTY.SelText = STV(1).SelText Then TitleSetting = True
                If VarSTY.SelType = "Title" And TitleSetting = True And VarSTY.SelText <> STV(1).SelText Then TitleSetting = False
                If Not (TitleSetting) Then
                    WriteLine(9, VarSTY.SelType, VarSTY.SelText, VarSTY.SelRow, VarSTY.SelCol, VarSTY.SelLen, VarSTY.NbrChar, VarSTY.selLabel, VarSTY.ListName, VarSTY.selRef, VarSTY.RefRows, VarSTY.OrdNbr)
                End If
            Loop
            ' Both files are closed before the copies, because FileCopy works on whole files by
            ' path.
            FileClose(8)
            FileClose(9)
            ' use FileCopy, because FileClose did not release the file
            FileCopy(FileSettings & "_Old", FileSettings)
            ' _LastSave keeps a second copy of the settings just written.
            FileCopy(FileSettings, FileSettings & "_LastSave")
            fWait.Close()
        Catch excep As Exception
            MessageBox.Show(excep.ToString())
        Finally
            FileClose(8)
            FileClose(9)
        End Try
    End Sub
    ''' <summary>
    ''' Reads the input file twice. The first pass counts lines and finds the longest one to size
    ''' the grid, and the second pass puts one character per cell. The saved settings are loaded
    ''' last.
    ''' </summary>
    Private Sub frmCsvSettings_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.WindowState = FormWindowState.Maximized
        Grid1.Height = Me.Height * 0.98
        Grid1.Width = Me.Width * 0.97
        Dim I, J, wCol As Integer
        Dim mRow As String
        Try
            SaveWork = False
            FileOpen(1, filex, OpenMode.Input)
            NbrCols = 0
            wCol = 0
            ' NbrRows is set elsewhere before the load and caps how many lines are read.
            For I = 1 To NbrRows
                If Not (EOF(1)) Then
                    mRow = LineInput(1)
                    wCol = wCol + 1
                    ' NbrCols ends up as the length of the longest line, measured before any form
                    ' feed is stripped.
                    If Len(mRow) > NbrCols Then NbrCols = Len(mRow)
                    'put the first rows in an array for later use
                    If I <= 30 Then First30(I) = mRow
                End If
            Next I
            ' If the file is shorter, the row count shrinks. For example, a limit of 200 and a 50
            ' line file give 50 rows.
            If wCol < NbrRows Then NbrRows = wCol
            NbrCols = NbrCols + 1
            FileClose(1)
            GridFormat(Grid1, NbrCols, NbrRows, Me.Width * 0.95, Me.Height * 0.45)
            ' The grid is hidden while thousands of cells are set, then shown again.
            Grid1.Visible = False
            FileOpen(1, filex, OpenMode.Input)
            For I = 1 To NbrRows
                mRow = LineInput(1)
                ' A form feed, Chr(12), at either end of a line is dropped, so page breaks do not
                ' show as grid characters.
                If VB.Right(mRow, 1) = Chr(12) Then mRow = Mid(mRow, 1, Len(mRow) - 1)
                If VB.Left(mRow, 1) = Chr(12) Then mRow = Mid(mRow, 2)
                ' Blank lines are marked in column 0 through RowStatusCSV. Data cells are filled
                ' only up to the line's length.
                If Len(VB.Trim(mRow)) = 0 Then
                    RowStatusCSV(I, "BlankRow")
                End If

                ' populate the grid with values 
                With Grid1
                    ' Grid column J holds character J of the line, which is why the header row
                    ' numbers the character positions.
                    For J = 1 To Len(mRow)
                        .Row = I
                        .Col = J
                        .Text = Mid(mRow, J, 1)
                    Next J
                End With
            Next I
            Grid1.Visible = True
            FileClose(1)
            InvalidSettings = False
            ' Must run after First30 has been filled, because LoadSettingsCSV searches those lines
            ' for the saved identifier.
            LoadSettingsCSV()

        Catch excep As Exception
            MessageBox.Show(excep.ToString())
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Does nothing.
    ''' </summary>
    Private Sub frmSettings_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        On Error Resume Next
    End Sub

    ''' <summary>
    ''' Reads every stored record and undoes the 3, 7 and 11 scaling. For each delimited Title whose
    ''' identifier appears in one of the first 30 file lines, it fills the title, labels,
    ''' identifier, delimiter and TxtOrder. The loop does not stop at a match, so a later matching
    ''' title overwrites an earlier one. STV is reset to index 0 only, so the view and save buttons
    ''' demand a fresh validation.
    ''' </summary>
    Private Sub LoadSettingsCSV()
        Dim DefOrange As String
        Dim DefCyan As String
        Dim TitleCheck, DetailCheck, FooterCheck, BlankCheck, TitleOk As Boolean
        Dim DetWidth As Integer
        Dim SelectedRows, TotalColRows As Integer
        Dim NbrOfCol As Integer
        Dim NbrOfRows As Integer
        Dim WCT As Short
        Dim WorkSet As SelSt
        DefOrange = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Orange).ToString
        DefCyan = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Cyan).ToString
        TitleCheck = False
        DetailCheck = False
        FooterCheck = False
        InvalidSettings = False
        TitleOk = False
        'read file where setting parameters are stored
        Try

            FileOpen(7, FileSettings, OpenMode.Input)
            ReDim STV(0)
            Do While Not (EOF(7))
                Input(7, WorkSet.SelType)
                Input(7, WorkSet.SelText)
                Input(7, WorkSet.SelRow)
                Input(7, WorkSet.SelCol)
                Input(7, WorkSet.SelLen)
                Input(7, WorkSet.NbrChar)
                Input(7, WorkSet.selLabel)
                Input(7, WorkSet.ListName)
                Input(7, WorkSet.selRef)
                Input(7, WorkSet.RefRows)
                Input(7, WorkSet.OrdNbr)
                WorkSet.SelRow = Int(WorkSet.SelRow / 3)
                WorkSet.SelCol = Int(WorkSet.SelCol / 7)
                WorkSet.SelLen = Int(WorkSet.SelLen / 11)
                ' "Delimited_" takes 10 characters, so the identifier starts at position 11.
                If WorkSet.SelType = "Title" And Mid(WorkSet.SelText, 1, 10) = "Delimited_" Then
                    'do validation by searching for the File Identifier in the first 30 rows of the file
                    For WCT = 1 To 30
                        ' The identifier slot is trimmed before the search. A blank identifier was
                        ' saved as X characters and matches only lines that contain them.
                        If InStr(First30(WCT), VB.Trim(Mid(WorkSet.SelText, 11, 20))) > 0 Then
                            TitleOk = True
                            txtCSVTitle.Text = WorkSet.selLabel
                            ' Position 31 is the "_" separator, so the labels start at 32.
                            txtTextSelection.Text = Mid(WorkSet.SelText, 32)
                            txtSearch.Text = VB.Trim(Mid(WorkSet.SelText, 11, 20))
                            ' The saved field order, for example "1;2;3", is reused by
                            ' cmdAdd_Click at the next validation.
                            TxtOrder = WorkSet.selRef

                            If WorkSet.ListName = "," Then cmbDelimiter.Text = "Comma"
                            If WorkSet.ListName = " " Then cmbDelimiter.Text = "Space"
                            If WorkSet.ListName = ";" Then cmbDelimiter.Text = "Semicolon"
                            If WorkSet.ListName = "T" Then cmbDelimiter.Text = "Tab"
                            Exit For
                        End If
                    Next
                End If
            Loop
            FileClose(7)

            '*******************************************************************
        Catch excep As Exception
            MessageBox.Show(excep.ToString())
        Finally
            FileClose(7)
        End Try
    End Sub

	''' <summary>
	''' Goes through OnClosing, which can cancel the close.
	''' </summary>
	Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub
	''' <summary>
	''' Settings_XML runs first, and any error from it is ignored. If SaveWork is set, the user is
	''' asked, and Yes cancels the close so that Save Settings can be pressed. No, or no pending
	''' work, lets the form close.
	''' </summary>
	Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)
		Dim answer As MsgBoxResult = MsgBoxResult.No
		Dim excep2 As Exception
		Try
            Settings_XML()
        Catch excep2
		End Try
		If SaveWork Then
			answer = MsgBox("Click SAVE SETTINGS button to save report settings. Do you want to save them? ", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical)
		End If
		If answer = MsgBoxResult.Yes Then
			e.Cancel = True
		End If
	End Sub
    ''' <summary>
    ''' Writes the row number and a status word into column 0. Rows below 10 get three spaces and
    ''' others two, so "7   BlankRow" and "12  BlankRow" line up for rows up to 99.
    ''' </summary>
    Public Sub RowStatusCSV(ByRef Rowx As Short, ByRef SelTypex As String)
        '*******************************************************************************
        ' procedure to set the row status text in column zero.
        '*******************************************************************************
        With Grid1
            .Row = Rowx
            .Col = 0
            If Rowx < 10 Then
                .Text = CStr(Rowx) & "   " & SelTypex
            Else
                .Text = CStr(Rowx) & "  " & SelTypex
            End If
        End With
    End Sub
    ''' <summary>
    ''' Splits the labels into DLbl, then reads up to 150 non-empty lines and splits each into DDet.
    ''' A line counts as matching when it has the same number of fields as the labels and at least
    ''' 2. In the first two matching lines, cells holding the delimiter turn orange in the grid. The
    ''' check passes when matches reach Int(I/5), one fifth of the lines read.
    ''' </summary>
    Public Sub Delim_Check(ByRef Rows_Match As Boolean)
        'it verify that the input file contains mixed FIELD LABELS and DATA
        Dim DefOrange As String
        Dim WText As String
        Dim I, K, j, R As Integer
        DefOrange = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Orange).ToString
        Rows_Match = False
        WText = txtTextSelection.Text
        Delim_Lbl(WText, DelimChr)
        FileOpen(8, filex, OpenMode.Input)
        I = 0
        j = 0
        Dim DataOut, WOutput As String
        Do While Not (EOF(8))
            ' At most 150 non-empty lines are checked.
            If I >= 150 Then Exit Do
            DataOut = LineInput(8)
            R = R + 1
            If Len(DataOut) > 0 Then I = I + 1
            If VB.Right(DataOut, 1) = Chr(12) Then
                DataOut = Mid(DataOut, 1, Len(DataOut) - 1)
            End If
            If VB.Left(DataOut, 1) = Chr(12) Then
                DataOut = Mid(DataOut, 2)
            End If
            Delim_Det(DataOut, DelimChr)
            If UBound(DLbl) = UBound(DDet) And UBound(DDet) >= 2 Then
                j = j + 1
                If j <= 2 Then
                    With Grid1
                        For K = 1 To NbrCols
                            .Col = K
                            .Row = R
                            If .Text = DelimChr Then
                                Grid1.CellBackColor = System.Drawing.ColorTranslator.FromOle(CType(DefOrange, Integer))
                            End If
                        Next K
                    End With
                End If
            End If
        Loop
        FileClose(8)
        MsgBox(CStr(I) & " text lines have been verified and " & CStr(j) & " delimited text lines match the Fields Labels")
        ' For example, 150 lines with 30 matches gives 30 >= 30 and passes, while 29 fails. With
        ' no non-empty lines both counts are 0 and the check passes.
        If j >= CInt(Int(I / 5)) And (j > 0 Or I = 0) Then Rows_Match = True
    End Sub

    ''' <summary>
    ''' Any edit to the title invalidates the earlier validation.
    ''' </summary>
    Private Sub txtCSVTitle_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtCSVTitle.TextChanged
        AddValues = False
    End Sub

    ''' <summary>
    ''' Also fired when cmdAddFields fills the labels, which then need a new validation.
    ''' </summary>
    Private Sub txtTextSelection_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtTextSelection.TextChanged
        AddValues = False
    End Sub

    ''' <summary>
    ''' A new delimiter changes how the labels split, so validation is required again.
    ''' </summary>
    Private Sub cmbDelimiter_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbDelimiter.TextChanged
        AddValues = False
    End Sub

    ''' <summary>
    ''' Opens frmCsvOrd without waiting for it, and only after a passed validation.
    ''' </summary>
    Private Sub cmdChangeOrder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdChangeOrder.Click
        Dim fWaitOrd As frmCsvOrd = New frmCsvOrd
        If UBound(STV) = 0 Or AddValues = False Then
            MsgBox("Please Click Validate Settings Button")
            Exit Sub
        End If
        fWaitOrd.Show()

    End Sub
    Dim fWaitEx As frmWait = New frmWait
    ''' <summary>
    ''' Field order as ";"-separated numbers, set from a saved selRef by LoadSettingsCSV and read by
    ''' cmdAdd_Click.
    ''' </summary>
    Dim TxtOrder As String
    ''' <summary>
    ''' CreateCSV produces ExcelFileOutput, which is copied to a randomly numbered name under
    ''' InputFiles. The copy is opened with the ExcelPath setting of FSI_Parameters when that file exists
    ''' as EXCEL.EXE, otherwise through a COM GetObject call.
    ''' </summary>
    Private Sub cmdViewCSV_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdViewCSV.Click
        Dim fWait As frmWait = New frmWait
        Dim sCommand As String
        Dim ExApp, CExePath2, sExcel As String
        Dim ExWb As Object
        Dim XRand, ExcelResult As Integer
        Try
            If UBound(STV) = 0 Or AddValues = False Then
                MsgBox("Please Click Validate Settings Button")
                Exit Sub
            End If
            fWait.Show()
            ' XRand is (ms+1)*(min+1)*(s+1)*(Rnd+1), truncated. At 0 ms, minute 0 and second 0
            ' with Rnd 0.5 it is Int(1.5) = 1. The largest value stays below 1000*60*60*2, within
            ' Integer.
            XRand = CInt(VB.Int((System.DateTime.Now.Millisecond + 1) * (System.DateTime.Now.Minute + 1) * (System.DateTime.Now.Second + 1) * (VB.Rnd() + 1)))
            CreateCSV()
            ExcelExist = True
            If ExcelExist = True Then
                CExePath2 = GetFSISetting("ExcelPath")
                ' Dir returns only the file name part when the file exists and an empty string
                ' otherwise, so the comparison below checks both that the file exists and its
                ' exact name.
                ExApp = Dir(CExePath2)
                ' The copy is written under RootDirectory, but Excel is given a path built from
                ' Prog_folder. The two must name the same folder for the copy to open.
                FileCopy(ExcelFileOutput, RootDirectory & "\InputFiles\CSV" & CStr(XRand) & "_" & Trim(CsvFile))
                If ExApp = "EXCEL.EXE" Then
                    sCommand = Chr(34) & CExePath2 & Chr(34)
                    sExcel = Chr(34) & Prog_folder & _
                        "\Dorvitia Stream\ZenneNor\InputFiles\CSV" & CStr(XRand) & "_" & Trim(CsvFile) & Chr(34)
                    ExcelResult = Shell(sCommand & " " & sExcel, AppWinStyle.NormalFocus)
                Else

                    ' GetObject on a file path opens that document through its registered
                    ' application. The second call replaces the first reference with the numbered
                    ' copy.
                    ExWb = GetObject(ExcelFileOutput)
                    ExWb = GetObject(RootDirectory & "\InputFiles\CSV" & CStr(XRand) & "_" & Trim(CsvFile))
                    ExWb.Application.Visible = True
                End If
            End If
            fWait.Close()
        Catch excep As Exception
            fWait.Close()
            MessageBox.Show(excep.ToString())
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' When the FSI_Parameters setting CreateDTD is "yes", a DTD is built first. CSV_XMLBrowser is True
    ''' only while the XML is created and the browser form is shown, and it is cleared afterwards.
    ''' </summary>
    Private Sub cmdCSV_XML_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCSV_XML.Click
        Dim fWait As frmWait = New frmWait
        Dim fWaitBrow As frmWait = New frmWait
        Try
            If UBound(STV) = 0 Or AddValues = False Then
                MsgBox("Please Click Validate Settings Button")
                Exit Sub
            End If
            fWait.Show()
            If GetFSISetting("CreateDTD") = "yes" Then
                CreateCSV_DTD()
            End If
            CSV_XMLBrowser = True
            CreateCSV_XML()
            frmBrowser.DefInstance.Show()
            fWait.Close()
            CSV_XMLBrowser = False
        Catch excep As Exception
            fWait.Close()
            MessageBox.Show(excep.ToString())
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The XML is created before the HTML, and a new frmBrowser instance is shown rather than the
    ''' default instance used by the XML buttons.
    ''' </summary>
    Private Sub cmdCSV_HTML_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCSV_HTML.Click
        Dim fWait As frmWait = New frmWait
        Try
            If UBound(STV) = 0 Or AddValues = False Then
                MsgBox("Please Click Validate Settings Button")
                Exit Sub
            End If
            fWait.Show()

            CSV_HTMLBrowser = True
            CreateCSV_XML()
            CreateCSV_HTML()
            Dim fBrowser As frmBrowser = New frmBrowser
            fBrowser.Show()
            fWait.Close()
            CSV_HTMLBrowser = False
        Catch excep As Exception
            fWait.Close()
            MessageBox.Show(excep.ToString())
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the XML view, with XSLTExist raised while the XML and the style template are
    ''' created and the browser is shown. Both flags are lowered afterwards.
    ''' </summary>
    Private Sub cmdCSV_XMLXSL_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCSV_XMLXSL.Click
        Dim fWait As frmWait = New frmWait
        Try
            If UBound(STV) = 0 Or AddValues = False Then
                MsgBox("Please Click Validate Settings Button")
                Exit Sub
            End If
            fWait.Show()
            If GetFSISetting("CreateDTD") = "yes" Then
                CreateCSV_DTD()
            End If
            XSLTExist = True
            CSV_XMLBrowser = True
            CreateCSV_XML()
            Style_Template_CSV()
            frmBrowser.DefInstance.Show()
            fWait.Close()
            CSV_XMLBrowser = False
            XSLTExist = False
        Catch excep As Exception
            fWait.Close()
            MessageBox.Show(excep.ToString())
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Takes a grid selection within one row and rebuilds its text. If the selection spans more
    ''' than 6 cells, the text is split on the delimiter and rejoined from DLbl, so whatever
    ''' Delim_Lbl does to each label carries into the labels box. The first 20 characters become the
    ''' default identifier.
    ''' </summary>
    Private Sub cmdAddFields_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAddFields.Click
        Dim fWaitFields As frmWait = New frmWait
        Dim L1 As Integer
        Dim fromx, tox As Short
        Dim Wselext As String
        Try
            If cmbDelimiter.Text = "" Then
                MsgBox("Please select the Delimiter")
                Exit Sub
            End If
            fWait.Show()
            DelimChr = ","
            If cmbDelimiter.Text = "Comma" Then DelimChr = ","
            If cmbDelimiter.Text = "Space" Then DelimChr = " "
            If cmbDelimiter.Text = "Semicolon" Then DelimChr = ";"
            If cmbDelimiter.Text = "Tab" Then DelimChr = Chr(9)
            ' Row equal to RowSel means the selection covers a single row.
            If Grid1.Row = Grid1.RowSel Then
                ' Positive ColSel and RowSel keep header row 0 and column 0 out of the selection.
                If Grid1.ColSel > 0 And Grid1.RowSel > 0 Then
                    If Grid1.Col < Grid1.ColSel Then
                        fromx = Grid1.Col
                        tox = Grid1.ColSel
                    Else
                        fromx = Grid1.ColSel
                        tox = Grid1.Col
                    End If
                    ' Inclusive cell count: Col 3 with ColSel 10 gives 8. fromx and tox are
                    ' ordered so the selection can be dragged either way.
                    VarSTY.SelLen = Math.Abs((Grid1.ColSel - Grid1.Col)) + 1
                    VarSTY.SelRow = Grid1.Row
                    If VarSTY.SelLen > 6 Then
                        Wselext = BuildString(Grid1, Grid1.Row, fromx, tox)
                        Delim_Lbl(Wselext, DelimChr)
                        If UBound(DLbl) > 1 Then
                            Wselext = DLbl(1)
                            For L1 = 2 To UBound(DLbl)
                                Wselext = Wselext & DelimChr & DLbl(L1)
                            Next L1
                        End If
                        txtTextSelection.Text = Wselext
                        If Len(Wselext) >= 20 Then
                            txtSearch.Text = Mid(Wselext, 1, 20)
                        Else
                            txtSearch.Text = Wselext
                        End If
                        AddValues = False
                    End If
                End If
            Else
                MsgBox("Error: More than one row selected")
            End If
            fWait.Hide()
        Catch excep As Exception
            MessageBox.Show(excep.ToString())
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same single-row selection rules as cmdAddFields, but a selection over 4 cells only sets the
    ''' identifier, cut to 20 characters.
    ''' </summary>
    Private Sub cmdSearchCriteria_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSearchCriteria.Click
        Dim fWaitSearch As frmWait = New frmWait
        Dim fromx, tox As Short
        Dim Wselext As String
        Try
            fWait.Show()
            If Grid1.Row = Grid1.RowSel Then
                If Grid1.ColSel > 0 And Grid1.RowSel > 0 Then
                    If Grid1.Col < Grid1.ColSel Then
                        fromx = Grid1.Col
                        tox = Grid1.ColSel
                    Else
                        fromx = Grid1.ColSel
                        tox = Grid1.Col
                    End If
                    VarSTY.SelLen = Math.Abs((Grid1.ColSel - Grid1.Col)) + 1
                    VarSTY.SelRow = Grid1.Row
                    If VarSTY.SelLen > 4 Then
                        Wselext = BuildString(Grid1, Grid1.Row, fromx, tox)
                        If Len(Wselext) >= 20 Then
                            txtSearch.Text = Mid(Wselext, 1, 20)
                        Else
                            txtSearch.Text = Wselext
                        End If
                        ' txtSearch has no TextChanged handler, so the new identifier clears the
                        ' flag here until the next validation.
                        AddValues = False
                    End If
                End If
            Else
                MsgBox("Error: More than one row selected")
            End If
            fWait.Hide()
        Catch excep As Exception
            MessageBox.Show(excep.ToString())
        Finally
        End Try
    End Sub
End Class
