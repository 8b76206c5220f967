Option Strict Off
Option Explicit On
Public Class frmWeb

    ''' <summary>
    ''' Holds the saved page settings read from the XML file, in the table "PageLines". Each row is
    ''' one file-selection line of a page, and its page-level fields are repeated on every row of
    ''' that page.
    ''' </summary>
    Dim ds_batch As New DataSet("FS_HTMLPages")
    ''' <summary>
    ''' Holds the table "Tmp_LV" shown in the grid: the selection lines of the page currently being
    ''' edited. It is rebuilt whenever the page name changes and only reaches ds_batch when the user
    ''' saves.
    ''' </summary>
    Dim ds_temp As DataSet = New DataSet()
    ''' <summary>
    ''' The settings file read on load and written by save and delete.
    ''' </summary>
    Dim XML_Web As String = RootDirectory & "\SetFiles\HtmlPages.xml"
    ''' <summary>
    ''' 1-based after LoadColors: slot i holds the colour of cmbColor item i-1, and slot 0 is left
    ''' empty.
    ''' </summary>
    Dim ColorArray() As String
    ''' <summary>
    ''' True while cmdSave_Click shortens the page name, so the grid is not reloaded meanwhile.
    ''' </summary>
    Dim SkipReload As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' LoadColors must run before SelectedIndex is set, because setting it fires
    ''' cmbListVal_SelectedIndexChanged, which calls LoadListVal, and that reads ColorArray. If the
    ''' XML holds no pages, the combo is empty, setting index 0 throws, and the Catch shows the
    ''' message.
    ''' </summary>
    Private Sub frmListValues_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ds_batch.ReadXml(XML_Web)
            If ds_batch.Tables("PageLines") Is Nothing Then
                Dim tblNew As DataTable = ds_batch.Tables.Add("PageLines")
                For Each colName As String In New String() {"Sequence", "Page_Name", "Page_Path", "Files_Pattern", "Files_Folder", "Links_Path", "Active_Page", "HtmlBackground", "HtmlTitle"}
                    tblNew.Columns.Add(colName, GetType(System.String))
                Next
            End If
            Me.CreateListOfValueTable()
            Me.LoadListCombo()
            LoadColors()
            cmbListVal.SelectedIndex = 0
            DataGrid1.PreferredColumnWidth = 1000
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Creates the grid's working table. AddRow and cmdSave_Click use its columns by position: 0
    ''' pattern, 1 folder, 2 links path.
    ''' </summary>
    Public Sub CreateListOfValueTable()
        Dim tbl As DataTable = New DataTable("Tmp_LV")
        Try
            ' Lookups in this table ignore case.
            tbl.CaseSensitive = False

            'Set PageLineID containts as an _autoincrement 

            Dim colPageID As New DataColumn( _
            "PageLineID", GetType(System.Int32))
            colPageID.AutoIncrement = True
            colPageID.AutoIncrementSeed = 1
            colPageID.AllowDBNull = False
            colPageID.Unique = True



            tbl.Columns.Add("Files_Pattern", GetType(System.String))
            tbl.Columns.Add("Files_Folder", GetType(System.String))
            tbl.Columns.Add("Links_Path", GetType(System.String))

            ds_temp.Tables.Add(tbl)

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try


    End Sub
    ''' <summary>
    ''' Copies every saved row whose page name matches the combo text into the form fields and the
    ''' grid table. PageLines columns are read by position: 0 sequence, 1 name, 2 page path, 3
    ''' pattern, 4 folder, 5 links path, 6 active, 7 background, 8 title. When no row matches, the
    ''' fields keep their previous values, so a newly typed page starts from the last page shown.
    ''' </summary>
    Public Sub LoadListVal()
        Dim p As DataTable
        Dim rowMulti As DataRow

        p = ds_temp.Tables("Tmp_LV")

        'Load Dataset form the combobox value selected 

        Dim tblMulti As DataTable = ds_batch.Tables("PageLines")
        rowMulti = tblMulti.NewRow
        Try
            For Each rowMulti In tblMulti.Rows
                ' With several rows for one page, the text boxes end up holding the last row's
                ' values, while the grid receives every row.
                If rowMulti(1) = cmbListVal.Text Then

                    txtPatern.Text = rowMulti(3)
                    txtFilesFolder.Text = rowMulti(4)
                    txtPath.Text = rowMulti(5)
                    AddRow(rowMulti(3), rowMulti(4), rowMulti(5))
                    txtPagePath.Text = rowMulti(2)
                    CheckActive.Checked = rowMulti(6)
                    txtSeq.Text = rowMulti(0)
                    txtBackground.Text = rowMulti(7)
                    txtHtmlTitle.Text = rowMulti(8)
                    ' Cleared first, so a background that is not in the palette leaves the colour
                    ' box blank.
                    cmbColor.Text = ""
                    Dim i As Integer
                    ' Shifts the 1-based array onto the 0-based combo. Example: background
                    ' "#FF9797" matches ColorArray(7), which selects item 6, "red_01".
                    For i = 1 To 18
                        If ColorArray(i) = rowMulti(7) Then
                            cmbColor.Text = cmbColor.Items(i - 1)
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try


    End Sub
    ''' <summary>
    ''' Adds one selection line to the grid table only. Nothing is written to disk until the save
    ''' button is pressed.
    ''' </summary>
    Public Sub AddRow(ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String)
        Dim p As DataTable
        Dim row As DataRow
        p = ds_temp.Tables("Tmp_LV")
        row = p.NewRow
        Try
            row("Files_Pattern") = Value1
            row("Files_Folder") = Value2
            row("Links_Path") = Value3
            p.Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a PageLines row from the three line values plus the page-level fields currently in
    ''' the form, so all rows saved for a page share the same name, path, active flag, sequence,
    ''' background and title.
    ''' </summary>
    Public Sub AddRowDS(ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String)
        Dim p As DataTable
        Dim row As DataRow
        p = ds_batch.Tables("PageLines")
        row = p.NewRow
        Try
            row("Page_Name") = cmbListVal.Text
            row("Page_Path") = txtPagePath.Text
            row("Files_Pattern") = Value1
            row("Files_Folder") = Value2
            row("Links_Path") = Value3
            row("Active_Page") = CheckActive.Checked
            row("Sequence") = txtSeq.Text
            row("HtmlBackground") = txtBackground.Text
            row("HtmlTitle") = txtHtmlTitle.Text

            p.Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the form, replaces the page's saved rows with the grid rows, writes the XML, then
    ''' rewrites the whole batch file from every page. Any failed check shows a message and leaves
    ''' both files as they were.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim tbl As DataTable
        Dim row As DataRow
        Dim rowMulti As DataRow
        Dim tblMulti As DataTable
        tbl = ds_temp.Tables("Tmp_LV")
        tblMulti = ds_batch.Tables("PageLines")
        Dim i, Seq, OldSeq As Integer
        row = tbl.NewRow
        rowMulti = tblMulti.NewRow
        Try
            Dim FileName As String = RootDirectory & "\Batch\Web_Files.bat"
            Dim Ave As String = "ffff"
            Dim objFile As New System.IO.FileInfo(Ave)
            Dim NewEmptyFolder As New IO.DirectoryInfo(Ave)
            Dim NewFolder As New IO.DirectoryInfo(Ave)
            ' IsNumeric accepts forms such as "1.5", which then reach the Sequence column as they
            ' stand.
            If IsNumeric(txtSeq.Text) = False Then
                MsgBox("Sequence must be Integer number")
                Return
            End If
            If Len(Trim(txtPagePath.Text)) > 0 Then

                NewEmptyFolder = New IO.DirectoryInfo(Trim(txtPagePath.Text))
                If NewEmptyFolder.Exists = False Then
                    MsgBox("HTML Page Path does not exist")
                    Exit Sub
                End If
            Else
                MsgBox("HTML Page Path does not exist")
                Exit Sub
            End If
            If Len(Trim(txtFilesFolder.Text)) > 0 Then

                NewEmptyFolder = New IO.DirectoryInfo(Trim(txtFilesFolder.Text))
                If NewEmptyFolder.Exists = False Then
                    MsgBox("Files Folder does not exist")
                    Exit Sub
                End If
            Else
                MsgBox("Files Folder does not exist")
                Exit Sub
            End If
            ' The links path needs more than three characters, so a bare drive root such as "C:\"
            ' (three characters) is refused.
            If Len(Trim(txtPath.Text)) > 3 Then

                NewFolder = New IO.DirectoryInfo(Trim(txtPath.Text))
                If NewFolder.Exists = False Then
                    MsgBox("Links Path does not exist")
                    Exit Sub
                End If
            Else
                MsgBox("Links Path does not exist")
                Exit Sub
            End If
            ' Drops one trailing backslash, e.g. "C:\Web\" becomes "C:\Web". This keeps the "\"
            ' joined in the batch line from doubling. The earlier checks guarantee the text is not
            ' empty.
            If Mid(txtPagePath.Text, Len(txtPagePath.Text), 1) = "\" Then
                txtPagePath.Text = Mid(txtPagePath.Text, 1, Len(txtPagePath.Text) - 1)
            End If
            If Mid(txtFilesFolder.Text, Len(txtFilesFolder.Text), 1) = "\" Then
                txtFilesFolder.Text = Mid(txtFilesFolder.Text, 1, Len(txtFilesFolder.Text) - 1)
            End If
            If Mid(txtPath.Text, Len(txtPath.Text), 1) = "\" Then
                txtPath.Text = Mid(txtPath.Text, 1, Len(txtPath.Text) - 1)
            End If
            ' Keeps only the text before the first dot, e.g. "Reports.html" becomes "Reports". The
            ' batch line adds ".html" itself.
            If InStr(1, cmbListVal.Text, ".") > 0 Then
                SkipReload = True
                cmbListVal.Text = Mid(cmbListVal.Text, 1, InStr(1, cmbListVal.Text, ".") - 1)
                SkipReload = False
            End If
            MsgBox("The batch Web_Files.bat has been updated")
            ' Removes the page's old rows before the grid rows are added back, so a save replaces
            ' the page instead of duplicating it.
            DeleteInfo()
            For Each row In tbl.Rows
                AddRowDS(row(0), row(1), row(2))
            Next
            ds_batch.AcceptChanges()
            ds_batch.WriteXml(XML_Web)
            Dim NewItem As Boolean = False
            ' The flag turns True when the name is already listed, and the name is added only when
            ' it was not found.
            For i = 0 To cmbListVal.Items.Count - 1
                If cmbListVal.Items(i) = cmbListVal.Text Then
                    NewItem = True

                End If
            Next

            If NewItem = False Then
                cmbListVal.Items.Add(cmbListVal.Text)

            End If

            ' Counts all rows. This gives an upper bound on the number of distinct sequences, so
            ' the loop below runs enough passes.
            Dim max As Integer = 0
            For Each rowMulti In tblMulti.Rows

                max = max + 1
            Next
            FileOpen(5, FileName, OpenMode.Output)
            PrintLine(5, "REM ZenneNor - Web Batch: Web_Files.bat")

            Dim OldOL As String = ""
            Dim OldSeqNoWeb As Integer = -32000
            ' Walks the rows in ascending Sequence order. Each pass picks the smallest sequence
            ' above the one picked last, with 32000 as the "none left" value. Example: sequences
            ' 2, 1, 1 give pass 1 = 1, pass 2 = 2, and pass 3 finds nothing and writes nothing.
            For Seq = 1 To max
                OldSeq = 32000

                For Each rowMulti In tblMulti.Rows
                    If CInt(rowMulti(0)) > OldSeqNoWeb And CInt(rowMulti(0)) < OldSeq Then
                        OldSeq = CInt(rowMulti(0))

                    End If
                Next
                For Each rowMulti In tblMulti.Rows
                    If CInt(rowMulti(0)) = OldSeq And OldSeq < 32000 Then
                        ' A line is written only when the row's page name differs from the row
                        ' just before it in table order. Because save adds a page's rows together,
                        ' each page yields one line however many selection lines it has.
                        If OldOL <> rowMulti(1) Then
                            ' Inactive pages are still written, but behind REM, so the batch skips
                            ' them.
                            If rowMulti(6) = "True" Then
                                Print(5, "CALL ")
                            Else
                                Print(5, "REM CALL ")
                            End If
                            ' Writes the tool path, the page name, and the page path joined with
                            ' the name plus ".html", each in quotes so paths with spaces survive.
                            PrintLine(5, """" & RootDirectory & "\bin\FS_FilesList.exe" & """ """ & rowMulti(1) & """ """ & rowMulti(2) & "\" & rowMulti(1) & ".html""")
                        End If

                    End If
                    ' Updated for every row, matching or not, and carried across passes.
                    OldOL = rowMulti(1)
                Next
                OldSeqNoWeb = OldSeq
            Next
            FileClose(5)
        Catch ex As Exception
            FileClose(5)
            MsgBox(ex.ToString)
        End Try

        Try

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Removes every saved row whose page name equals the combo text.
    ''' </summary>
    Public Sub DeleteInfo()

        Dim p As DataTable
        p = ds_batch.Tables("PageLines")
        Try
            'Delete old info
            Dim i As Integer
            ' Runs backwards so that removing a row does not shift the indexes still to be
            ' visited.
            For i = p.Rows.Count - 1 To 0 Step -1
                If p.Rows(i)(1) = cmbListVal.Text Then

                    p.Rows(i).Delete()
                End If

            Next
            ' Commits the deletions, so the rows are gone before new rows are added or the XML is
            ' written.
            ds_batch.AcceptChanges()

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Empties the grid table, again backwards, with the deletions committed.
    ''' </summary>
    Public Sub DeleteInfoTemp()

        Dim p As DataTable
        p = ds_temp.Tables("Tmp_LV")
        Try
            'Delete old info
            Dim i As Integer
            For i = p.Rows.Count - 1 To 0 Step -1
                p.Rows(i).Delete()
            Next
            ds_temp.AcceptChanges()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Try
            Dim answer As MsgBoxResult = MsgBoxResult.No
            answer = MsgBox("Do you want to delete the batch " & cmbListVal.Text & " ?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical)
            If answer = MsgBoxResult.No Then
                Return
            End If
            DeleteInfo()
            DeleteInfoTemp()
            ' The combo is cleared before LoadListCombo because LoadListCombo only adds items.
            cmbListVal.Items.Clear()
            Me.LoadListCombo()
            DeleteInfo()
            DeleteInfoTemp()
            cmbListVal.Items.Clear()
            Me.LoadListCombo()
            cmbListVal.Text = ""
            ds_batch.AcceptChanges()
            ds_batch.WriteXml(XML_Web)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the page combo with each distinct, non-empty page name in PageLines, in first-seen
    ''' order. NewCmb starts with the unused slot 0, so the names begin at index 1.
    ''' </summary>
    Public Sub LoadListCombo()
        Dim FoundAlready As Boolean
        Dim b As Integer
        Dim i As Integer
        Dim p As DataTable
        Dim NewCmb(0) As String
        p = ds_batch.Tables("PageLines")
        Try
            For i = 0 To p.Rows.Count - 1
                FoundAlready = False
                ' When the name is new, this loop ends with b one past the old upper bound, which
                ' after the ReDim below is the new last slot. Example: on the first row the loop
                ' does not run, b is 1, and NewCmb(1) receives the name.
                For b = 1 To UBound(NewCmb)
                    If p.Rows(i)(1) = NewCmb(b) Then
                        FoundAlready = True
                    End If
                Next
                If FoundAlready = False And p.Rows(i)(1) <> "" Then
                    ReDim Preserve NewCmb(UBound(NewCmb) + 1)
                    NewCmb(UBound(NewCmb)) = p.Rows(i)(1)
                    cmbListVal.Items.Add(NewCmb(b))
                    ' These fields are overwritten for each new name, so they end up holding the
                    ' last page's values until a page is selected.
                    txtPagePath.Text = p.Rows(i)(2)
                    CheckActive.Checked = p.Rows(i)(6)
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the grid table before LoadListVal refills it, so lines from the previous page do not
    ''' remain.
    ''' </summary>
    Private Sub cmbListVal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbListVal.SelectedIndexChanged
        If SkipReload Then Return
        Try
            Me.DeleteInfoTemp()
            Me.LoadListVal()
            DataGrid1.DataSource = ds_temp
            DataGrid1.DataMember = "Tmp_LV"
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Also fires on every keystroke, reloading the grid each time. The name trimming in
    ''' cmdSave_Click does not reload it.
    ''' </summary>
    Private Sub cmbListVal_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbListVal.TextChanged
        If SkipReload Then Return
        Try
            Me.DeleteInfoTemp()
            Me.LoadListVal()
            DataGrid1.DataSource = ds_temp
            DataGrid1.DataMember = "Tmp_LV"
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Empties the in-memory pages. Edits that were not saved or deleted are lost, because only
    ''' those buttons write the XML.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        ds_batch.Clear()
    End Sub

    Private Sub cmdAddLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddLine.Click
        Dim tbl As DataTable
        tbl = ds_temp.Tables("Tmp_LV")
        Dim tblMulti As DataTable
        tblMulti = ds_batch.Tables("PageLines")
        Dim rowMulti As DataRow
        rowMulti = tblMulti.NewRow
        Try
            AddRow(Trim(txtPatern.Text), Trim(txtFilesFolder.Text), Trim(txtPath.Text))
            DataGrid1.Refresh()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Index 0 ("gray_01") reads ColorArray(1). The hex value placed in the text box is what gets
    ''' saved as the background.
    ''' </summary>
    Private Sub cmbColor_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbColor.SelectedIndexChanged
        txtBackground.Text = ColorArray(cmbColor.SelectedIndex + 1)
    End Sub
    ''' <summary>
    ''' The order here must match the item list of cmbColor: three shades per colour group, in the
    ''' same sequence.
    ''' </summary>
    Private Sub LoadColors()
        ReDim ColorArray(18)
        'Gray
        ColorArray(1) = "#EAEBEC"
        ColorArray(2) = "#E0E1E2"
        ColorArray(3) = "#CECFD0"
        'Brown
        ColorArray(4) = "#F2E6CE"
        ColorArray(5) = "#EEDFBF"
        ColorArray(6) = "#E7D1A5"
        'Red 
        ColorArray(7) = "#FF9797"
        ColorArray(8) = "#FF5E5E"
        ColorArray(9) = "#FF4F4F"
        'Yellow
        ColorArray(10) = "#FFFFD7"
        ColorArray(11) = "#FFFF8A"
        ColorArray(12) = "#FFFF2F"
        'Green
        ColorArray(13) = "#C6FFC6"
        ColorArray(14) = "#9BFF9B"
        ColorArray(15) = "#53FF53"
        'Blue
        ColorArray(16) = "#A8FFFF"
        ColorArray(17) = "#B3C5F4"
        ColorArray(18) = "#94ADEF"
    End Sub
End Class
