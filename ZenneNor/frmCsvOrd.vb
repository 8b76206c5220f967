''' <summary>
''' Shows the fields named by STV(1) in a two-column grid, lets the user reorder or delete them, and
''' writes the new order back as a semicolon-separated list of numbers. Load builds the table
''' Tmp_SetList in ds_set through CreateSettingsTable and AddRow. The Up, Down and Delete handlers
''' edit that table in place, and Save maps each remaining row back to its slot in DLbl. The SaveOrd
''' flag is shared by every handler and is read by OnClosing to decide whether to warn before
''' closing.
''' </summary>
Public Class frmCsvOrd
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds only the Tmp_SetList table. Every handler looks it up by that name, so the table must
    ''' exist before any button is used.
    ''' </summary>
    Dim ds_set As New DataSet
    ''' <summary>
    ''' True when the grid order matches what was last loaded or saved. Up, Down and Delete clear
    ''' it, and Save sets it again.
    ''' </summary>
    Dim SaveOrd As Boolean
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    Private Sub frmDelChgOrd_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Populate data grid
        CreateSettingsTable()

        'Bind the control to the DataSet.
        DataGridSel.DataSource = ds_set
        'Set the member property to the DataTable.
        DataGridSel.DataMember = "Tmp_SetList"
        ' Nothing has been changed yet, so closing right after load gives no warning.
        SaveOrd = True
    End Sub

    ''' <summary>
    ''' Example: selRef "2;1;0" gives FldIdx = 2,1,0. If the names read from SetTxt are A,B,C, then
    ''' tmpNum is 2, Flds(2)=A and Flds(1)=B. C is dropped because its index is 0, and the rows
    ''' become Field1=B and Field2=A.
    ''' </summary>
    Public Sub CreateSettingsTable()
        Dim Flds() As String
        Dim FldIdx() As Integer
        Dim tmpStrg As String
        Dim tmpNum As Integer
        Dim i As Integer

        Dim SET_tmp As New DataTable("Tmp_SetList")
        Dim column As DataColumn = New DataColumn()
        Dim column1 As DataColumn = New DataColumn()
        Dim SetTxt As String
        Dim SetRef As String

        ReDim Flds(0)
        Try
            ' Create a SettingsList table.
            SET_tmp.CaseSensitive = False
            With column
                .ColumnName = "Fields"
                .DataType = System.Type.GetType("System.String")
                .Unique = False
                .AutoIncrement = False
                .Caption = "Setting Type"
                .ReadOnly = False
            End With

            With column1
                .ColumnName = "Field_Name"
                .DataType = System.Type.GetType("System.String")
                .Unique = False
                .AutoIncrement = False
                .Caption = "Setting Field"
                .ReadOnly = False
            End With

            SET_tmp.Columns.Add(column)
            SET_tmp.Columns.Add(column1)

            ' Add the table to the DataSet.
            ds_set.Tables.Add(SET_tmp)

            ' Mid starts at character 32, so the first 31 characters of SelText are skipped.
            SetTxt = Mid(STV(1).SelText, 32)
            SetRef = STV(1).selRef
            ' A stored "T" is turned into a real tab character before it is used as the delimiter.
            ' This changes STV(1) itself, not only a local copy.
            If STV(1).ListName = "T" Then
                STV(1).ListName = vbTab
            End If
            Delim_Lbl(SetRef, ";")
            ' The numbers are copied out of DLbl first, because DLbl is read again after the next
            ' Delim_Lbl call with SetTxt.
            ReDim FldIdx(UBound(DLbl))
            For i = 1 To UBound(DLbl)
                FldIdx(i) = CInt(DLbl(i))
            Next i

            Delim_Lbl(SetTxt, STV(1).ListName)
            tmpNum = 0
            For i = 1 To UBound(FldIdx)
                If FldIdx(i) > tmpNum Then tmpNum = FldIdx(i)
            Next i
            ' Flds is sized to the largest index, so a gap such as "1;3" leaves Flds(2) as Nothing
            ' and yields a row with an empty name. Slot 0 is never shown.
            ReDim Preserve Flds(tmpNum)
            For i = 1 To UBound(FldIdx)
                If FldIdx(i) > 0 Then Flds(FldIdx(i)) = DLbl(i)
            Next i

            For i = 1 To UBound(Flds)
                Call AddRow("Field" & CStr(i), Flds(i))
            Next


        Catch ex As Exception
            MsgBox(ex.ToString)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Expects CreateSettingsTable to have added Tmp_SetList to ds_set already; the column names
    ''' must match the ones defined there.
    ''' </summary>
    Public Sub AddRow(ByVal Value1 As String, ByVal Value2 As String)
        ' Get table.
        Dim tableSet As DataTable
        Dim row As DataRow

        tableSet = ds_set.Tables("Tmp_SetList")
        row = tableSet.NewRow()

        Try
            ' Set values into equivalent named columns.
            row("Fields") = Value1
            row("Field_Name") = Value2

            ' Add row to table.
            tableSet.Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub cmdUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUp.Click
        Dim RowNode, ColNode As String
        Dim tabl As DataTable
        Dim cSel As DataGridCell
        Dim RowNum As Integer
        tabl = ds_set.Tables("Tmp_SetList")
        cSel = DataGridSel.CurrentCell
        SaveOrd = False
        RowNum = cSel.RowNumber
        ' On the top row nothing moves, but SaveOrd has already been cleared.
        If RowNum > 0 Then

            RowNode = tabl.Rows(RowNum).Item(0)
            ColNode = tabl.Rows(RowNum).Item(1)

            ' Swaps the cell values of the two rows instead of moving DataRow objects, so row
            ' positions in the table stay fixed. The grid selection then follows the moved field.
            tabl.Rows(RowNum).Item(0) = tabl.Rows(RowNum - 1).Item(0)
            tabl.Rows(RowNum).Item(1) = tabl.Rows(RowNum - 1).Item(1)

            tabl.Rows(RowNum - 1).Item(0) = RowNode
            tabl.Rows(RowNum - 1).Item(1) = ColNode

            DataGridSel.CurrentRowIndex = RowNum - 1
            DataGridSel.Refresh()
        End If
    End Sub

    Private Sub cmdDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDown.Click
        Dim RowNode, ColNode As String
        Dim tabl As DataTable
        Dim cSel As DataGridCell
        Dim RowNum As Integer
        tabl = ds_set.Tables("Tmp_SetList")
        cSel = DataGridSel.CurrentCell
        SaveOrd = False
        RowNum = cSel.RowNumber
        ' The bottom row cannot move down, so this is the mirror of the Up check.
        If RowNum < tabl.Rows.Count - 1 Then

            RowNode = tabl.Rows(RowNum).Item(0)
            ColNode = tabl.Rows(RowNum).Item(1)

            tabl.Rows(RowNum).Item(0) = tabl.Rows(RowNum + 1).Item(0)
            tabl.Rows(RowNum).Item(1) = tabl.Rows(RowNum + 1).Item(1)

            tabl.Rows(RowNum + 1).Item(0) = RowNode
            tabl.Rows(RowNum + 1).Item(1) = ColNode

            DataGridSel.CurrentRowIndex = RowNum + 1
            DataGridSel.Refresh()
        End If
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim RowNode, ColNode As String
        Dim tabl As DataTable
        Dim cSel As DataGridCell
        Dim RowNum As Integer
        tabl = ds_set.Tables("Tmp_SetList")
        cSel = DataGridSel.CurrentCell
        If UBound(STV) = 0 Then Exit Sub
        SaveOrd = False
        RowNum = cSel.RowNumber
        RowNode = tabl.Rows(RowNum).Item(0)
        ColNode = tabl.Rows(RowNum).Item(1)
        RowNum = cSel.RowNumber
        ' Delete only marks the row as deleted in the DataSet. The grid hides it, while the row is
        ' still counted in Rows.
        tabl.Rows(RowNum).Delete()

        DataGridSel.Refresh()
    End Sub


    ''' <summary>
    ''' Example: if DLbl holds A,B,C and the grid shows B then A, FldIdx becomes 2,1,0 and "2;1;0"
    ''' is stored. Matching is by field name, so a name absent from the grid is saved as 0, and with
    ''' duplicate names the last matching row wins.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim tmp1 As String
        Dim FldIdx() As Integer
        Dim tabl As DataTable
        Dim WT As New frmWait
        tabl = ds_set.Tables("Tmp_SetList")
        ReDim FldIdx(UBound(DLbl))
        Dim i, j As Integer
        Try
            For j = 1 To UBound(DLbl)
                FldIdx(j) = 0
            Next

            For i = 0 To tabl.Rows.Count - 1
                For j = 1 To UBound(DLbl)
                    If DLbl(j) = tabl.Rows(i).Item(1) Then
                        'Index of column order saved 
                        FldIdx(j) = i + 1
                    End If
                Next j
            Next i

            tmp1 = FldIdx(1)
            For j = 2 To UBound(DLbl)
                tmp1 = tmp1 & ";" & CStr(FldIdx(j))
            Next
            VarSTY.selRef = tmp1
            ' Writing to STV(1).selRef means the form shows the saved order the next time it
            ' loads.
            STV(1).selRef = VarSTY.selRef
            WT.Close()
            SaveOrd = True
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Dim ans As MsgBoxResult = MsgBoxResult.No
        If SaveOrd = False Then
            ans = MsgBox("Click Save button to save fields order. Do you want to save ? ", _
            MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, Nothing)
        End If
        ' Answering Yes cancels the close so the user can press Save. Answering No, or having no
        ' unsaved changes, lets the form close and empties ds_set.
        If ans = MsgBoxResult.Yes Then
            e.Cancel = True
            Exit Sub
        End If
        ds_set.Clear()

    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
