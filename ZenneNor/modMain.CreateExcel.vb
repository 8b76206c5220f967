Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module modMain
	
    ''' <summary>
    ''' Drives the whole conversion in one pass. It sorts the ST selections into groups and writes a
    ''' heading row of labels. It then reads the capture file through a sliding window of recent
    ''' lines held in Pro and classifies each line. Each detail line becomes one CSV row, written at
    ''' once or, when a footer pivot exists, held back until the footer's values can be added. Fixed
    ''' file numbers 3, 4, 6 and 9 are used, so none of them may be open on entry.
    ''' </summary>
    Public Sub Create_Excel()
        ' *************************************************************************************
        ' *                         Program: Create_Excel()                                   *
        ' *         Information in ST() array read and converted to CSV.                      *
        ' *         Input ST() array from ScanCaptureFile() and ListOfValues()                *
        ' *************************************************************************************

        Dim LastRowValue As Short
        Dim J As Short
        Dim Title As SelSt
        Dim SectionEndPivot As SelSt
        Dim SectionTotal() As String
        Dim SectionEndTotal As SelSt()
        ' Counts footer lines that flushed at least one buffered detail record; compared with Pg
        ' when setting MDFlag.
        Dim SectionEndTotalLong As Long
        Dim ColumnHeadings As SelSt
        Dim ColumnsLabel As SelSt
        Dim MDFlag As Boolean
        Dim DetailRowFlag As Boolean
        Dim HeaderFlag As Boolean
        Dim StLbl As SelSt()
        Dim DelSelectedRow As SelSt()
        Dim RowLabels As SelSt()
        Dim DetailRowRef As SelSt()
        Dim DetailPivot As SelSt()
        Dim IsPivotPresent As Boolean
        Dim RowLblVal() As String
        Dim RowLblVal1() As String
        Dim RowLabelsArray() As String
        Dim RowLabelsArrSize As Long
        Dim B As Boolean
        Dim CellValue As String
        Dim PivotText As String
        Dim SectionEndTotalDescription As String
        Dim SectionTotalTitleAndDate As String
        ' XArr(J) holds the heading value for StLbl(J) from the latest header block and is reused
        ' for every detail row until the next HeaderPivot line replaces it.
        Dim XArr() As String
        Dim Space50 As String
        Dim HeaderPivotPresent As Boolean
        ' LocalHeaderPivotRows and LocalHeaderRefRows track the largest and smallest RefRows among
        ' HeaderPivot and HeaderRef selections, LocalHeaderRefRows also taking negative DetailRowRef
        ' offsets; HeaderPivotRows is fed only by DetailPivot and DetailRowRef RefRows.
        Dim LocalHeaderPivotRows As Short
        Dim HeaderPivotRows As Short
        Dim LocalHeaderRefRows As Short
        Dim FooterPivotPresent As Boolean
        ' FooterPivotRows and FooterRefRows are the largest and smallest RefRows among FooterRef
        ' selections.
        Dim FooterRefRows As Short
        Dim FooterPivotRows As Short
        Dim ColumnHeadingsPresent As Boolean
        ' Pg counts HeaderPivot lines acted on while heading selections exist.
        Dim Pg As Long
        Dim SectionFlag As Boolean
        Dim HeadingFlag As Boolean
        Dim DetailFlag As Boolean
        Dim PgOrd As Integer
        ' The smallest-offset trackers start at 0 and only move down, so they end at zero or the
        ' most negative offset; the largest-offset trackers likewise end at zero or above.
        LocalHeaderRefRows = 0
        LocalHeaderPivotRows = 0
        HeaderPivotRows = 0
        FooterRefRows = 0
        FooterPivotRows = 0
        ' Every group array keeps an unused slot 0, so UBound equals the number of selections
        ' collected and all loops run from 1.
        ReDim DelSelectedRow(0)
        ReDim SectionEndTotal(0)
        ReDim StLbl(0)
        ReDim DetailRowRef(0)
        ReDim RowLabels(0)
        ReDim DetailPivot(0)
        HeaderPivotPresent = False
        IsPivotPresent = False
        FooterPivotPresent = False
        ColumnHeadingsPresent = False
        ' Space50 pads lines before fixed-column reads so a selection reaching past the end of a
        ' short line still yields blanks of full length.
        Space50 = Space(50)
        Pg = 0
        SectionEndTotalLong = 0
        MDFlag = False
        ' LeadingZeroes must equal lowercase "yes" exactly; any other value turns off the
        ' apostrophe prefix for numeric cells that start with zero.
        Dim LeadingZeroes As String = GetFSISetting("LeadingZeroes") 'See what the user has entered as a setting for LeadingZeroes
        ' Each marked region in ST is routed to a group by its SelType, and a SelType matching no
        ' test is ignored. Title, HeaderPivot, FooterPivot and ColumnsLabels keep only the last
        ' matching entry.
        For J = 1 To UBound(ST)
            If ST(J).SelType = "DetailPivot" Then
                ReDim Preserve DetailPivot(UBound(DetailPivot) + 1)
                DetailPivot(UBound(DetailPivot)) = ST(J)
                IsPivotPresent = True
                ' ListOfValues is reset and filled from a list only for the first DetailPivot.
                If UBound(DetailPivot) = 1 Then ReDim ListOfValues(0)
                If ST(J).ListName <> "" And UBound(DetailPivot) = 1 Then
                    CreateListOfValues(ST(J).ListName)
                End If
                ' RefRows is an offset in report lines from the pivot line: negative is above it,
                ' positive below it. The largest detail offset is kept here to size the window.
                If ST(J).RefRows > HeaderPivotRows Then HeaderPivotRows = ST(J).RefRows
            End If

            If ST(J).SelType = "DetailRowRef" Then
                If ST(J).RefRows > HeaderPivotRows Then HeaderPivotRows = ST(J).RefRows
                If ST(J).RefRows < LocalHeaderRefRows Then LocalHeaderRefRows = ST(J).RefRows
                ReDim Preserve DetailRowRef(UBound(DetailRowRef) + 1)
                DetailRowRef(UBound(DetailRowRef)) = ST(J)
            End If

            If ST(J).SelType = "HeaderPivot" Then
                ColumnHeadings = ST(J)
                HeaderPivotPresent = True
                If ST(J).RefRows > LocalHeaderPivotRows Then LocalHeaderPivotRows = ST(J).RefRows
                If ST(J).RefRows < LocalHeaderRefRows Then LocalHeaderRefRows = ST(J).RefRows
            End If

            If ST(J).SelType = "HeaderRef" Then
                If ST(J).RefRows > LocalHeaderPivotRows Then LocalHeaderPivotRows = ST(J).RefRows
                If ST(J).RefRows < LocalHeaderRefRows Then LocalHeaderRefRows = ST(J).RefRows
                ReDim Preserve StLbl(UBound(StLbl) + 1)
                StLbl(UBound(StLbl)) = ST(J)
            End If

            If ST(J).SelType = "FooterPivot" Then
                SectionEndPivot = ST(J)
                FooterPivotPresent = True
            End If

            If ST(J).SelType = "FooterRef" Then
                If ST(J).RefRows > FooterPivotRows Then FooterPivotRows = ST(J).RefRows
                If ST(J).RefRows < FooterRefRows Then FooterRefRows = ST(J).RefRows
                ReDim Preserve SectionEndTotal(UBound(SectionEndTotal) + 1)
                SectionEndTotal(UBound(SectionEndTotal)) = ST(J)
            End If

            If ST(J).SelType = "ColumnsLabels" Then
                ColumnsLabel = ST(J)
                ColumnHeadingsPresent = True
            End If

            If ST(J).SelType = "Title" Then
                Title = ST(J)
            End If

            If ST(J).SelType = "DetailColumn" Then
                ReDim Preserve RowLabels(UBound(RowLabels) + 1)
                RowLabels(UBound(RowLabels)) = ST(J)
            End If
            If ST(J).SelType = "DelSelectedRow" Then
                ReDim Preserve DelSelectedRow(UBound(DelSelectedRow) + 1)
                DelSelectedRow(UBound(DelSelectedRow)) = ST(J)
            End If
        Next J
        ' Bubble sort by OrdNbr, repeated until a pass makes no swap, so StLbl and the XArr values
        ' taken from it run in output-column order. Only a strictly greater OrdNbr swaps, so ties
        ' keep their order.
        B = False
        Do While B = False
            B = True
            For J = 1 To UBound(StLbl) - 1
                If StLbl(J).OrdNbr > StLbl(J + 1).OrdNbr Then
                    Dim STL As SelSt
                    STL = StLbl(J + 1)
                    StLbl(J + 1) = StLbl(J)
                    StLbl(J) = STL
                    B = False
                End If
            Next J
        Loop
        ' Same ordering for footer selections, which fixes the order their values are appended to
        ' SectionEndTotalDescription.
        B = False
        Do While B = False
            B = True
            For J = 1 To UBound(SectionEndTotal) - 1
                If SectionEndTotal(J).OrdNbr > SectionEndTotal(J + 1).OrdNbr Then
                    Dim SETL As SelSt
                    SETL = SectionEndTotal(J + 1)
                    SectionEndTotal(J + 1) = SectionEndTotal(J)
                    SectionEndTotal(J) = SETL
                    B = False
                End If
            Next J
        Loop
        ' Value buffers match their groups index for index: XArr to StLbl, RowLblVal1 to
        ' DetailRowRef, SectionTotal to SectionEndTotal, RowLblVal to RowLabels.
        ReDim XArr(UBound(StLbl))
        ReDim RowLblVal1(UBound(DetailRowRef))
        ReDim SectionTotal(UBound(SectionEndTotal))
        ReDim RowLblVal(UBound(RowLabels))
        ' One CSV column per selection in the four column groups. RowLabelsArray is indexed by
        ' OrdNbr, so OrdNbr values must run from 1 to this total. Example: 2 HeaderRef, 3
        ' DetailColumn, 1 DetailRowRef and 1 FooterRef give 7 columns, OrdNbr 1 to 7; an OrdNbr of
        ' 8 is out of range, and a gap leaves an empty column.
        RowLabelsArrSize = UBound(StLbl) + UBound(RowLabels) + UBound(DetailRowRef) + UBound(SectionEndTotal)
        ReDim RowLabelsArray(RowLabelsArrSize)
        ' File 3 is the captured report named by filex, read line by line below.
        FileOpen(3, filex, OpenMode.Input, OpenAccess.Default, OpenShare.Default)

        ' The CSV name comes from the Title selection's text and label. ExcelFileOutput is the
        ' full path under ExcelOutput, while CsvFile is just the file name.
        ExcelFileOutput = RootDirectory & "\ExcelOutput\" & VB.Trim(CleanFileName(Title.SelText & " " & Title.selLabel)) & ".csv"
        CsvFile = VB.Trim(CleanFileName(Title.SelText & " " & Title.selLabel)) & ".csv"

        FileOpen(4, ExcelFileOutput, OpenMode.Output, OpenAccess.Default, OpenShare.Default)
        ' Set Up column headings
        DetailRowFlag = False
        HeaderFlag = False
        ' Find largest number of header rows and detail rows
        Dim CalculatedRowCount As Short
        ' LastRowValue becomes the widest offset span any group needs. Example: HeaderRef offsets
        ' -3 to 2 give 5, a DetailRowRef at 4 gives 4, and FooterRef offsets -1 to 1 give 2, so
        ' LastRowValue is 5.
        If (LocalHeaderPivotRows - LocalHeaderRefRows) > LastRowValue Then LastRowValue = (LocalHeaderPivotRows - LocalHeaderRefRows)
        If HeaderPivotRows > LastRowValue Then LastRowValue = HeaderPivotRows
        If (FooterPivotRows - FooterRefRows) > LastRowValue Then LastRowValue = (FooterPivotRows - FooterRefRows)
        ' CalculatedRowCount is the window slot of the line being acted on. It is chosen so the
        ' most negative header, footer or detail row offset still lands at slot 2. Example: a HeaderRef
        ' minimum of -3 and a FooterRef minimum of -1 give 2 - (-3) = 5, and 5 + (-3) = 2. With no
        ' negative offsets it is 2.
        If LocalHeaderRefRows < FooterRefRows Then CalculatedRowCount = (2 - LocalHeaderRefRows) Else CalculatedRowCount = (2 - FooterRefRows)

        ' Arr() will add the label names of each columns hopefully in the correct order
        If UBound(StLbl) >= 1 Then
            For J = 1 To UBound(StLbl)
                ' The first CSV row holds each selection's label in its OrdNbr column; if two
                ' selections share an OrdNbr, the later group overwrites the earlier one.
                RowLabelsArray(StLbl(J).OrdNbr) = StLbl(J).selLabel
            Next J
        End If

        If UBound(RowLabels) >= 1 Then
            For J = 1 To UBound(RowLabels)
                RowLabelsArray(RowLabels(J).OrdNbr) = RowLabels(J).selLabel
            Next J
        End If

        If UBound(DetailRowRef) >= 1 Then
            For J = 1 To UBound(DetailRowRef)
                RowLabelsArray(DetailRowRef(J).OrdNbr) = DetailRowRef(J).selLabel
            Next J
        End If

        If UBound(SectionEndTotal) >= 1 Then
            For J = 1 To UBound(SectionEndTotal)
                RowLabelsArray(SectionEndTotal(J).OrdNbr) = SectionEndTotal(J).selLabel
            Next J
        End If
        ' print label out and put quotes if necessary
        For J = 1 To RowLabelsArrSize
            ' CSV quoting doubles embedded quotes and wraps a field containing a comma in quotes.
            ' Every field is followed by a comma, including the last; that trailing comma is
            ' stripped after the file is closed.
            If InStr(1, RowLabelsArray(J), """") > 0 Then
                RowLabelsArray(J) = Replace(RowLabelsArray(J), """", """""")
            End If
            If InStr(1, RowLabelsArray(J), ",") Then
                Print(4, """" & BlankOff(VB.Trim(RowLabelsArray(J))) & """" & ",")
            Else
                Print(4, BlankOff(VB.Trim(RowLabelsArray(J))) & ",")
            End If
        Next J

        ' Print writes without a line break, so this empty PrintLine ends the heading row.
        PrintLine(4, "")

        Dim LastReportLine As String
        Dim ProLine As Short
        ' Pro(1, k) holds a line's classification and Pro(2, k) its padded text. Each new line
        ' enters at slot ProLine and all slots shift down one per line, so slot k holds the line
        ' read ProLine - k lines ago. With LastRowValue 5, ProLine is 25, and a line reaches
        ' CalculatedRowCount 5 twenty reads later, with the report lines below it already in slots
        ' 6 and up. Slot 0 is never used.
        ProLine = LastRowValue + 20
        ReDim Pro(2, ProLine)
        ' ProLine keeps its value throughout. After end of input, blank lines are fed in until
        ' the last line read has shifted down to CalculatedRowCount and been acted on.
        Dim DrainCount As Short
        DrainCount = 0
        Do
            If EOF(3) Then
                LastReportLine = ""
                DrainCount = DrainCount + 1
            Else
                LastReportLine = LineInput(3)
            End If
            ' A form feed is removed from either end of the line. A leading one would otherwise
            ' shift every fixed column by one.
            If StrComp(VB.Right(LastReportLine, 1), Chr(12)) = 0 Then
                LastReportLine = Mid(LastReportLine, 1, Len(LastReportLine) - 1)
            End If
            If StrComp(VB.Left(LastReportLine, 1), Chr(12)) = 0 Then
                LastReportLine = Mid(LastReportLine, 2)
            End If

            ' 250 spaces of padding let fixed-column reads work on short lines; a blank line still
            ' trims to empty and is marked Blank Row.
            LastReportLine = LastReportLine & Space(250)
            Dim DelFlag As Boolean
            DelFlag = False
            ' A line is dropped when its text at a DelSelectedRow's column and length equals that
            ' selection's text exactly, case and spaces included. Dropped lines never enter the
            ' window, so they do not count toward any RefRows offset.
            If UBound(DelSelectedRow) >= 1 Then
                For J = 1 To UBound(DelSelectedRow)
                    If StrComp(VB.Mid(LastReportLine, DelSelectedRow(J).SelCol, DelSelectedRow(J).SelLen), DelSelectedRow(J).SelText) = 0 And StrComp(DelSelectedRow(J).SelType, "DelSelectedRow") = 0 Then
                        DelFlag = True
                    End If
                Next J
            End If
            If DelFlag = False Then
                ' The tests below can each overwrite this slot's classification, so the last match
                ' wins: Blank Row over ColumnsLabels over FooterPivot over HeaderPivot over the
                ' detail match.
                Pro(1, ProLine) = ""
                Pro(2, ProLine) = ""
                ' Look for Detail
                If IsPivotPresent = True Then
                    ' With no list loaded, a line is a detail line only if every DetailPivot
                    ' matches at its column. With a list, only the first DetailPivot's column is
                    ' tested, trimmed and case-insensitive, against each list value.
                    If UBound(ListOfValues) = 0 Then

                        'datafile is unsorted, continue normal search for Detail Pivots
                        DetailFlag = True ' Declared true because it was set to true on unsorted files
                        For J = 1 To UBound(DetailPivot)
                            PivotText = DetailPivot(J).SelText
                            If StrComp(PivotText, ".", 0) = 0 Then ' If period is entered the screen must be against the current DecimalSep setting, 
                                PivotText = GetFSISetting("DecimalSep") ' so it needs to be compared with the current setting in the cfg file.
                            End If

                            If StrComp(PivotText, "/", 0) = 0 Then ' If forward slash is entered the screen must be against the current DateSep setting, 
                                PivotText = GetFSISetting("DateSep") ' so it needs to be compared with the current setting in the cfg file.
                            End If

                            ' This comparison is binary and untrimmed, so the report must match
                            ' the pivot text exactly, including any spaces selected with it.
                            If StrComp(VB.Mid(LastReportLine, DetailPivot(J).SelCol, DetailPivot(J).SelLen), PivotText) <> 0 Then
                                DetailFlag = False
                            End If
                        Next J

                        'if detail is found then save type of Detail Pivot (take first one as being representative)
                        If DetailFlag = True Then
                            ' All DetailPivot entries carry the same SelType, so the first one's
                            ' type labels the slot.
                            Pro(1, ProLine) = DetailPivot(1).SelType
                        End If

                    Else
                        For J = 1 To UBound(ListOfValues) 'look only in sorted files
                            If StrComp(UCase(VB.Trim(VB.Mid(LastReportLine, DetailPivot(1).SelCol, DetailPivot(1).SelLen))), UCase(VB.Trim(ListOfValues(J)))) = 0 Then
                                Pro(1, ProLine) = DetailPivot(1).SelType
                            End If
                        Next J
                    End If
                End If
                ' Header, footer and column-label pivots trim both sides before comparing, so
                ' spaces around their selections do not matter.
                If HeaderPivotPresent AndAlso StrComp(VB.Trim(VB.Mid(LastReportLine, ColumnHeadings.SelCol, ColumnHeadings.SelLen)), VB.Trim(ColumnHeadings.SelText)) = 0 Then
                    Pro(1, ProLine) = ColumnHeadings.SelType
                End If
                ' Look for Footer
                If FooterPivotPresent = True Then
                    If StrComp(VB.Trim(VB.Mid(LastReportLine, SectionEndPivot.SelCol, SectionEndPivot.SelLen)), VB.Trim(SectionEndPivot.SelText)) = 0 Then
                        Pro(1, ProLine) = SectionEndPivot.SelType
                    End If
                End If
                ' Look for Column Headings
                If ColumnHeadingsPresent = True AndAlso StrComp(VB.Trim(VB.Mid(LastReportLine, ColumnsLabel.SelCol, ColumnsLabel.SelLen)), VB.Trim(ColumnsLabel.SelText)) = 0 Then
                    Pro(1, ProLine) = ColumnsLabel.SelType

                End If
                If Len(VB.Trim(LastReportLine)) = 0 Then
                    Pro(1, ProLine) = "Blank Row"
                End If
                ' The text is stored even for unclassified lines because HeaderRef, FooterRef and
                ' DetailRowRef offsets may point at them.
                Pro(2, ProLine) = LastReportLine

                ' Get Column headings
                ' Assume that the column data will be directly under the corresponding column heading
                ' This assumption will mean that no summary columns will be sent to minor or section total
                ' reports

                ' Budget Report -- Section total headings and column headings will be in arrays created with
                ' HeaderRef values and the underlining will be created with DetailPivot. for particular column
                If StrComp(Pro(1, CalculatedRowCount), "HeaderPivot") = 0 And UBound(StLbl) >= 1 Then
                    'increment the report number
                    Pg = Pg + 1

                    ' Load the headings in the XArr
                    For J = 1 To UBound(StLbl)
                        ' Each heading value is cleared first, so a HeaderRef that fails its
                        ' checks gives empty cells under this heading instead of the previous
                        ' heading's value.
                        XArr(J) = ""
                        SectionFlag = True
                        ' ArrayRowStatus receives the slot range between the pivot and the offset
                        ' line, lower slot first, with HeaderPivot as the type; its result gates
                        ' the read.
                        If StLbl(J).RefRows > 0 Then
                            SectionFlag = ArrayRowStatus(CalculatedRowCount, CalculatedRowCount + StLbl(J).RefRows, "HeaderPivot")
                        Else
                            SectionFlag = ArrayRowStatus(CalculatedRowCount + StLbl(J).RefRows, CalculatedRowCount, "HeaderPivot")
                        End If
                        ' Make sure that the line is long enough to fill the * info
                        If SectionFlag And Len(Pro(2, CalculatedRowCount + StLbl(J).RefRows)) >= (StLbl(J).SelCol + StLbl(J).SelLen) - 1 Then
                            ' HeadingFlag is cleared if a ColumnsLabels or detail line lies
                            ' between the pivot and the offset line. For a negative RefRows this
                            ' loop runs zero times, so lines above the pivot are not checked.
                            HeadingFlag = True
                            For PgOrd = CalculatedRowCount To CalculatedRowCount + StLbl(J).RefRows
                                If StrComp(Pro(1, PgOrd), "ColumnsLabels") = 0 Or StrComp(Pro(1, PgOrd), "DetailPivot") = 0 Then
                                    HeadingFlag = False
                                End If
                            Next PgOrd
                            ' A slot not yet filled, as at the start of the file, has length 0 and
                            ' fails the length check above, leaving the cell empty.
                            If HeadingFlag Then XArr(J) = Mid(Pro(2, CalculatedRowCount + StLbl(J).RefRows), StLbl(J).SelCol, StLbl(J).SelLen)
                        End If
                    Next J
                End If

                ' Monthly budget report -- Slave FSR -- Column headings and row headings together

                If StrComp(Pro(1, CalculatedRowCount), "DetailPivot") = 0 Then
                    ' Create movable array that will be populated with the row heading information
                    If UBound(RowLabels) >= 1 Then
                        ' Row labels are read from the detail line itself. A value failing the
                        ' length check keeps what the previous detail line left in RowLblVal,
                        ' since it is not cleared first.
                        For J = 1 To UBound(RowLabels)
                            If Len(Pro(2, CalculatedRowCount)) >= (RowLabels(J).SelCol + RowLabels(J).SelLen) - 1 Then
                                RowLblVal(J) = Mid(Pro(2, CalculatedRowCount), RowLabels(J).SelCol, RowLabels(J).SelLen)
                            End If
                        Next J
                    End If

                    If UBound(DetailRowRef) >= 1 Then
                        For J = 1 To UBound(DetailRowRef)
                            SectionFlag = True
                            RowLblVal1(J) = ""
                            ' For a positive offset, ArrayRowStatus checks the slots from just
                            ' below the detail line down to the offset line, with "XX" as the
                            ' type; a zero or negative offset skips that check.
                            If DetailRowRef(J).RefRows > 0 Then
                                SectionFlag = ArrayRowStatus(CalculatedRowCount + 1, CalculatedRowCount + DetailRowRef(J).RefRows, "XX")
                            End If
                            ' The offset line is skipped if its first 15 characters contain ".p"
                            ' or "Page:". The Space50 padding lets even an empty slot pass the
                            ' length check for selections ending within 50 columns, yielding
                            ' blanks.
                            If SectionFlag And Len(Pro(2, CalculatedRowCount + DetailRowRef(J).RefRows) & Space50) >= (DetailRowRef(J).SelCol + DetailRowRef(J).SelLen) - 1 _
                                AndAlso (InStr(Mid(Pro(2, CalculatedRowCount + DetailRowRef(J).RefRows) & Space50, 1, 15), ".p") = 0 And InStr(Mid(Pro(2, CalculatedRowCount + DetailRowRef(J).RefRows) & Space50, 1, 15), "Page:") = 0) Then
                                RowLblVal1(J) = Mid(Pro(2, CalculatedRowCount + DetailRowRef(J).RefRows) & Space50, DetailRowRef(J).SelCol, DetailRowRef(J).SelLen)
                            End If
                        Next J
                    End If
                    'Begin implementing changes so tie to rows in the report.
                    'This section adds the labels in proper order for the RowLabels and DetailRowRef arrays to RowLabelColArray so that they can be compared and sorted

                    Dim RowLabelColArray() As SelSt
                    Dim RowLabelColValues() As String
                    ' Row-label and DetailRowRef selections are merged with their values into
                    ' parallel arrays, RowLabels first, then bubble-sorted by OrdNbr. Each value
                    ' is swapped with its selection so the pairs stay aligned.
                    ReDim RowLabelColArray(UBound(RowLabels) + UBound(DetailRowRef))
                    ReDim RowLabelColValues(UBound(RowLabels) + UBound(DetailRowRef))

                    For J = 1 To UBound(RowLabels)
                        RowLabelColArray(J) = RowLabels(J)
                        RowLabelColValues(J) = RowLblVal(J)
                    Next J

                    For J = 1 To UBound(DetailRowRef)
                        RowLabelColArray(J + UBound(RowLabels)) = DetailRowRef(J)
                        RowLabelColValues(J + UBound(RowLabels)) = RowLblVal1(J)
                    Next J

                    Dim IJ As Boolean
                    IJ = False
                    Do While IJ = False
                        IJ = True
                        For J = 1 To UBound(RowLabelColArray) - 1
                            If RowLabelColArray(J).OrdNbr > RowLabelColArray(J + 1).OrdNbr Then
                                Dim rswitch As SelSt
                                Dim Vlswitch As String
                                rswitch = RowLabelColArray(J + 1)

                                Vlswitch = RowLabelColValues(J + 1)

                                RowLabelColArray(J + 1) = RowLabelColArray(J)
                                RowLabelColValues((J + 1)) = RowLabelColValues(J)

                                RowLabelColArray(J) = rswitch
                                RowLabelColValues(J) = Vlswitch

                                IJ = False
                            End If

                        Next J
                    Loop

                    ' Without a footer pivot, each detail line becomes a CSV row at once,
                    ' combining the current heading values, row labels and DetailRowRef values at
                    ' their OrdNbr columns. FooterRef columns are not set here and keep their
                    ' earlier contents of RowLabelsArray.
                    If Not FooterPivotPresent Then
                        For J = 1 To UBound(StLbl)
                            CellValue = Trim(XArr(J))
                            ' A cell gets a leading apostrophe when it is numeric and not a date,
                            ' starts with 0, has neither comma nor period as its second character,
                            ' is not just "0", and LeadingZeroes is "yes". Example: "00123"
                            ' becomes "'00123", while "0.50", "0,5" and "0" stay unchanged.
                            If Not IsDate(CellValue) And IsNumeric(CellValue) And StrComp(Microsoft.VisualBasic.Left(CellValue, 1), "0") = 0 And Not StrComp(VB.Mid(CellValue, 2, 1), ",") = 0 And Not StrComp(VB.Mid(CellValue, 2, 1), ".") = 0 And Not StrComp(Trim(CellValue), "0") = 0 And StrComp(LeadingZeroes, "yes") = 0 Then
                                CellValue = "'" & CellValue
                            End If
                            RowLabelsArray(StLbl(J).OrdNbr) = CellValue
                        Next J


                        For J = 1 To UBound(RowLabels)
                            CellValue = Trim(RowLblVal(J))
                            If Not IsDate(CellValue) And IsNumeric(CellValue) And StrComp(Microsoft.VisualBasic.Left(CellValue, 1), "0") = 0 And Not StrComp(VB.Mid(CellValue, 2, 1), ",") = 0 And Not StrComp(VB.Mid(CellValue, 2, 1), ".") = 0 And Not StrComp(Trim(CellValue), "0") = 0 And StrComp(LeadingZeroes, "yes") = 0 Then
                                CellValue = "'" & CellValue
                            End If
                            RowLabelsArray(RowLabels(J).OrdNbr) = CellValue
                        Next J

                        For J = 1 To UBound(DetailRowRef)
                            CellValue = Trim(RowLblVal1(J))
                            If Not IsDate(CellValue) And IsNumeric(CellValue) And StrComp(Microsoft.VisualBasic.Left(CellValue, 1), "0") = 0 And Not StrComp(VB.Mid(CellValue, 2, 1), ",") = 0 And Not StrComp(VB.Mid(CellValue, 2, 1), ".") = 0 And Not StrComp(Trim(CellValue), "0") = 0 And StrComp(LeadingZeroes, "yes") = 0 Then
                                CellValue = "'" & CellValue
                            End If
                            RowLabelsArray(DetailRowRef(J).OrdNbr) = CellValue
                        Next J

                        ' Same quoting as the heading row, but without BlankOff, since each cell
                        ' value was already trimmed.
                        For J = 1 To RowLabelsArrSize
                            If InStr(1, RowLabelsArray(J), """") > 0 Then
                                RowLabelsArray(J) = Replace(RowLabelsArray(J), """", """""")
                            End If
                            If InStr(1, RowLabelsArray(J), ",") > 0 Then
                                Print(4, """" & RowLabelsArray(J) & """" & ",")
                            Else
                                Print(4, RowLabelsArray(J) & ",")
                            End If
                        Next J
                        PrintLine(4, "")
                    End If

                    ' With a footer pivot, the detail line's values are escaped and appended to
                    ' SectionTotalTitleAndDate as one comma-separated record. Records pile up
                    ' until the next FooterPivot line supplies totals for all of them.
                    If FooterPivotPresent Then
                        For J = 1 To UBound(StLbl)
                            CellValue = Trim(XArr(J))
                            If Not IsDate(CellValue) And IsNumeric(CellValue) And StrComp(Microsoft.VisualBasic.Left(CellValue, 1), "0") = 0 And Not StrComp(VB.Mid(CellValue, 2, 1), ",") = 0 And Not StrComp(VB.Mid(CellValue, 2, 1), ".") = 0 And Not StrComp(Trim(CellValue), "0") = 0 And StrComp(LeadingZeroes, "yes") = 0 Then
                                CellValue = "'" & CellValue
                            End If
                            If InStr(1, CellValue, """") > 0 Then
                                CellValue = Replace(CellValue, """", """""")
                            End If
                            If InStr(1, CellValue, ",") > 0 Then
                                SectionTotalTitleAndDate = SectionTotalTitleAndDate & """" & CellValue & """" & ","
                            Else
                                SectionTotalTitleAndDate = SectionTotalTitleAndDate & CellValue & ","
                            End If
                        Next J

                        For J = 1 To UBound(RowLabels)
                            CellValue = Trim(RowLblVal(J))
                            If Not IsDate(CellValue) And IsNumeric(CellValue) And StrComp(Microsoft.VisualBasic.Left(CellValue, 1), "0") = 0 And Not StrComp(VB.Mid(CellValue, 2, 1), ",") = 0 And Not StrComp(VB.Mid(CellValue, 2, 1), ".") = 0 And Not StrComp(Trim(CellValue), "0") = 0 And StrComp(LeadingZeroes, "yes") = 0 Then
                                CellValue = "'" & CellValue
                            End If
                            If InStr(1, CellValue, """") > 0 Then
                                CellValue = Replace(CellValue, """", """""")
                            End If
                            If InStr(1, CellValue, ",") > 0 Then
                                SectionTotalTitleAndDate = SectionTotalTitleAndDate & """" & CellValue & """" & ","
                            Else
                                SectionTotalTitleAndDate = SectionTotalTitleAndDate & CellValue & ","
                            End If
                        Next J

                        For J = 1 To UBound(DetailRowRef)
                            CellValue = Trim(RowLblVal1(J))
                            If Not IsDate(CellValue) And IsNumeric(CellValue) And StrComp(Microsoft.VisualBasic.Left(CellValue, 1), "0") = 0 And Not StrComp(VB.Mid(CellValue, 2, 1), ",") = 0 And Not StrComp(VB.Mid(CellValue, 2, 1), ".") = 0 And Not StrComp(Trim(CellValue), "0") = 0 And StrComp(LeadingZeroes, "yes") = 0 Then
                                CellValue = "'" & CellValue
                            End If
                            If InStr(1, CellValue, """") > 0 Then
                                CellValue = Replace(CellValue, """", """""")
                            End If
                            If InStr(1, CellValue, ",") > 0 Then
                                SectionTotalTitleAndDate = SectionTotalTitleAndDate & """" & CellValue & """" & ","
                            Else
                                SectionTotalTitleAndDate = SectionTotalTitleAndDate & CellValue & ","
                            End If
                        Next J
                        ' "#@" closes the record. Example: two detail lines with values A,B and
                        ' C,D leave "A,B,#@C,D,#@".
                        SectionTotalTitleAndDate = SectionTotalTitleAndDate & "#@"
                    End If
                End If
                ' At a footer line, each FooterRef value is read relative to it with the same
                ' range check as headings, using FooterPivot as the type, and appended in OrdNbr
                ' order. A FooterRef that fails its checks adds an empty field.
                If StrComp(Pro(1, CalculatedRowCount), "FooterPivot") = 0 And UBound(SectionEndTotal) >= 1 Then
                    SectionEndTotalDescription = ""
                    For J = 1 To UBound(SectionEndTotal)
                        SectionFlag = True
                        If SectionEndTotal(J).RefRows > 0 Then
                            SectionFlag = ArrayRowStatus(CalculatedRowCount, CalculatedRowCount + SectionEndTotal(J).RefRows, "FooterPivot")
                        Else
                            SectionFlag = ArrayRowStatus(CalculatedRowCount + SectionEndTotal(J).RefRows, CalculatedRowCount, "FooterPivot")
                        End If
                        If SectionFlag And Len(Pro(2, CalculatedRowCount + SectionEndTotal(J).RefRows) & Space50) >= (SectionEndTotal(J).SelCol + SectionEndTotal(J).SelLen) - 1 Then
                            SectionTotal(J) = Mid(Pro(2, CalculatedRowCount + SectionEndTotal(J).RefRows), SectionEndTotal(J).SelCol, SectionEndTotal(J).SelLen)
                            CellValue = Trim(SectionTotal(J))
                            If Not IsDate(CellValue) And IsNumeric(CellValue) And StrComp(Microsoft.VisualBasic.Left(CellValue, 1), "0") = 0 And Not StrComp(VB.Mid(CellValue, 2, 1), ",") = 0 And Not StrComp(VB.Mid(CellValue, 2, 1), ".") = 0 And Not StrComp(Trim(CellValue), "0") = 0 And StrComp(LeadingZeroes, "yes") = 0 Then
                                CellValue = "'" & CellValue
                            End If
                            If InStr(1, CellValue, """") > 0 Then
                                CellValue = Replace(CellValue, """", """""")
                            End If
                            If InStr(1, CellValue, ",") > 0 Then
                                SectionEndTotalDescription = SectionEndTotalDescription & """" & CellValue & """" & ","
                            Else
                                SectionEndTotalDescription = SectionEndTotalDescription & CellValue & ","
                            End If
                        Else
                            SectionEndTotalDescription = SectionEndTotalDescription & ","
                        End If
                    Next J
                End If

                ' Section Total Label is above and not incorporated

                ' Section Total Amount
                If StrComp(Pro(1, CalculatedRowCount), "FooterPivot") = 0 And Len(SectionTotalTitleAndDate) > 2 Then
                    ' This block runs only when at least one detail record is buffered; a footer
                    ' with nothing before it writes no row.
                    SectionEndTotalLong = SectionEndTotalLong + 1
                    ' the "SectionTotalTitleAndDate" contains all the info that may or may
                    ' not be placed in MTL
                    ' the "SectionEndTotalDescription" contains the info for the CMC/TOT
                    While Len(SectionTotalTitleAndDate) > 2

                        ' MStr is the first buffered record up to its "#@", followed by the footer
                        ' values, so every detail row repeats the same totals. Example: with
                        ' "A,B,#@C,D,#@" and footer values "9,", the first pass uses "A,B,9," and
                        ' the second uses "C,D,9,".
                        MStr = Mid(SectionTotalTitleAndDate, 1, InStr(1, SectionTotalTitleAndDate, "#@") - 1) & SectionEndTotalDescription


                        ' NextVal is called once per column in the same group order the record was
                        ' built in: headings, row labels, DetailRowRef values, then footer values,
                        ' each group in OrdNbr order.
                        If UBound(StLbl) > 0 Then
                            For J = 1 To UBound(StLbl)
                                RowLabelsArray(StLbl(J).OrdNbr) = NextVal()
                            Next J
                        End If
                        If UBound(RowLabels) > 0 Then
                            For J = 1 To UBound(RowLabels)
                                RowLabelsArray(RowLabels(J).OrdNbr) = NextVal()
                            Next J
                        End If
                        If UBound(DetailRowRef) > 0 Then
                            For J = 1 To UBound(DetailRowRef)
                                RowLabelsArray(DetailRowRef(J).OrdNbr) = NextVal()
                            Next J
                        End If
                        If UBound(SectionEndTotal) > 0 Then
                            For J = 1 To UBound(SectionEndTotal)
                                RowLabelsArray(SectionEndTotal(J).OrdNbr) = NextVal()
                            Next J
                        End If


                        For J = 1 To RowLabelsArrSize
                            If InStr(1, RowLabelsArray(J), """") > 0 Then
                                RowLabelsArray(J) = Replace(RowLabelsArray(J), """", """""")
                            End If
                            If InStr(1, RowLabelsArray(J), ",") > 0 Then
                                Print(4, """" & RowLabelsArray(J) & """" & ",")
                            Else
                                Print(4, RowLabelsArray(J) & ",")
                            End If
                        Next J
                        PrintLine(4, "")
                        ' The printed record and its "#@" are cut off; after the last record the
                        ' string is empty and the loop ends.
                        If Len(SectionTotalTitleAndDate) > 2 Then
                            SectionTotalTitleAndDate = Mid(SectionTotalTitleAndDate, InStr(1, SectionTotalTitleAndDate, "#@") + 2)
                        Else
                            SectionTotalTitleAndDate = "#@"
                        End If
                        ' MDFlag is set only when both header and footer pivots exist, the first
                        ' time more footer groups have flushed than heading blocks were counted in
                        ' Pg.
                        If HeaderPivotPresent And FooterPivotPresent And MDFlag = False Then
                            If Pg < SectionEndTotalLong Then MDFlag = True
                        End If
                    End While
                    ' Both buffers are cleared so the next section starts empty.
                    SectionEndTotalDescription = ""
                    SectionTotalTitleAndDate = ""
                End If
                ' Shifts the window down one slot: slot 1's line is discarded and slot ProLine is
                ' freed for the next read. Dropped lines skip this shift.
                For J = 2 To ProLine
                    Pro(1, J - 1) = Pro(1, J)
                    Pro(2, J - 1) = Pro(2, J)
                Next J
            End If
        Loop Until DrainCount >= ProLine - CalculatedRowCount
        FileClose(3)
        FileClose(4)

        Dim TmpStr1 As String

        ' A second pass copies every CSV line to a temporary file with a trailing comma removed,
        ' then copies that file back over the CSV. Files 3 and 4 are closed first so the output is
        ' complete before it is reread.
        TmpStr1 = RootDirectory & "\InputFiles\tmp"
        FileOpen(6, TmpStr1, OpenMode.Output, OpenAccess.Default, OpenShare.Default)
        FileOpen(9, ExcelFileOutput, OpenMode.Input, OpenAccess.Default, OpenShare.Default)
        Dim TmpStr2 As String
        Do While Not EOF(9)
            TmpStr2 = LineInput(9)
            ' Only the last character is checked, so one comma is removed per line; a row whose
            ' last field is empty keeps the separator before it.
            If Mid(TmpStr2, Len(TmpStr2), 1) = "," Then TmpStr2 = Mid(TmpStr2, 1, Len(TmpStr2) - 1)
            PrintLine(6, TmpStr2)
        Loop

        FileClose(9)
        FileClose(6)

        ' The temporary file stays in InputFiles after the copy.
        FileCopy(TmpStr1, ExcelFileOutput)

    End Sub
End Module
