Option Strict Off
Option Explicit On
Public Class frmDelChgOrd
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' Grid-bound working copy of the reference fields; the order of its rows is the field order
	''' that cmdSave_Click writes back into STY.
	''' </summary>
	Dim ds_set As New DataSet()
	''' <summary>
	''' True when there are no unsaved edits. Up, Down and Delete set it to False; Load and a
	''' completed save set it to True, and OnClosing reads it.
	''' </summary>
	Dim SaveOrd As Boolean
	Private Sub frmDelChgOrd_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		
        ' The Tmp_SetList table must exist in ds_set before DataMember names it, or the binding
        ' has no table to show.
        CreateSettingsTable()
        ' The grid shows the rows in table order, so a grid row number is also a Rows index.
        DataGridSel.AllowSorting = False
		DataGridSel.DataSource = ds_set
        DataGridSel.DataMember = "Tmp_SetList"
        SaveOrd = True
		' Set to True while this form is open and back to False in OnClosing when the close goes
		' ahead.
		fDelChgOrd_Display = True
	End Sub
	
	Sub CreateSettingsTable()
		Dim TmpST As Integer
		Dim mydatatable As New DataTable("Tmp_SetList")
		Dim myTypeColumn As New DataColumn()
		Dim myFieldColumn As New DataColumn()
		
		Try
			mydatatable.CaseSensitive = False
			
            With myTypeColumn
                .ColumnName = "Set_Type"
                .DataType = System.Type.GetType("System.String")
                .Unique = False
                .AutoIncrement = False
                .Caption = "Setting Type"
                .ReadOnly = False
            End With
            '------------------Start 2.6.3204
            With myFieldColumn
                .ColumnName = "Set_Field"
                .DataType = System.Type.GetType("System.String")
                .Unique = False
                .AutoIncrement = False
                .Caption = "Setting Field"
                .ReadOnly = False
            End With
            '-----------------End 2.6.3204

            mydatatable.Columns.Add(myTypeColumn)
            '------------------Start 2.6.3204
            mydatatable.Columns.Add(myFieldColumn)
			'-----------------End 2.6.3204
			
			ds_set.Tables.Add(mydatatable)
			' STY is used from index 1, so index 0 is skipped. Only the four reference types get a
			' row; pivots, title and column labels never appear in the grid.
			For TmpST = 1 To UBound(STY)
                If STY(TmpST).SelType = "HeaderRef" Or STY(TmpST).SelType = "DetailColumn" Or STY(TmpST).SelType = "DetailRowRef" Or STY(TmpST).SelType = "FooterRef" Then
                    AddRow(STY(TmpST).SelType, STY(TmpST).selLabel)
                End If
			Next
			
		Catch ex As Exception
			' Errors are only shown, so the form still opens with whatever rows were added before
			' the failure.
			MsgBox(ex.ToString)
			
		End Try
		
	End Sub
	
	''' <summary>
	''' Appends one grid row, with Value1 as the type and Value2 as the label that cmdSave_Click
	''' later matches against STY.
	''' </summary>
	Sub AddRow(ByVal Value1 As String, ByVal Value2 As String)
		Dim mydatatable As DataTable
		Dim myrow As DataRow
		
		mydatatable = ds_set.Tables("Tmp_SetList")
		myrow = mydatatable.NewRow()
		
		Try
			myrow("Set_Type") = Value1
			'-------------------------------------------
			'Use the value as label not the column
			'------------------Start 2.6.3204
			myrow("Set_Field") = Value2
			'-----------------End 2.6.3204
			mydatatable.Rows.Add(myrow)
			
		Catch ex As Exception
			MsgBox(ex.ToString)
			
		End Try
	End Sub

    ''' <summary>
    ''' The two rows swap their values instead of moving DataRow objects, so Rows index always
    ''' equals the position on screen. For example, rows A,B,C with row 2 current become A,C,B with
    ''' row 1 current.
    ''' </summary>
    Private Sub cmdUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUp.Click
        Dim row_fromOrder, Row_ToOrder As String

        Dim Datamemb As DataTable = ds_set.Tables("Tmp_SetList")
        Dim currentCell As DataGridCell = DataGridSel.CurrentCell
        Dim rowSel As Integer
        ' Cleared even when the click changes nothing, such as on the top row.
        SaveOrd = False
        rowSel = currentCell.RowNumber
        If rowSel > 0 And rowSel < Datamemb.Rows.Count Then
            'clicked on the label but we need to know the corresponding column name
            Row_ToOrder = Datamemb.Rows(rowSel).Item(0)
            row_fromOrder = Datamemb.Rows(rowSel).Item(1)
            Datamemb.Rows(rowSel).Item(0) = Datamemb.Rows(rowSel - 1).Item(0)
            Datamemb.Rows(rowSel).Item(1) = Datamemb.Rows(rowSel - 1).Item(1)
            Datamemb.Rows(rowSel - 1).Item(0) = Row_ToOrder
            Datamemb.Rows(rowSel - 1).Item(1) = row_fromOrder
            ' The cursor follows the moved field, so repeated clicks keep moving the same field.
            DataGridSel.CurrentRowIndex = rowSel - 1
            DataGridSel.Refresh()
        End If
    End Sub

    Private Sub cmdDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDown.Click
        Dim row_fromOrder, Row_ToOrder As String

        Dim Datamemb As DataTable = ds_set.Tables("Tmp_SetList")
        Dim currentCell As DataGridCell = DataGridSel.CurrentCell
        Dim rowSel As Integer
        SaveOrd = False
        rowSel = currentCell.RowNumber
        ' The last row cannot go down. On an empty table Count - 1 is -1, so nothing runs.
        If rowSel < Datamemb.Rows.Count - 1 Then
            Row_ToOrder = Datamemb.Rows(rowSel).Item(0)
            row_fromOrder = Datamemb.Rows(rowSel).Item(1)
            Datamemb.Rows(rowSel).Item(0) = Datamemb.Rows(rowSel + 1).Item(0)
            Datamemb.Rows(rowSel).Item(1) = Datamemb.Rows(rowSel + 1).Item(1)
            Datamemb.Rows(rowSel + 1).Item(0) = Row_ToOrder
            Datamemb.Rows(rowSel + 1).Item(1) = row_fromOrder
            DataGridSel.CurrentRowIndex = rowSel + 1
            DataGridSel.Refresh()
        End If
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim row_fromOrder, Row_ToOrder As String

        Dim Datamemb As DataTable = ds_set.Tables("Tmp_SetList")
        Dim currentCell As DataGridCell = DataGridSel.CurrentCell
        Dim rowSel As Integer
        If UBound(STY) = 0 Then Exit Sub
        If Datamemb.Rows.Count = 0 Then Exit Sub
        SaveOrd = False
        rowSel = currentCell.RowNumber
        If rowSel >= Datamemb.Rows.Count Then Exit Sub
        Row_ToOrder = Datamemb.Rows(rowSel).Item(0)
        row_fromOrder = Datamemb.Rows(rowSel).Item(1)
        rowSel = currentCell.RowNumber
        ' Rows added by AddRow were never accepted, so Delete removes them from Rows outright.
        ' Later rows shift up and Rows.Count drops, which cmdSave_Click relies on.
        Datamemb.Rows(rowSel).Delete()
        DataGridSel.Refresh()
    End Sub
	
    ''' <summary>
    ''' Rebuilds STY as a 1-based array: first the non-reference entries in their old order, then
    ''' the reference entries in grid order. Reference entries missing from the grid are dropped and
    ''' their cells are repainted.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim mydatatable As DataTable
        Dim row, iCol, I, N As Integer
        Dim ClrValue As String
        mydatatable = ds_set.Tables("Tmp_SetList")
        Dim frmW As New frmWait
        Dim STYLoc(1) As SelSt
        Dim AlreadySelected As Boolean

        ' WhiteSmoke as an OLE colour string, the form's own back colour, in the form MarkText
        ' takes.
        ClrValue = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.WhiteSmoke).ToString

        Try
            frmW.Show()

            N = 1
            For I = 1 To UBound(STY)
                If STY(I).SelType = "HeaderPivot" Or STY(I).SelType = "DetailPivot" Or STY(I).SelType = "Title" Or STY(I).SelType = "ColumnsLabels" Or STY(I).SelType = "FooterPivot" Then
                    STYLoc(N) = STY(I)
                    ' The array grows after each copy, so slot N always exists for the next match.
                    ReDim Preserve STYLoc(UBound(STYLoc) + 1)
                    N = N + 1
                End If
            Next I

            ' N - 1 fixed entries plus one slot per grid row. For example, Title and DetailPivot
            ' give N = 3; with one remaining row the size is 1 + 3 - 1 = 3, and the reference goes
            ' into slot 3.
            ReDim Preserve STYLoc(mydatatable.Rows.Count + N - 1)

			
            For row = 0 To mydatatable.Rows.Count - 1
                For I = 1 To UBound(STY)
                    If STY(I).SelType = "HeaderRef" Or STY(I).SelType = "DetailColumn" Or STY(I).SelType = "DetailRowRef" Or STY(I).SelType = "FooterRef" Then
                        ' Matching uses both type and label. If two STY entries share both, each
                        ' gets OrdNbr and the later one takes the slot.
                        If STY(I).SelType = mydatatable.Rows(row).Item(0) And STY(I).selLabel = mydatatable.Rows(row).Item(1) Then
                            ' OrdNbr counts from 1 within the reference fields only.
                            STY(I).OrdNbr = row + 1
                            '------------------Start 2.6.3204
                            STYLoc(N + row) = STY(I)
                            '-----------------End 2.6.3204
                        End If
                    End If
                Next I
            Next row

            ' A reference entry that is not in STYLoc is one the user deleted in the grid.
            For I = 1 To UBound(STY)
                If STY(I).SelType = "HeaderRef" Or STY(I).SelType = "DetailColumn" Or STY(I).SelType = "DetailRowRef" Or STY(I).SelType = "FooterRef" Then
                    AlreadySelected = False
                    For iCol = 1 To UBound(STYLoc)
                        If STY(I).SelType = STYLoc(iCol).SelType _
                            And STY(I).selLabel = STYLoc(iCol).selLabel Then
                            AlreadySelected = True
                        End If
                    Next iCol
                    If AlreadySelected = False Then
                        MarkText(frmSettings.DefInstance.Grid1, STY(I).SelRow, STY(I).SelCol, STY(I).SelLen, ClrValue)
                    End If
                End If
            Next I
            ' STY is replaced by STYLoc's contents; index 0 is left at its default.
            ReDim STY(UBound(STYLoc))
            For I = 1 To UBound(STYLoc)
                STY(I) = STYLoc(I)
            Next I

            frmW.Close()
            ' Set only after every step has succeeded, so a failed save still triggers the prompt
            ' on close.
            SaveOrd = True
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Dim answer As MsgBoxResult = MsgBoxResult.No
        If SaveOrd = False Then
            ' Shown only when there are unsaved edits.
            answer = MsgBox("Click Save button to save fields order. Do you want to save ? ", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical)
        End If
        If answer = MsgBoxResult.Yes Then
            ' Yes keeps the form open so the user can press Save. No, or no prompt at all, lets
            ' the close go ahead.
            e.Cancel = True
        Else
            fDelChgOrd_Display = False
            ' Removes the rows but keeps the table in ds_set.
            ds_set.Clear()
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' Goes through OnClosing, so the unsaved-order prompt applies here as well.
        Me.Close()
    End Sub
End Class
