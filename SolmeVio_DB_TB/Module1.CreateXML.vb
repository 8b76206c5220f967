Partial Module Module1

    ''' <summary>
    ''' Reads the printout line by line through a sliding window of rows, recognises header, detail
    ''' and footer pivot rows, and writes the report XML to a temporary file that is then copied to
    ''' the output folder. It takes no parameters and works on configuration, paths and arrays held
    ''' outside this method.
    ''' </summary>
    Sub CreateXML()

        ' ExitLst is the "no swap happened" flag shared by the three bubble sorts below; each pass
        ' sets it to True, any swap clears it, and a pass without swaps ends the sort.
        Dim ExitLst As Boolean

        ' FooterRefRows keeps the largest RefRows of any FooterRef entry and FooterNonZero the
        ' smallest. Because both start at zero, FooterRefRows is never negative and FooterNonZero
        ' never positive, so together they bound how far below and above a footer pivot row footer
        ' fields may sit.
        Dim FooterRefRows, FooterNonZero As Short
        FooterRefRows = 0
        FooterNonZero = 0

        ' Same role for headers: largest and smallest row offset, each capped at zero on its side,
        ' relative to the header pivot row. HeaderPivot entries contribute to them as well as
        ' HeaderRef entries, and a negative DetailRowRef lowers HeadRefNonZero too.
        Dim HeadRefRows, HeadRefNonZero As Short
        Dim HeaderPivotStatus, DetailPivotStatus, FooterStatus, DetailLabels As Boolean
        HeadRefRows = 0
        HeadRefNonZero = 0
        ' Largest positive offset used by DetailPivot or DetailRowRef entries, i.e. how many rows
        ' below a detail row values may be read.
        Dim DstLstRefRows As Short = 0

        Dim i, j As Short

        ' Each collection keeps index 0 unused and appends from index 1, so UBound is the entry
        ' count and every loop below starts at 1.
        Dim DelSelection(0) As SelSt
        Dim FootRef(0) As SelSt
        Dim HeadRef(0) As SelSt
        Dim DtlLstCols(0) As SelSt
        Dim DtlCols(0) As SelSt
        Dim HeadPiv(0) As SelSt
        HeaderPivotStatus = False
        DetailPivotStatus = False
        FooterStatus = False
        DetailLabels = False
        Dim HeadPivRow As Boolean

        Dim RowSeparator As String
        ' Fifty spaces appended to detail and footer rows before their length checks and Mid, so
        ' fields just past the padded line still pass the check.
        RowSeparator = Space(50)

        ' Count header and footer pivot rows processed.
        Dim NoHd, NoFh As Long

        NoHd = 0
        NoFh = 0
        Dim DetailRowRefOK As Boolean
        DetailRowRefOK = False
        Dim SubReportOpened As Boolean = False

        Dim DetailOnly As Boolean
        Dim PrintOnlyTheseLines() As SelSt
        Dim P As Integer

        Dim DetailValues() As String
        Dim FooterValues() As String
        Dim HeadValues() As String
        Dim DtlValues() As String
        Dim DetLabelsValues() As String
        Dim PrintOnlyTheseLinesWithoutBlankColumn() As String

        Dim LineRead As String
        Dim IsDelSelectionRec As Boolean
        Dim TempArray As SelSt
        Dim TempArrayVr As String
        Dim Title_Report As SelSt
        Dim HeaderPivotRow, FooterPivotRow, ColumnsLabelsRow As SelSt

        Dim HeaderRowRefOK As Boolean


        Dim TotalSelRows As Long


        Dim ChkVal, ChkVal1 As Boolean
        ' Sorts the configured selections into per-role collections by SelType; a SelType matching
        ' none of the tested strings is ignored. Single-entry roles (HeaderPivot, FooterPivot,
        ' ColumnsLabels, Title) keep only the last entry of their type.
        For i = 1 To UBound(ST)

            'DETAIL PIVOT ROWS
            If ST(i).SelType = "DetailPivot" Then

                ' All DetailPivot entries are conditions on the same line; without a value list
                ' every one must match for a row to count as a detail row.
                ReDim Preserve HeadPiv(UBound(HeadPiv) + 1)
                HeadPiv(UBound(HeadPiv)) = ST(i)
                DetailPivotStatus = True
                ' ListOfValues is reset, and filled by CreateListOfValues when it has a ListName,
                ' only for the first DetailPivot entry, so a later entry keeps that list.
                If UBound(HeadPiv) = 1 Then ReDim ListOfValues(0)
                If ST(i).ListName <> "" And UBound(HeadPiv) = 1 Then
                    CreateListOfValues(ST(i).ListName)
                End If

                If ST(i).RefRows > DstLstRefRows Then
                    DstLstRefRows = ST(i).RefRows
                End If

            End If

            'DETAIL REF ROWS
            If ST(i).SelType = "DetailRowRef" Then

                If ST(i).RefRows > DstLstRefRows Then
                    DstLstRefRows = ST(i).RefRows
                End If
                If ST(i).RefRows < HeadRefNonZero Then
                    HeadRefNonZero = ST(i).RefRows
                End If

                ReDim Preserve DtlLstCols(UBound(DtlLstCols) + 1)
                DtlLstCols(UBound(DtlLstCols)) = ST(i)

            End If


            'HEADER PIVOT ROWS
            If ST(i).SelType = "HeaderPivot" Then

                HeaderPivotRow = ST(i)

                HeaderPivotStatus = True

                ' HeaderPivot entries count toward the header offset range although they are not
                ' added to HeadRef.
                If ST(i).RefRows > HeadRefRows Then
                    HeadRefRows = ST(i).RefRows
                End If

                If ST(i).RefRows < HeadRefNonZero Then
                    HeadRefNonZero = ST(i).RefRows
                End If

            End If

            'HEADER REF ROWS
            If ST(i).SelType = "HeaderRef" Then

                If ST(i).RefRows > HeadRefRows Then
                    HeadRefRows = ST(i).RefRows
                End If

                If ST(i).RefRows < HeadRefNonZero Then
                    HeadRefNonZero = ST(i).RefRows
                End If

                ReDim Preserve HeadRef(UBound(HeadRef) + 1)
                HeadRef(UBound(HeadRef)) = ST(i)

            End If


            'FOOTER PIVOT ROW
            If ST(i).SelType = "FooterPivot" Then

                ' The footer pivot does not change FooterRefRows or FooterNonZero; only FooterRef
                ' entries do.
                FooterPivotRow = ST(i)

                FooterStatus = True

            End If


            'FOOTER REF ROWS
            If ST(i).SelType = "FooterRef" Then

                If ST(i).RefRows > FooterRefRows Then
                    FooterRefRows = ST(i).RefRows
                End If

                If ST(i).RefRows < FooterNonZero Then
                    FooterNonZero = ST(i).RefRows
                End If

                ReDim Preserve FootRef(UBound(FootRef) + 1)
                FootRef(UBound(FootRef)) = ST(i)

            End If

            'COLUMNS LABELS
            If ST(i).SelType = "ColumnsLabels" Then

                ColumnsLabelsRow = ST(i)

                DetailLabels = True

            End If

            'TITLE
            If ST(i).SelType = "Title" Then

                Title_Report = ST(i)

            End If

            'DETAIL COLUMN WITHOUT DETAIL ROW LABEL
            If ST(i).SelType = "DetailColumn" Then

                ReDim Preserve DtlCols(UBound(DtlCols) + 1)
                DtlCols(UBound(DtlCols)) = ST(i)

            End If

            'DELETED ROW SELECTION
            If ST(i).SelType = "DelSelectedRow" Then

                ReDim Preserve DelSelection(UBound(DelSelection) + 1)
                DelSelection(UBound(DelSelection)) = ST(i)

            End If

        Next i

        'SORT HeadRef ROWSTATUS
        ExitLst = False
        ' Bubble sort on OrdNbr so heading fields are written in configured order. Example: OrdNbr
        ' 3,1,2 becomes 1,3,2 then 1,2,3 in the first pass; the second pass makes no swap and ends
        ' the loop.
        Do While Not ExitLst
            ExitLst = True
            For i = 1 To UBound(HeadRef) - 1
                If HeadRef(i).OrdNbr > HeadRef(i + 1).OrdNbr Then
                    TempArray = HeadRef(i + 1)
                    HeadRef(i + 1) = HeadRef(i)
                    HeadRef(i) = TempArray
                    ExitLst = False
                End If
            Next i

        Loop

        'SORT FootRef ROWSTATUS
        ExitLst = False
        ' Same sort for footer fields.
        Do While Not ExitLst
            ExitLst = True
            For i = 1 To UBound(FootRef) - 1
                If FootRef(i).OrdNbr > FootRef(i + 1).OrdNbr Then
                    TempArray = FootRef(i + 1)
                    FootRef(i + 1) = FootRef(i)
                    FootRef(i) = TempArray
                    ExitLst = False
                End If
            Next i

        Loop

        'REDIMENTION OF ArraysOfValues -  Header
        ReDim HeadValues(UBound(HeadRef))
        ' These arrays run parallel to the selection arrays: HeadValues(j) holds the text cut for
        ' HeadRef(j), FooterValues(j) for FootRef(j), and so on; index 0 unused.
        ReDim DtlValues(UBound(DtlLstCols))
        ReDim FooterValues(UBound(FootRef))
        ReDim DetLabelsValues(UBound(DtlCols))

        'REDIMENTION OF VariableArry -  Detail
        TotalSelRows = UBound(HeadRef) + UBound(DtlCols) + UBound(DtlLstCols) + UBound(FootRef)
        ReDim DetailValues(TotalSelRows)

        'OPEN FILE
        FileOpen(3, filex, OpenMode.Input)

        ' The XML is written to a temporary file under InputFiles whose name includes RndVal, and
        ' is copied to the FSOutput name with FileExtend only after it is complete.
        XMLFileOutput = RootDirectory + "\InputFiles\" & CleanFileName(Title_Report.SelText & " " & Title_Report.selLabel) & RndVal & ".xml"

        XMLFileOutput_Fin = FSOutput + "\" & CleanFileName(Title_Report.SelText & " " & Title_Report.selLabel) & FileExtend & ".xml"
        DataSetOutput_Fin = FSOutput + "\DataSet_" & CleanFileName(Title_Report.SelText & " " & Title_Report.selLabel) & FileExtend & ".xml"


        ' Channel 3 is the printout being read and channel 5 the XML being written; both stay open
        ' for the whole analysis loop.
        FileOpen(5, XMLFileOutput, OpenMode.Output)
        Try

        Dim LastHeadRowNum, DetailStartRow As Short
        Dim DrainRows As Short = 0
        Dim DatasetDetailNbrRow, ListofRowsIsBlank, DetailOK As Boolean

        DatasetDetailNbrRow = False
        ListofRowsIsBlank = True
        DetailOK = False

        ' LastHeadRowNum starts at zero and becomes the widest row span any reference needs:
        ' header span, detail look-ahead or footer span. Example: HeadRef offsets −2 and +3 give 3
        ' − (−2) = 5; with DstLstRefRows 4 and no footer refs the span stays 5.
        If HeadRefRows - HeadRefNonZero > LastHeadRowNum Then
            LastHeadRowNum = (HeadRefRows - HeadRefNonZero)
        End If

        If DstLstRefRows > LastHeadRowNum Then
            LastHeadRowNum = DstLstRefRows
        End If


        If FooterRefRows - FooterNonZero > LastHeadRowNum Then
            LastHeadRowNum = FooterRefRows - FooterNonZero
        End If

        ' DetailStartRow is the window slot where a row is judged as a pivot, placed so the most
        ' negative header or footer offset still lands on slot 2. Example: HeadRefNonZero −2 and
        ' FooterNonZero 0 give 2 − (−2) = 4, so offset −2 reads slot 2.
        If HeadRefNonZero < FooterNonZero Then
            DetailStartRow = 2 - HeadRefNonZero
        Else
            DetailStartRow = 2 - FooterNonZero
        End If

        ' The encoding attribute is written only when the Encoding setting is non-empty; otherwise
        ' the declaration omits it.
        If GetFSISetting("Encoding") <> "" Then
            PrintLine(5, "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & GetFSISetting("Encoding") & Chr(34) & " standalone=" & Chr(34) & "yes" & Chr(34) & "?>")
        Else
            PrintLine(5, "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " standalone=" & Chr(34) & "yes" & Chr(34) & "?>")
        End If

        ' filetype adds an optional DOCTYPE or stylesheet instruction, both naming files after the
        ' cleaned report title, the stylesheet in a relative XSLT folder.
        If filetype = "XMLDTD" Then
            PrintLine(5, "<!DOCTYPE report SYSTEM " & Chr(34) & CleanFileName(Title_Report.SelText & " " & Title_Report.selLabel) & ".dtd" & Chr(34) & ">")
        End If

        If filetype = "XMLXSL" Then
            PrintLine(5, "<?xml-stylesheet type=" & Chr(34) & "text/xsl" & Chr(34) & " href=" & Chr(34) & ".\XSLT\" & CleanFileName(Title_Report.SelText & " " & Title_Report.selLabel) & ".xslt" & Chr(34) & "?>")
        End If
        PrintLine(5, "<report>")


        ' Twenty extra slots leave room between DetailStartRow and the newest line. Example: span
        ' 5 gives 25 slots.
        LastHeadRowNum = LastHeadRowNum + 20

        ' Pro is a sliding window: Pro(1, k) holds the row type found for a line and Pro(2, k) its
        ' padded text. New lines enter at slot LastHeadRowNum and move down one slot per kept
        ' line, so slot DetailStartRow holds a line read LastHeadRowNum − DetailStartRow kept
        ' lines earlier; with 25 and 4 that is 21 lines of look-ahead.
        ReDim Pro(2, LastHeadRowNum)


        'ANALYSE
        Do
            If EOF(3) Then
                LineRead = ""
                DrainRows = DrainRows + 1
            Else
                LineRead = LineInput(3)
            End If
            ' A leading form feed would shift every column by one, so form feeds at either end are
            ' removed. The 150 trailing spaces make Mid return spaces for short lines: a
            ' 40-character line read at column 60 for 10 characters yields 10 spaces.
            If Right(LineRead, 1) = Chr(12) Then LineRead = Mid(LineRead, 1, Len(LineRead) - 1)
            If Left(LineRead, 1) = Chr(12) Then LineRead = Mid(LineRead, 2)
            LineRead = LineRead & Space(150)
            IsDelSelectionRec = False
            ' A line matching any DelSelectedRow entry exactly (untrimmed, at its column) is
            ' dropped before it enters the window, so it gets no row type and does not move the
            ' window.
            If UBound(DelSelection) >= 1 Then
                For i = 1 To UBound(DelSelection)
                    If Mid(LineRead, DelSelection(i).SelCol, DelSelection(i).SelLen) = DelSelection(i).SelText And DelSelection(i).SelType = "DelSelectedRow" Then
                        IsDelSelectionRec = True
                    End If
                Next
            End If

            If IsDelSelectionRec = False Then

                ' Clears the new slot's type; its text is set after classification.
                Pro(1, LastHeadRowNum) = "" : Pro(2, LastHeadRowNum) = ""
                'DETAIL PIVOT ROW

                If DetailPivotStatus Then
                    ' Without a value list every DetailPivot entry must match exactly, with "."
                    ' and "/" standing for the configured decimal and date separators. With a
                    ' list, only the first entry's column is compared, trimmed and
                    ' case-insensitive, against each list value.
                    If UBound(ListOfValues) = 0 Then
                        ChkVal = True
                        For i = 1 To UBound(HeadPiv)
                            TempArrayVr = HeadPiv(i).SelText
                            If TempArrayVr = "." Then
                                TempArrayVr = GetFSISetting("DecimalSep")
                            End If
                            If TempArrayVr = "/" Then
                                TempArrayVr = GetFSISetting("DateSep")
                            End If
                            If Mid(LineRead, HeadPiv(i).SelCol, HeadPiv(i).SelLen) <> TempArrayVr Then
                                ChkVal = False
                            End If
                        Next i
                        If ChkVal Then
                            Pro(1, LastHeadRowNum) = HeadPiv(1).SelType
                        End If

                    Else
                        For i = 1 To UBound(ListOfValues)
                            If UCase(Trim(Mid(LineRead, HeadPiv(1).SelCol, HeadPiv(1).SelLen))) = UCase(Trim(ListOfValues(i))) Then
                                Pro(1, LastHeadRowNum) = HeadPiv(1).SelType
                            End If
                        Next
                    End If
                End If

                'HEADER PIVOT ROW
                If HeaderPivotStatus Then
                    ' Row-type checks run in order detail, header, footer, labels and blank, and
                    ' each later match overwrites an earlier one. A line matching several markers
                    ' keeps the last, and an all-space line is always "Blank Row".
                    If Trim(Mid(LineRead, HeaderPivotRow.SelCol, HeaderPivotRow.SelLen)) = Trim(HeaderPivotRow.SelText) Then
                        Pro(1, LastHeadRowNum) = HeaderPivotRow.SelType
                    End If
                End If


                'FOOTER PIVOT ROW
                If FooterStatus Then
                    If Trim(Mid(LineRead, FooterPivotRow.SelCol, FooterPivotRow.SelLen)) = Trim(FooterPivotRow.SelText) Then
                        Pro(1, LastHeadRowNum) = FooterPivotRow.SelType
                    End If
                End If

                'COLUMNS LABELS ROW
                If DetailLabels Then
                    If Trim(Mid(LineRead, ColumnsLabelsRow.SelCol, ColumnsLabelsRow.SelLen)) = Trim(ColumnsLabelsRow.SelText) Then
                        Pro(1, LastHeadRowNum) = ColumnsLabelsRow.SelType
                    End If
                End If

                If Len(Trim(LineRead)) = 0 Then Pro(1, LastHeadRowNum) = "Blank Row"

                Pro(2, LastHeadRowNum) = LineRead

                '---------------------------------------------
                'START OF DATA PART OF XML OUTPUT FILE CREATION
                '---------------------------------------------
                If UBound(HeadRef) = 0 And ListofRowsIsBlank Then
                    ' DetailOnly marks a report without HeadRef fields. It can only be set before
                    ' the first detail-only subreport is written, because that write clears
                    ' ListofRowsIsBlank.
                    DetailOnly = True
                End If

                ' Header fields are collected when the line in slot DetailStartRow is a header
                ' pivot; each comes from the row RefRows away. HeadValues(j) is reset first, so a
                ' rejected field is written empty.
                If Pro(1, DetailStartRow) = "HeaderPivot" And UBound(HeadRef) >= 1 Then
                    NoHd = NoHd + 1

                    'HEADER REF VALUE
                    For j = 1 To UBound(HeadRef)
                        HeadValues(j) = ""
                        HeaderRowRefOK = True

                        ' ArrayRowStatus gets the slot range between the pivot and the referenced
                        ' row, lower slot first, for either sign of RefRows.
                        If HeadRef(j).RefRows > 0 Then
                            HeaderRowRefOK = ArrayRowStatus(DetailStartRow, DetailStartRow + HeadRef(j).RefRows, "HeaderPivot")
                        Else
                            HeaderRowRefOK = ArrayRowStatus(DetailStartRow + HeadRef(j).RefRows, DetailStartRow, "HeaderPivot")
                        End If

                        ' The referenced line must hold the whole field, whose last character is
                        ' at SelCol + SelLen − 1; column 10 with length 5 needs at least 14
                        ' characters.
                        If HeaderRowRefOK And (Len(Pro(2, DetailStartRow + HeadRef(j).RefRows)) >= HeadRef(j).SelCol + HeadRef(j).SelLen - 1) Then

                            ChkVal1 = True
                            ' For a downward reference, the field is rejected if any row from the
                            ' pivot down to it is a column-labels or detail row. For a negative
                            ' RefRows this loop runs zero times.
                            For P = DetailStartRow To DetailStartRow + HeadRef(j).RefRows
                                If Pro(1, P) = "ColumnsLabels" Or Pro(1, P) = "DetailPivot" Then ChkVal1 = False
                            Next P

                            If ChkVal1 Then HeadValues(j) = Mid(Pro(2, DetailStartRow + HeadRef(j).RefRows), HeadRef(j).SelCol, HeadRef(j).SelLen)
                        End If

                    Next j
                    ' The heading stays pending until the next detail row writes it; another
                    ' header pivot before then overwrites the values, and that earlier heading is
                    ' never written.
                    HeadPivRow = True

                End If

                ' DetailColumn fields are cut from the detail line itself, DetailRowRef fields
                ' from rows RefRows below it.
                If Pro(1, DetailStartRow) = "DetailPivot" Then

                    'DETAIL COLUMN VALUE
                    If UBound(DtlCols) >= 1 Then
                        For j = 1 To UBound(DtlCols)
                            ' DetLabelsValues(j) is not cleared, so when the line is too short the
                            ' previous detail row's value is written again.
                            If Len(Pro(2, DetailStartRow)) >= (DtlCols(j).SelCol + DtlCols(j).SelLen) - 1 Then
                                DetLabelsValues(j) = Mid(Pro(2, DetailStartRow), DtlCols(j).SelCol, DtlCols(j).SelLen)
                            End If
                        Next j
                    End If

                    'DETAIL LAST COLUMN VALUE
                    If UBound(DtlLstCols) >= 1 Then
                        For j = 1 To UBound(DtlLstCols)
                            ChkVal1 = True
                            DtlValues(j) = ""

                            ' ArrayRowStatus covers the rows below the detail line down to the
                            ' referenced one; offset zero reads the detail line without that
                            ' check.
                            If DtlLstCols(j).RefRows > 0 Then
                                ChkVal1 = ArrayRowStatus(DetailStartRow + 1, DetailStartRow + DtlLstCols(j).RefRows, "XX")
                            End If

                            If ChkVal1 And (Len(Pro(2, DetailStartRow + DtlLstCols(j).RefRows) & RowSeparator) >= (DtlLstCols(j).SelCol + DtlLstCols(j).SelLen) - 1) Then
                                ' A referenced line whose first 15 characters contain ".p" or
                                ' "Page:" gives an empty value.
                                If InStr(Mid(Pro(2, DetailStartRow + DtlLstCols(j).RefRows) & RowSeparator, 1, 15), ".p") = 0 And InStr(Mid(Pro(2, DetailStartRow + DtlLstCols(j).RefRows) & RowSeparator, 1, 15), "Page:") = 0 Then
                                    DtlValues(j) = Mid(Pro(2, DetailStartRow + DtlLstCols(j).RefRows) & RowSeparator, DtlLstCols(j).SelCol, DtlLstCols(j).SelLen)
                                End If
                            End If
                        Next
                    End If

                    ' Detail columns and row-ref fields are merged into one list, DtlCols first,
                    ' with values in a parallel array. The sort swaps both arrays together,
                    ' keeping each value beside its label.
                    ReDim PrintOnlyTheseLines(UBound(DtlCols) + UBound(DtlLstCols))
                    ReDim PrintOnlyTheseLinesWithoutBlankColumn(UBound(DtlCols) + UBound(DtlLstCols))

                    For i = 1 To UBound(DtlCols)
                        PrintOnlyTheseLines(i) = DtlCols(i)
                        PrintOnlyTheseLinesWithoutBlankColumn(i) = DetLabelsValues(i)
                    Next

                    For i = 1 To UBound(DtlLstCols)
                        PrintOnlyTheseLines(i + UBound(DtlCols)) = DtlLstCols(i)
                        PrintOnlyTheseLinesWithoutBlankColumn(i + UBound(DtlCols)) = DtlValues(i)
                    Next

                    ExitLst = False
                    Do While Not ExitLst
                        ExitLst = True
                        For i = 1 To UBound(PrintOnlyTheseLines) - 1
                            If PrintOnlyTheseLines(i).OrdNbr > PrintOnlyTheseLines(i + 1).OrdNbr Then
                                TempArray = PrintOnlyTheseLines(i + 1)
                                PrintOnlyTheseLines(i + 1) = PrintOnlyTheseLines(i)
                                PrintOnlyTheseLines(i) = TempArray

                                TempArrayVr = PrintOnlyTheseLinesWithoutBlankColumn(i + 1)
                                PrintOnlyTheseLinesWithoutBlankColumn(i + 1) = PrintOnlyTheseLinesWithoutBlankColumn(i)
                                PrintOnlyTheseLinesWithoutBlankColumn(i) = TempArrayVr
                                ExitLst = False
                            End If
                        Next i
                    Loop

                    ' A detail-only report opens a single subreport with detail labels on its
                    ' first detail row; later rows add only detail_values, and SubReportOpened
                    ' makes sure it is closed after the loop.
                    If DetailOnly Then
                        If DatasetDetailNbrRow Then
                            PrintLine(5, Space(5) + "</subreport>")
                            DatasetDetailNbrRow = True
                        End If
                        PrintLine(5, Space(5) + "<subreport>")
                        SubReportOpened = True
                        ListofRowsIsBlank = False
                        PrintLine(5, Space(10) + "<detail_labels>")
                        For j = 1 To UBound(PrintOnlyTheseLines) ' DETAIL LABELS
                            PrintLine(5, Space(15) + "<" + BlankOff(PrintOnlyTheseLines(j).selLabel) + "_Lbl>" + CleanChar(PrintOnlyTheseLines(j).selLabel) + "</" + BlankOff(PrintOnlyTheseLines(j).selLabel) + "_Lbl>")
                        Next j
                        PrintLine(5, Space(10) + "</detail_labels>")
                        DetailOnly = False
                    End If

                    ' A pending heading closes the previous heading subreport, opens a new one
                    ' with heading label/value pairs and detail labels, and sets DetailOK so one
                    ' footer block may follow.
                    If HeadPivRow Then


                        If DatasetDetailNbrRow Then
                            PrintLine(5, Space(5) + "</subreport>")
                        End If


                        ' Records that a heading subreport is open, so the next heading closes it
                        ' first.
                        DatasetDetailNbrRow = True
                        PrintLine(5, Space(5) + "<subreport>")
                        SubReportOpened = True
                        PrintLine(5, Space(10) + "<heading>")

                        For j = 1 To UBound(HeadRef) 'HEADING VALUES
                            PrintLine(5, Space(15) + "<" & BlankOff(HeadRef(j).selLabel) + "_Lbl>" & CleanChar(HeadRef(j).selLabel) & "</" & BlankOff(HeadRef(j).selLabel) & "_Lbl>")
                            PrintLine(5, Space(15) + "<" & BlankOff(HeadRef(j).selLabel) & ">" & CleanChar(HeadValues(j)) & "</" & BlankOff(HeadRef(j).selLabel) & ">")
                        Next j

                        PrintLine(5, Space(10) + "</heading>")

                        PrintLine(5, Space(10) + "<detail_labels>")


                        For j = 1 To UBound(PrintOnlyTheseLines) ' DETAIL LABELS
                            PrintLine(5, Space(15) + "<" & BlankOff(PrintOnlyTheseLines(j).selLabel) & "_Lbl>" & CleanChar(PrintOnlyTheseLines(j).selLabel) & "</" & BlankOff(PrintOnlyTheseLines(j).selLabel) & "_Lbl>")
                        Next j


                        PrintLine(5, Space(10) + "</detail_labels>")
                        HeadPivRow = False
                        DetailOK = True
                    End If

                    'DETAIL LAST COLS VALUES
                    PrintLine(5, Space(10) + "<detail_values>")

                    ' One detail_values element per detail row, in the same sorted order as the
                    ' labels.
                    For j = 1 To UBound(PrintOnlyTheseLines)
                        PrintLine(5, Space(15) + "<" & BlankOff(PrintOnlyTheseLines(j).selLabel) & ">" & CleanChar(PrintOnlyTheseLinesWithoutBlankColumn(j)) & "</" & BlankOff(PrintOnlyTheseLines(j).selLabel) & ">")
                    Next j

                    PrintLine(5, Space(10) + "</detail_values>")

                End If

                'FOOTER VALUES
                If Pro(1, DetailStartRow) = "FooterPivot" And UBound(FootRef) >= 1 Then
                    ' Mirrors the header logic; FooterValues(j) is reset first, so a rejected
                    ' field is written empty.
                    NoFh = NoFh + 1
                    TempArrayVr = ""

                    For j = 1 To UBound(FootRef)
                        FooterValues(j) = ""
                        HeaderRowRefOK = True

                        If FootRef(j).RefRows > 0 Then
                            HeaderRowRefOK = ArrayRowStatus(DetailStartRow, DetailStartRow + FootRef(j).RefRows, "FooterPivot")
                        Else
                            HeaderRowRefOK = ArrayRowStatus(DetailStartRow + FootRef(j).RefRows, DetailStartRow, "FooterPivot")
                        End If

                        If HeaderRowRefOK And (Len(Pro(2, DetailStartRow + FootRef(j).RefRows) & RowSeparator) >= FootRef(j).SelCol + FootRef(j).SelLen - 1) Then

                            FooterValues(j) = Mid(Pro(2, DetailStartRow + FootRef(j).RefRows), FootRef(j).SelCol, FootRef(j).SelLen)
                        End If

                    Next j

                    'FOOTER LABELS AND VALUES
                    If DetailOK Then
                        ' A footer is written only after a heading in the same subreport;
                        ' detail-only reports never set DetailOK, so they get no footers.
                        PrintLine(5, Space(10) + "<footer>")

                        For j = 1 To UBound(FootRef)
                            PrintLine(5, Space(15) + "<" & BlankOff(FootRef(j).selLabel) + "_Lbl>" & CleanChar(FootRef(j).selLabel) & "</" & BlankOff(FootRef(j).selLabel) & "_Lbl>")
                            PrintLine(5, Space(15) + "<" & BlankOff(FootRef(j).selLabel) + ">" & CleanChar(FooterValues(j)) & "</" & BlankOff(FootRef(j).selLabel) & ">")
                        Next j

                        PrintLine(5, Space(10) + "</footer>")
                        DetailOK = False
                    End If
                    If HeaderPivotStatus And FooterStatus And DetailRowRefOK = False Then
                        If NoHd < NoFh Then
                            DetailRowRefOK = True
                        End If
                    End If

                End If

                ' Moves the window down one slot; slot 1 drops its line, and slot LastHeadRowNum
                ' is overwritten by the next kept line.
                For i = 2 To LastHeadRowNum
                    Pro(1, i - 1) = Pro(1, i)
                    Pro(2, i - 1) = Pro(2, i)
                Next i

            End If

        Loop Until DrainRows >= LastHeadRowNum - DetailStartRow

        ' Closes whichever subreport is still open, from either path.
        If SubReportOpened Then
            PrintLine(5, Space(5) + "</subreport>")
        End If

        PrintLine(5, "</report>")

        Finally
        'CLOSE FILE
        FileClose(3)

        ' Both files are closed before copying, so the copy sees the complete XML.
        FileClose(5)
        End Try

        Try
            ' The temporary file is deleted only after a successful copy. If the copy fails it
            ' stays in InputFiles, and the error, like one from Kill, is appended to the runtime
            ' log when GenerateLog is set.
            FileCopy(XMLFileOutput, XMLFileOutput_Fin)

            Kill(XMLFileOutput)

        Catch ex As Exception

            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Create XML - " & Now())
                PrintLine(12, ex.Message)
                FileClose(12)
            End If

        End Try

    End Sub

End Module
