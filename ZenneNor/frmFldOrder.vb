Public Class frmFldOrder

    ''' <summary>
    ''' Number of STY entries shown as fields; it is also the index of the last data row, which
    ''' bounds the Down button and the Save loop.
    ''' </summary>
    Dim NbrFields As Long
    Private Sub frmFldOrder_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try


            With GridOrd
                Dim I As Integer
                NbrFields = 0

                ' STY is walked from index 1, so any entry at index 0 is never counted or shown.
                For I = 1 To UBound(STY)
                    If STY(I).SelType = "HeaderRef" Or STY(I).SelType = "DetailColumn" Or STY(I).SelType = "DetailRowRef" Or STY(I).SelType = "FooterRef" Then
                        NbrFields = NbrFields + 1
                    End If
                Next I

                ' Row 0 holds the column titles, so three fields give four rows with data in rows
                ' 1 to 3.
                GridOrd.Rows = NbrFields + 1
                .set_ColWidth(0, 0, 1500)
                .set_ColWidth(1, 0, 1900)

                .Row = 0
                .Col = 0
                .CellAlignment = 1
                .Text = "Type"

                .Row = 0
                .Col = 1
                .CellAlignment = 1
                .Text = "Label"

                For I = 1 To UBound(STY)
                    If STY(I).SelType = "HeaderRef" Or STY(I).SelType = "DetailColumn" Or STY(I).SelType = "DetailRowRef" Or STY(I).SelType = "FooterRef" Then
                        .Col = 0

                        ' Each entry's stored OrdNbr is used directly as its grid row, so OrdNbr
                        ' values must lie between 1 and NbrFields, and two entries with the same
                        ' OrdNbr write to the same row.
                        .Row = STY(I).OrdNbr
                        .CellAlignment = 1
                        .Text = STY(I).SelType
                        .Col = 1
                        .Row = STY(I).OrdNbr
                        .CellAlignment = 1
                        .Text = STY(I).selLabel
                    End If

                Next I
                ' Leaves the current cell on the first data row once the grid is filled.
                .Col = 0
                .Row = 1
            End With
        Catch EX As Exception
        End Try
    End Sub

    Private Sub cmdUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUp.Click
        Try
            Dim X As Long
            Dim rw As Long
            Dim nxtval As String
            Dim curval As String

            With GridOrd
                rw = .RowSel
                ' Row 1 is the top data row, so this test keeps the title row in row 0 from being
                ' swapped.
                If .RowSel > 1 Then
                    ' Both the Type and Label cells are swapped, so each row keeps its type and
                    ' label together; with RowSel 3, rows 3 and 2 trade places.
                    For X = 0 To 1
                        .Col = X
                        .Row = rw
                        curval = .Text
                        .Row = rw - 1
                        nxtval = .Text
                        .Text = curval
                        .Row = rw
                        .Text = nxtval
                    Next
                    .Col = 0
                    ' The selection moves with the row, so repeated clicks keep moving the same
                    ' field upward.
                    .RowSel = .RowSel - 1
                End If
            End With

        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmdDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDown.Click
        Try
            Dim X As Long
            Dim rw As Long
            Dim nxtval As String
            Dim curval As String
            With GridOrd
                rw = .RowSel
                ' Stops at the last data row, since row NbrFields + 1 does not exist.
                If .RowSel < NbrFields Then
                    For X = 0 To 1
                        .Col = X
                        .Row = rw
                        curval = .Text
                        .Row = rw + 1
                        nxtval = .Text
                        .Text = curval
                        .Row = rw
                        .Text = nxtval
                    Next

                    .Col = 0
                    .RowSel = .RowSel + 1
                End If
            End With

        Catch ex As Exception
        End Try

    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Try
            Dim X As Long
            Dim I As Long

            With GridOrd
                ' Each grid row number X becomes the new OrdNbr of the STY entry whose type and
                ' label both match that row's cells.
                For X = 1 To NbrFields
                    For I = 1 To UBound(STY)
                        .Col = 0

                        .Row = X

                        If STY(I).SelType = .Text Then
                            .Col = 1

                            If STY(I).selLabel = .Text Then
                                STY(I).OrdNbr = X
                            End If
                        End If
                    Next I
                Next X
            End With
            ' The form is closed only after every row has been written back into STY.
            Me.Dispose()

        Catch EX As Exception
        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Me.Dispose()

    End Sub
End Class
