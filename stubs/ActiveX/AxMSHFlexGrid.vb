' Stand-in for the MSHFlexGrid ActiveX control (AxMSHierarchicalFlexGridLib.AxMSHFlexGrid), which
' cannot run here. A grid of text cells drawn by this control, with only the members ZenneNor calls:
' current cell (Row, Col), a selection made with the mouse (RowSel, ColSel), Rows and Cols, cell
' text, back colour, font size and alignment, column widths and row heights (in twips, as in VB6).
' Row 0 and column 0 are the fixed header row and column; setting Row or Col resets the selection.
Option Strict Off
Option Explicit On

Namespace Global.AxMSHierarchicalFlexGridLib

    Public Class AxMSHFlexGrid
        Inherits System.Windows.Forms.ScrollableControl
        Implements System.ComponentModel.ISupportInitialize

        ''' <summary>
        ''' Twips are turned into pixels at a fixed 15 per pixel, so column widths and row heights
        ''' match the real control only on a 96 DPI screen; MSHFlexGrid converts twips by the
        ''' screen's actual resolution.
        ''' </summary>
        Private Const TwipsPerPixel As Integer = 15
        Private mRows As Integer = 2
        Private mCols As Integer = 2
        Private mRow, mCol, mRowSel, mColSel As Integer
        Private mText(1, 1) As String
        Private mBack(1, 1) As Color
        Private mSize(1, 1) As Single
        Private mAlign(1, 1) As Short
        Private mWidth() As Integer = {64, 64}
        Private mHeight() As Integer = {16, 16}
        Private mLeft() As Integer = {0, 64}
        Private mTop() As Integer = {0, 16}
        Private mOcxState As System.Windows.Forms.AxHost.State

        Public Sub New()
            MyBase.New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
            AutoScroll = True
            mRow = 1 : mCol = 1 : mRowSel = 1 : mColSel = 1
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        ''' <summary>The ActiveX control's saved state; the stand-in keeps it only.</summary>
        Public Property OcxState() As System.Windows.Forms.AxHost.State
            Get
                OcxState = mOcxState
            End Get
            Set(ByVal Value As System.Windows.Forms.AxHost.State)
                mOcxState = Value
            End Set
        End Property

        Public Property Rows() As Integer
            Get
                Rows = mRows
            End Get
            Set(ByVal Value As Integer)
                Redimension(Value, mCols)
            End Set
        End Property

        Public Function get_Cols(ByVal number As Integer) As Integer
            get_Cols = mCols
        End Function

        ''' <summary>
        ''' The band number is ignored here, as it is in get_Cols and set_ColWidth, because this
        ''' stub has a single band; MSHFlexGrid keeps columns and column widths per band of a
        ''' hierarchical recordset.
        ''' </summary>
        Public Sub set_Cols(ByVal number As Integer, ByVal Value As Integer)
            Redimension(mRows, Value)
        End Sub

        Public Sub set_ColWidth(ByVal index As Integer, ByVal number As Integer, ByVal Value As Integer)
            mWidth(index) = Value \ TwipsPerPixel
            Relayout()
        End Sub

        Public Sub set_RowHeight(ByVal index As Integer, ByVal Value As Integer)
            mHeight(index) = Value \ TwipsPerPixel
            Relayout()
        End Sub

        ''' <summary>Current row; setting it makes the selection the current cell.</summary>
        Public Property Row() As Integer
            Get
                Row = mRow
            End Get
            Set(ByVal Value As Integer)
                CheckCell(Value, mCol)
                mRow = Value
                mRowSel = Value
                mColSel = mCol
            End Set
        End Property

        Public Property Col() As Integer
            Get
                Col = mCol
            End Get
            Set(ByVal Value As Integer)
                CheckCell(mRow, Value)
                mCol = Value
                mColSel = Value
                mRowSel = mRow
            End Set
        End Property

        ''' <summary>The row at the other end of the selection from Row.</summary>
        Public Property RowSel() As Integer
            Get
                RowSel = mRowSel
            End Get
            Set(ByVal Value As Integer)
                CheckCell(Value, mColSel)
                mRowSel = Value
                Invalidate()
            End Set
        End Property

        Public Property ColSel() As Integer
            Get
                ColSel = mColSel
            End Get
            Set(ByVal Value As Integer)
                CheckCell(mRowSel, Value)
                mColSel = Value
                Invalidate()
            End Set
        End Property

        ''' <summary>Text of the current cell.</summary>
        Public Overrides Property Text() As String
            Get
                Text = mText(mRow, mCol) & ""
            End Get
            Set(ByVal Value As String)
                mText(mRow, mCol) = Value
                InvalidateCell(mRow, mCol)
            End Set
        End Property

        ''' <summary>Back colour of the current cell; Color.Empty until one is set.</summary>
        Public Property CellBackColor() As Color
            Get
                CellBackColor = mBack(mRow, mCol)
            End Get
            Set(ByVal Value As Color)
                mBack(mRow, mCol) = Value
                InvalidateCell(mRow, mCol)
            End Set
        End Property

        Public Property CellFontSize() As Single
            Get
                CellFontSize = IIf(mSize(mRow, mCol) = 0, Font.SizeInPoints, mSize(mRow, mCol))
            End Get
            Set(ByVal Value As Single)
                mSize(mRow, mCol) = Value
                InvalidateCell(mRow, mCol)
            End Set
        End Property

        ''' <summary>As in the control: 0-2 left, 3-5 centre, 6-8 right; 9 (default) text left.</summary>
        Public Property CellAlignment() As Short
            Get
                CellAlignment = mAlign(mRow, mCol)
            End Get
            Set(ByVal Value As Short)
                mAlign(mRow, mCol) = Value
                InvalidateCell(mRow, mCol)
            End Set
        End Property

        Private Sub CheckCell(ByVal r As Integer, ByVal c As Integer)
            If r < 0 Or r >= mRows Or c < 0 Or c >= mCols Then Throw New ArgumentException("Subscript out of range")
        End Sub

        Private Sub Redimension(ByVal nRows As Integer, ByVal nCols As Integer)
            Dim t(nRows - 1, nCols - 1) As String
            Dim b(nRows - 1, nCols - 1) As Color
            Dim s(nRows - 1, nCols - 1) As Single
            Dim a(nRows - 1, nCols - 1) As Short
            Dim r, c As Integer
            For r = 0 To Math.Min(nRows, mRows) - 1
                For c = 0 To Math.Min(nCols, mCols) - 1
                    t(r, c) = mText(r, c) : b(r, c) = mBack(r, c) : s(r, c) = mSize(r, c) : a(r, c) = mAlign(r, c)
                Next
            Next
            mText = t : mBack = b : mSize = s : mAlign = a
            Dim oldCols As Integer = mCols
            Dim oldRows As Integer = mRows
            ReDim Preserve mWidth(nCols - 1)
            ReDim Preserve mHeight(nRows - 1)
            For c = oldCols To nCols - 1 : mWidth(c) = 64 : Next
            For r = oldRows To nRows - 1 : mHeight(r) = 16 : Next
            mRows = nRows : mCols = nCols
            mRow = Math.Min(mRow, nRows - 1) : mRowSel = Math.Min(mRowSel, nRows - 1)
            mCol = Math.Min(mCol, nCols - 1) : mColSel = Math.Min(mColSel, nCols - 1)
            Relayout()
        End Sub

        ' Keeps the offset of each column and row, and the scroll area, in step with the sizes.
        Private Sub Relayout()
            Dim w, h, i As Integer
            ReDim mLeft(mCols - 1)
            ReDim mTop(mRows - 1)
            For i = 0 To mCols - 1 : mLeft(i) = w : w = w + mWidth(i) : Next
            For i = 0 To mRows - 1 : mTop(i) = h : h = h + mHeight(i) : Next
            AutoScrollMinSize = New Size(w, h)
            Invalidate()
        End Sub

        ' Screen rectangle of a cell: the fixed row and column stay in place while the rest scrolls.
        Private Function CellRect(ByVal r As Integer, ByVal c As Integer) As Rectangle
            Dim x As Integer = mLeft(c)
            Dim y As Integer = mTop(r)
            If c > 0 Then x = x + AutoScrollPosition.X
            If r > 0 Then y = y + AutoScrollPosition.Y
            CellRect = New Rectangle(x, y, mWidth(c), mHeight(r))
        End Function

        Private Sub InvalidateCell(ByVal r As Integer, ByVal c As Integer)
            If Visible Then Invalidate(CellRect(r, c))
        End Sub

        Private Function IsSelected(ByVal r As Integer, ByVal c As Integer) As Boolean
            IsSelected = r >= Math.Min(mRow, mRowSel) And r <= Math.Max(mRow, mRowSel) And c >= Math.Min(mCol, mColSel) And c <= Math.Max(mCol, mColSel)
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim r, c As Integer
            ' scrolling cells first, then the fixed column, the fixed row and the corner over them
            For r = 1 To mRows - 1
                For c = 1 To mCols - 1
                    PaintCell(e.Graphics, e.ClipRectangle, r, c)
                Next
            Next
            For r = 1 To mRows - 1 : PaintCell(e.Graphics, e.ClipRectangle, r, 0) : Next
            For c = 1 To mCols - 1 : PaintCell(e.Graphics, e.ClipRectangle, 0, c) : Next
            PaintCell(e.Graphics, e.ClipRectangle, 0, 0)
        End Sub

        Private Sub PaintCell(ByVal g As Graphics, ByVal clip As Rectangle, ByVal r As Integer, ByVal c As Integer)
            Dim rc As Rectangle = CellRect(r, c)
            If rc.Width <= 0 Or rc.Height <= 0 Or Not rc.IntersectsWith(clip) Then Exit Sub
            Dim back As Color = mBack(r, c)
            If r = 0 Or c = 0 Then
                If back.IsEmpty Then back = SystemColors.Control
            ElseIf IsSelected(r, c) Then
                back = SystemColors.Highlight
            ElseIf back.IsEmpty Then
                back = BackColor
            End If
            Using br As New SolidBrush(back)
                g.FillRectangle(br, rc)
            End Using
            g.DrawRectangle(Pens.Gray, rc.X, rc.Y, rc.Width - 1, rc.Height - 1)
            If mText(r, c) = "" Then Exit Sub
            Dim sf As New StringFormat(StringFormatFlags.NoWrap)
            Select Case mAlign(r, c)
                Case 3, 4, 5 : sf.Alignment = StringAlignment.Center
                Case 6, 7, 8 : sf.Alignment = StringAlignment.Far
            End Select
            sf.LineAlignment = StringAlignment.Center
            Using f As New Font(Font.FontFamily, IIf(mSize(r, c) = 0, Font.SizeInPoints, mSize(r, c)))
                g.DrawString(mText(r, c), f, IIf(r > 0 And c > 0 And IsSelected(r, c), SystemBrushes.HighlightText, SystemBrushes.ControlText), rc, sf)
            End Using
        End Sub

        ' The cell under a point, kept off the fixed row and column as a click there picks the first cell.
        Private Function HitCell(ByVal p As Point) As Point
            Dim x, y, r, c As Integer
            x = p.X - AutoScrollPosition.X
            y = p.Y - AutoScrollPosition.Y
            c = 1
            Do While c < mCols - 1 AndAlso x >= mLeft(c + 1)
                c = c + 1
            Loop
            r = 1
            Do While r < mRows - 1 AndAlso y >= mTop(r + 1)
                r = r + 1
            Loop
            HitCell = New Point(c, r)
        End Function

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button <> MouseButtons.Left Or mRows < 2 Or mCols < 2 Then Exit Sub
            Focus()
            Dim h As Point = HitCell(e.Location)
            mRow = h.Y : mCol = h.X : mRowSel = h.Y : mColSel = h.X
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If e.Button <> MouseButtons.Left Or mRows < 2 Or mCols < 2 Then Exit Sub
            Dim h As Point = HitCell(e.Location)
            If h.Y <> mRowSel Or h.X <> mColSel Then
                mRowSel = h.Y : mColSel = h.X
                Invalidate()
            End If
        End Sub

    End Class

End Namespace
