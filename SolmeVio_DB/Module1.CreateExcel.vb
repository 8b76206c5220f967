Imports VB = Microsoft.VisualBasic

Partial Module Module1                                      'Last update: 8/14/2006

    'Contains CSV-file creation subroutine.

    Sub Create_Excel()              'Prepares Excel-file for output of data.

        '***** Modified 10/22/03.  Add code to prevent cases
        '      that are split into two or more from being counted
        '      too many times.

        '***** Modified 4/9/04.  Modify to prevent Excel from
        '      changing formerly blank cells to "0"

        '***** Modified 4/15/04.  Add values from pivot detail
        '      rows to output file if these values fall between
        '      header pivot columns.

        '***** Modified 4/22/04.  Prevent generation of blank
        '      CSV output because both Pro rows were blank.
        '      This condition only observed if Pro Form had blank
        '      p-code row.

        '***** Modified 10/13/04.  Reformat code to improve readability.

        '***** Modified 11/09/04.  Add provision for handling case
        '      where DetailPivot has more than one RefRows value.

        '***** Modified 12/21/04.  Remove constraint on footer rows.
        '      Extend use of ListOfValues to pivot detail rows.

        '***** Modified 1/28/05.  Extend search range in ArrayRowStatus
        '      to avoid false positives when multiple record case has
        '      data taking up more than one row.

        '***** Modified 6/13/2005.  Generate log data caused by abort
        '      if program aborts.  If invoked from FSLogon, abort
        '      is caught and "Program aborted" is posted to the
        '      LogOnError form accessed by the program.

        '***** Modified May 25, 2006 to denote totals as being such.

        '      format for CSV output file (Excel-format):

        '      ┌───────┬───────┬───────┬───────┬─────────┬───────┬─────┐
        '      │PageNbr│Header1│Header2│Detail1│ Detail2 │Footer1│ ... │
        '      ├───────┼───────┼───────┼───────┼─────────┼───────┼─────┤

        Dim pp As String, i As Short, CSV_Size As Short
        ' MinRefRows and MinFRefRows hold the most negative relative row offsets, and the Max
        ' values hold the largest positive ones. Together they fix how many earlier and later
        ' input lines must stay buffered around the line being classified.
        Dim MaxRefRows As Short, MinRefRows As Short, MaxDRefRows As Short
        Dim MaxFRefRows As Short, MinFRefRows As Short
        Dim PlusI As Short
        ' Each of these arrays is filled from index 1 upward. Index 0 stays an unused placeholder,
        ' so UBound gives the number of selections of that type.
        Dim PH_Arr() As SelSt, PD_Arr() As SelSt, FP_Arr() As SelSt     'Arrays with Selections
        Dim DH_Arr() As SelSt, Tary_Arr() As SelSt, PF_Arr() As SelSt
        Dim DetailPivotCol As Boolean, LOP As Boolean
        Dim IsHeaderCol As Boolean, IsFooterCol As Boolean
        Dim PH_Sel As SelSt, FP_Sel As SelSt, PC_Sel As SelSt
        Dim TT_Sel As SelSt, TSt As SelSt
        Dim TC_Arr() As String, TD_Arr() As String
        Dim TC_Temp() As String, CH_Temp() As String, L_Arr() As String
        Dim Blank_Test As String
        Dim RowStatus As Boolean
        ' PlusFile is the total count of output columns (header, detail column, detail row-ref and
        ' footer selections). L_Arr is indexed by OrdNbr, so every OrdNbr must fall in
        ' 1..PlusFile.
        Dim PlusFile As Long
        Dim Removed_First_Line As Boolean, Find_End As Boolean
        ' FileTotal counts HeaderPivot rows seen. FileTotalDF counts footer rows that flushed
        ' buffered detail records; the two are compared to set TotalsRowFound.
        Dim FileTotal As Long, FileTotalDF As Long
        Dim TotalsRowFound As Boolean
        Dim ParseCellTx As String
        Dim spaces As String
        Dim TC_Test As String
        ' Leading-zero protection is applied only when this setting equals exactly "yes"
        ' (case-sensitive). Any other value leaves numbers as they are.
        Dim WriteLeadingZeroes As String
        Dim PF_Sel_Len As Short
        ' When a footer pivot is defined, DStr buffers finished detail records, each ending in
        ' "#@". Fline holds the footer values joined to each of those records.
        Dim Fline As String, DStr As String
        Dim DPpS() As SelSt, DPc_Temp() As String
        Dim TmpFile As String

        ' Minimums start at 0 and can only fall, and maximums start at 0 and can only rise, so
        ' each Min is <= 0 <= each Max.
        MinRefRows = 0                  'Tabulate max, min relative row numbers.
        MaxRefRows = 0
        MaxDRefRows = 0
        MinFRefRows = 0
        MaxFRefRows = 0
        ReDim PF_Arr(0)
        ReDim FP_Arr(0)                 'FP_Arr contains footer pivot def'n.
        ReDim PH_Arr(0)
        ReDim DH_Arr(0)
        ReDim Tary_Arr(0)
        ReDim PD_Arr(0)

        DetailPivotCol = False
        LOP = False
        IsFooterCol = False
        IsHeaderCol = False
        spaces = Space(50)
        FileTotal = 0
        FileTotalDF = 0
        TotalsRowFound = False

        '  Option -- to prevent leading zero dates from being stripped off:
        WriteLeadingZeroes = GetFSISetting("LeadingZeroes")

        ' Sorts every selection from index 1 upward into a per-type array by its SelType.
        ' Single-valued types (HeaderPivot, FooterPivot, ColumnsLabels, Title) keep only the last
        ' matching entry.
        For i = 1 To UBound(ST)         'Partition selections stored in
            If ST(i).SelType = "DetailPivot" Then       'SR into arrays that hold
                ReDim Preserve PD_Arr(UBound(PD_Arr) + 1)  'like types.
                PD_Arr(UBound(PD_Arr)) = ST(i)
                ' LOP means detail rows are recognised by DetailPivot cell patterns. ListOfValues
                ' is reset here so the per-line test can tell whether a list was built.
                LOP = True
                If UBound(PD_Arr) = 1 Then ReDim ListOfValues(0) 'Defined in FS_Import_SubsA
                ' The UBound(PD_Arr) = 1 test restricts the list build to the first DetailPivot
                ' selection that has a ListName.
                If ST(i).ListName <> "" And UBound(PD_Arr) = 1 Then
                    CreateListOfValues(ST(i).ListName)
                End If
                If ST(i).RefRows > MaxDRefRows Then MaxDRefRows = ST(i).RefRows
            End If
            If ST(i).SelType = "DetailRowRef" Then
                If ST(i).RefRows > MaxDRefRows Then MaxDRefRows = ST(i).RefRows
                If ST(i).RefRows < MinRefRows Then MinRefRows = ST(i).RefRows
                ReDim Preserve DH_Arr(UBound(DH_Arr) + 1)
                DH_Arr(UBound(DH_Arr)) = ST(i)
                'DH_Arr will ultimately contain detail row-reference
                'selections.  Cells corresponding to these selections
                'will be scraped from Dline after the status of PD_Arr
                'and PH_Arr is known for the particular Pline.
            End If
            If ST(i).SelType = "HeaderPivot" Then
                PH_Sel = ST(i)
                ' DetailPivotCol flags that a HeaderPivot selection exists. The main loop then
                ' watches for header rows and scrapes the PH_Arr cells relative to them.
                DetailPivotCol = True
                If ST(i).RefRows > MaxRefRows Then MaxRefRows = ST(i).RefRows
                If ST(i).RefRows < MinRefRows Then MinRefRows = ST(i).RefRows
            End If
            If ST(i).SelType = "HeaderRef" Then
                If ST(i).RefRows > MaxRefRows Then MaxRefRows = ST(i).RefRows
                If ST(i).RefRows < MinRefRows Then MinRefRows = ST(i).RefRows
                ReDim Preserve PH_Arr(UBound(PH_Arr) + 1)
                PH_Arr(UBound(PH_Arr)) = ST(i)
            End If
            If ST(i).SelType = "FooterPivot" Then
                FP_Sel = ST(i)
                IsFooterCol = True
            End If
            If ST(i).SelType = "FooterRef" Then
                If ST(i).RefRows > MaxFRefRows Then MaxFRefRows = ST(i).RefRows
                If ST(i).RefRows < MinFRefRows Then MinFRefRows = ST(i).RefRows
                ReDim Preserve FP_Arr(UBound(FP_Arr) + 1)
                FP_Arr(UBound(FP_Arr)) = ST(i)
            End If
            If ST(i).SelType = "ColumnsLabels" Then
                PC_Sel = ST(i)
                IsHeaderCol = True
            End If
            If ST(i).SelType = "Title" Then TT_Sel = ST(i)
            If ST(i).SelType = "DetailColumn" Then
                ReDim Preserve Tary_Arr(UBound(Tary_Arr) + 1)
                Tary_Arr(UBound(Tary_Arr)) = ST(i)
            End If
            If ST(i).SelType = "DelSelectedRow" Then
                ReDim Preserve PF_Arr(UBound(PF_Arr) + 1)
                PF_Arr(UBound(PF_Arr)) = ST(i)
            End If
        Next i

        'Sort arrays based upon OrdNbr prior to output.

        Dim Sort_Row As Boolean
        ' Bubble sort by OrdNbr: passes repeat until one makes no swap. With zero or one element
        ' the For body never runs, so the first pass ends it.
        Sort_Row = False
        While Sort_Row = False
            Sort_Row = True
            For i = 1 To UBound(PH_Arr) - 1
                If PH_Arr(i).OrdNbr > PH_Arr(i + 1).OrdNbr Then
                    TSt = PH_Arr(i + 1)
                    PH_Arr(i + 1) = PH_Arr(i)
                    PH_Arr(i) = TSt
                    Sort_Row = False
                End If
            Next i
        End While

        ' Same bubble sort for footer selections, so TD_Arr and Fline are built in OrdNbr order.
        Sort_Row = False
        While Sort_Row = False
            Sort_Row = True
            For i = 1 To UBound(FP_Arr) - 1
                If FP_Arr(i).OrdNbr > FP_Arr(i + 1).OrdNbr Then
                    TSt = FP_Arr(i + 1)
                    FP_Arr(i + 1) = FP_Arr(i)
                    FP_Arr(i) = TSt
                    Sort_Row = False
                End If
            Next i
        End While

        ' The sizes match the selection counts of each group. Element i of a temp array holds the
        ' scraped text for element i of the matching selection array.
        ReDim TC_Arr(UBound(PH_Arr))    'TC_ carries header column names.
        ReDim CH_Temp(UBound(DH_Arr))
        ReDim TD_Arr(UBound(FP_Arr))    '_Temp arrays accumulate selcted data.
        ReDim TC_Temp(UBound(Tary_Arr)) 'TC_Temp = detail-column array where
        'elements defined for each col sel.
        PlusFile = UBound(PH_Arr) + UBound(Tary_Arr) + UBound(DH_Arr) +
                      UBound(FP_Arr)
        ReDim L_Arr(PlusFile)
        'above = arbitrary size that will be sufficient

        FileOpen(3, filex, OpenMode.Input)
        Try

        ' The working CSV goes to the InputFiles folder, with RndVal keeping its name distinct.
        ' The final copy goes to FSOutput with FileExtend. Both names come from the Title
        ' selection's text and label.
        CSVFileOutput = RootDirectory & "\InputFiles\" _
            & CleanFileName(TT_Sel.SelText & " " & TT_Sel.selLabel) & RndVal & ".csv"
        CSVFileOutput_Fin = FSOutput & "\" & CleanFileName(TT_Sel.SelText & " " & TT_Sel.selLabel) & FileExtend & ".csv"

        FileOpen(4, CSVFileOutput, OpenMode.Output)

        Removed_First_Line = False

        Find_End = False
        ' CSV_Size starts at the Short default of 0 and grows to the widest row span needed.
        ' Example: header offsets -3..2 give a span of 5, the detail max is 4, and there are no
        ' footer offsets, so CSV_Size = 5.
        If MaxRefRows - MinRefRows > CSV_Size Then CSV_Size = MaxRefRows - MinRefRows
        If MaxDRefRows > CSV_Size Then CSV_Size = MaxDRefRows
        If MaxFRefRows - MinFRefRows > CSV_Size Then CSV_Size = MaxFRefRows - MinFRefRows

        ' PlusI is the buffer slot of the line being classified. It is shifted down by the deepest
        ' negative offset so that slot PlusI + RefRows never drops below 2. Example: MinRefRows =
        ' -3 and MinFRefRows = -1 give PlusI = 5.
        If MinRefRows < MinFRefRows Then                        'Where header col begins furthest
            PlusI = 2 - MinRefRows                              'up, to left.
        Else
            PlusI = 2 - MinFRefRows
        End If

        ' Puts each selection's label in the column given by its OrdNbr, building the title bar
        ' that becomes the first CSV row.
        If UBound(PH_Arr) >= 1 Then                         'Identify ord nbr for v/ name
            For i = 1 To UBound(PH_Arr)                     'corresp. to each spec in SR.
                L_Arr(PH_Arr(i).OrdNbr) = PH_Arr(i).selLabel
            Next i
        End If
        If UBound(Tary_Arr) >= 1 Then
            For i = 1 To UBound(Tary_Arr)
                L_Arr(Tary_Arr(i).OrdNbr) = Tary_Arr(i).selLabel
            Next i
        End If
        If UBound(DH_Arr) >= 1 Then
            For i = 1 To UBound(DH_Arr)
                L_Arr(DH_Arr(i).OrdNbr) = DH_Arr(i).selLabel
            Next i
        End If
        If UBound(FP_Arr) >= 1 Then
            For i = 1 To UBound(FP_Arr)
                L_Arr(FP_Arr(i).OrdNbr) = FP_Arr(i).selLabel
            Next i
        End If
        For i = 1 To PlusFile               'Store title bar names for output file.
            'Here, adjust for *names* that are really data.
            If InStr(1, L_Arr(i), Chr(34), vbBinaryCompare) > 0 Then
                L_Arr(i) = Replace(L_Arr(i), Chr(34), Chr(34) & Chr(34))
            End If
            If InStr(1, L_Arr(i), ",", vbBinaryCompare) Then
                Print(4, Chr(34) & BlankOff(Trim(L_Arr(i))) & Chr(34) & ",")
            Else
                Print(4, BlankOff(Trim(L_Arr(i))) & ",")
            End If
        Next i

        ' Ends the title row. All data rows are written after it.
        PrintLine(4, "")                  '**** Test again.  Add to newer Pro calls

        'Initialize Pro(1,n) and Pro(2,n) for 2-row Pro array.  This code added 3/3/2006.

        PF_Sel_Len = CSV_Size + 20                   '**** TEST - supply Pro row number
        ' Pro is a sliding window of lines. Row 1 holds each line's classification and row 2 holds
        ' its padded text. New lines enter at slot PF_Sel_Len and shift down one slot per kept
        ' line, so a line reaches slot PlusI after PF_Sel_Len - PlusI more lines.
        ReDim Pro(2, PF_Sel_Len)
        Do
            Dim DelSelectedRow As Boolean
            pp = LineInput(3)
            ' Form-feed characters at either end of a line are removed so that page breaks do not
            ' shift column positions.
            If Right(pp, 1) = Chr(12) Then pp = Mid(pp, 1, Len(pp) - 1)
            If Left(pp, 1) = Chr(12) Then pp = Mid(pp, 2)
            ' Padding with 150 spaces lets Mid read fixed columns past the real end of a short
            ' line and get blanks instead of a truncated string.
            pp = pp & Space(150)
            DelSelectedRow = False
            ' A line matching any DelSelectedRow pattern is dropped completely. It never enters
            ' the Pro window, so it does not advance the buffer.
            If UBound(PF_Arr) >= 1 Then
                For i = 1 To UBound(PF_Arr)
                    If Mid(pp, PF_Arr(i).SelCol, PF_Arr(i).SelLen) = PF_Arr(i).SelText And PF_Arr(i).SelType = "DelSelectedRow" Then DelSelectedRow = True
                Next i
            End If

            If Not DelSelectedRow Then
                Dim FoundPForm As Boolean
                ' Classification starts empty each line. The tests below run in order and later
                ' matches overwrite earlier ones, so a blank line always ends up as "Blank Row".
                Pro(1, PF_Sel_Len) = ""         '**** TEST - Initialize row string.
                Pro(2, PF_Sel_Len) = ""         '****
                If LOP Then
                    If UBound(ListOfValues) = 0 Then    'Enter this block if ListOfValues not defined.
                        FoundPForm = True
                        For i = 1 To UBound(PD_Arr)
                            Blank_Test = PD_Arr(i).SelText
                            ' A literal "." or "/" in the pattern is replaced by the configured
                            ' DecimalSep or DateSep setting before comparing, so patterns follow
                            ' the report's separators.
                            If Blank_Test = "." Then
                                Blank_Test = GetFSISetting("DecimalSep")
                            End If
                            If Blank_Test = "/" Then
                                Blank_Test = GetFSISetting("DateSep")
                            End If
                            ' Without a value list, a line is a detail row only if every
                            ' DetailPivot cell matches its SelText exactly. One mismatch clears
                            ' FoundPForm.
                            If Mid(pp, PD_Arr(i).SelCol, _
                                 PD_Arr(i).SelLen) <> Blank_Test Then
                                FoundPForm = False      'Cell does not match.
                            End If
                        Next i
                        If FoundPForm Then Pro(1, PF_Sel_Len) = PD_Arr(1).SelType
                        'Just take first cell value of pivot detail row for PForm.

                    Else        '**********
                        ' With a value list, only the first DetailPivot cell is tested. It is
                        ' trimmed and compared case-insensitively against each listed value, and
                        ' any match marks the line.
                        For i = 1 To UBound(ListOfValues)
                            'Find and record what val from LOP is in Pro pline
                            If UCase(Trim(Mid(pp, PD_Arr(1).SelCol, PD_Arr(1).SelLen))) = _
                                UCase(Trim(ListOfValues(i))) Then
                                Pro(1, PF_Sel_Len) = PD_Arr(1).SelType
                            End If
                        Next i
                    End If      '==========

                End If

                'Watch out for cases with multiple pivot detail rows and no
                'LOP or ListOfValues option.

                If DetailPivotCol Then
                    ' One fixed cell equal to the HeaderPivot text marks the line as a header row.
                    ' This overrides a detail match.
                    If Mid(pp, PH_Sel.SelCol, PH_Sel.SelLen) _
                        = PH_Sel.SelText Then
                        'If every column in data row matches type of
                        'pivot detail check set, then set sel type.
                        Pro(1, PF_Sel_Len) = PH_Sel.SelType
                    End If
                End If

                If IsFooterCol Then
                    If Mid(pp, FP_Sel.SelCol, FP_Sel.SelLen) _
                        = FP_Sel.SelText Then
                        Pro(1, PF_Sel_Len) = FP_Sel.SelType
                    End If
                End If

                If IsHeaderCol Then
                    If Mid(pp, PC_Sel.SelCol, PC_Sel.SelLen) _
                        = PC_Sel.SelText Then
                        Pro(1, PF_Sel_Len) = PC_Sel.SelType
                    End If
                End If

                ' Any line that is all spaces after the form-feed cleanup is marked blank. This
                ' overrides every pattern match above.
                If Len(Trim(pp)) = 0 Then
                    Pro(1, PF_Sel_Len) = "Blank Row"
                End If

                Pro(2, PF_Sel_Len) = pp

                'Below:  try HeaderPivot move only when a legit column is present in SR.

                If Pro(1, PlusI) = "HeaderPivot" And UBound(PH_Arr) >= 1 Then
                    FileTotal = FileTotal + 1           'Contains estimate of how many
                    'Variables but gets *updated* Varcur.
                    For i = 1 To UBound(PH_Arr)
                        RowStatus = True
                        ' The row range is always passed lowest first. Positive offsets check from
                        ' PlusI down to the referenced line; negative offsets check from the
                        ' referenced line up to PlusI.
                        If PH_Arr(i).RefRows > 0 Then '2 possible cases to address here
                            RowStatus = ArrayRowStatus(PlusI, PlusI + PH_Arr(i).RefRows, "HeaderPivot")
                        Else
                            RowStatus = ArrayRowStatus(PlusI + PH_Arr(i).RefRows, PlusI, "HeaderPivot")
                        End If

                        ' A value is copied only when its line reaches the selection's last
                        ' column. Because of the padding this holds for lines up to 150 characters
                        ' shorter than that column.
                        If RowStatus And Len(Pro(2, PlusI + PH_Arr(i).RefRows)) >= PH_Arr(i).SelCol +
                                PH_Arr(i).SelLen - 1 Then
                            TC_Arr(i) = Mid(Pro(2, PlusI + PH_Arr(i).RefRows),
                                            PH_Arr(i).SelCol, PH_Arr(i).SelLen)
                        End If                  'Ensures that we are not abstracting
                    Next i                      'anything from the title or the
                End If                          'subtitle.  If Len stmt not there,
                'then some stray data could get into
                'scrape.  Example: "Accounts Receivable
                'Trial Balance as of . . " satisfies
                'the condition for being in "Column
                'Headers" block of text.

                If Pro(1, PlusI) = "DetailPivot" Then
                    ' Detail-column cells are read from the detail row itself. TC_Temp keeps its
                    ' previous value for any cell the line is too short to hold.
                    If UBound(Tary_Arr) >= 1 Then
                        For i = 1 To UBound(Tary_Arr)
                            If Len(Pro(2, PlusI)) >= Tary_Arr(i).SelCol +
                                 Tary_Arr(i).SelLen - 1 Then
                                TC_Temp(i) = Mid(Pro(2, PlusI),
                                            Tary_Arr(i).SelCol, Tary_Arr(i).SelLen)
                            End If
                        Next i
                    End If
                    If UBound(DH_Arr) >= 1 Then                         'Move detail pivot values
                        For i = 1 To UBound(DH_Arr)                     'into summary display
                            RowStatus = True
                            ' CH_Temp is cleared per detail row, so a row-ref value that fails its
                            ' checks is written as an empty cell rather than repeating an older
                            ' value.
                            CH_Temp(i) = ""
                            If DH_Arr(i).RefRows > 0 Then
                                ' Row refs look only below the detail row, from PlusI + 1 to PlusI
                                ' + RefRows, and use the "XX" type for the range check.
                                RowStatus = ArrayRowStatus(PlusI + 1, PlusI + DH_Arr(i).RefRows, "XX")
                            End If
                            If RowStatus And Len(Pro(2, PlusI + DH_Arr(i).RefRows) & spaces) >=
                                 DH_Arr(i).SelCol +
                                 DH_Arr(i).SelLen - 1 Then
                                ' The referenced line is skipped if its first 15 characters
                                ' contain ".p" or "Page:". This keeps page-heading lines from
                                ' being scraped as detail values.
                                If InStr(Mid(Pro(2, PlusI + DH_Arr(i).RefRows) _
                                       & spaces, 1, 15), ".p") = 0 And
                                    InStr(Mid(Pro(2, PlusI + DH_Arr(i).RefRows) _
                                           & spaces, 1, 15), "Page:") = 0 Then
                                    CH_Temp(i) =
                                        Mid(Pro(2, PlusI + DH_Arr(i).RefRows) _
                                            & spaces, DH_Arr(i).SelCol,
                                            DH_Arr(i).SelLen)
                                End If
                            End If
                        Next i
                    End If
                    ' Merges detail-column and detail-row-ref selections with their scraped text
                    ' into one list. The list is sorted by OrdNbr, and each value swaps together
                    ' with its selection so the pairs stay aligned.
                    ReDim DPpS(UBound(Tary_Arr) + UBound(DH_Arr))
                    ReDim DPc_Temp(UBound(Tary_Arr) + UBound(DH_Arr))
                    For i = 1 To UBound(Tary_Arr)                   'Add to TC_Temp
                        DPpS(i) = Tary_Arr(i)
                        DPc_Temp(i) = TC_Temp(i)
                    Next i
                    For i = 1 To UBound(DH_Arr)                     'Add to DPc_Temp
                        DPpS(i + UBound(Tary_Arr)) = DH_Arr(i)
                        DPc_Temp(i + UBound(Tary_Arr)) = CH_Temp(i)
                    Next i  'NOTE:  correctly assigns DPc_Temp to proper cell selection.
                    Sort_Row = False
                    While Sort_Row = False
                        Sort_Row = True
                        For i = 1 To UBound(DPpS) - 1
                            If DPpS(i).OrdNbr > DPpS(i + 1).OrdNbr Then
                                TSt = DPpS(i + 1)    'Sort using arraysort help file.
                                DPpS(i + 1) = DPpS(i)
                                DPpS(i) = TSt
                                TC_Test = DPc_Temp(i + 1)
                                DPc_Temp(i + 1) = DPc_Temp(i)
                                DPc_Temp(i) = TC_Test
                                Sort_Row = False
                            End If
                        Next i
                    End While
                    ' With no footer pivot, each detail row is written at once. Header,
                    ' detail-column and row-ref values are placed in L_Arr at their OrdNbr
                    ' columns, then every column is printed in order.
                    If IsFooterCol = False Then
                        For i = 1 To UBound(PH_Arr)         'Output l values.
                            ParseCellTx = Trim(TC_Arr(i))
                            ' A leading-zero number gets an apostrophe prefix so Excel keeps it as
                            ' text. Examples: "00123" becomes "'00123", while "0.5", "0,5", "0"
                            ' and date-like strings stay unchanged.
                            If (Not IsDate(ParseCellTx)) And IsNumeric(ParseCellTx) _
                                And Left(ParseCellTx, 1) = "0" _
                                And Not Mid(ParseCellTx, 2, 1) = "," _
                                And Not Mid(ParseCellTx, 2, 1) = "." _
                                And Not Trim(ParseCellTx) = "0" _
                                And WriteLeadingZeroes = "yes" Then
                                ParseCellTx = Chr(39) & ParseCellTx
                            End If                        'Watch out for previously blank
                            L_Arr(PH_Arr(i).OrdNbr) = ParseCellTx 'cells autofilled with
                        Next i                              'original #.
                        For i = 1 To UBound(Tary_Arr)       'Accumulating fields in DelA
                            ParseCellTx = Trim(TC_Temp(i))
                            If (Not IsDate(ParseCellTx)) And IsNumeric(ParseCellTx) _
                                And Left(ParseCellTx, 1) = "0" _
                                And Not Mid(ParseCellTx, 2, 1) = "," _
                                And Not Mid(ParseCellTx, 2, 1) = "." _
                                And Not Trim(ParseCellTx) = "0" _
                                And WriteLeadingZeroes = "yes" Then
                                ParseCellTx = Chr(39) & ParseCellTx
                            End If                                          'Modified 12/21/04
                            L_Arr(Tary_Arr(i).OrdNbr) = ParseCellTx
                        Next i
                        For i = 1 To UBound(DH_Arr)
                            ParseCellTx = Trim(CH_Temp(i))
                            If (Not IsDate(ParseCellTx)) And IsNumeric(ParseCellTx) _
                                And Left(ParseCellTx, 1) = "0" _
                                And Not Mid(ParseCellTx, 2, 1) = "," _
                                And Not Mid(ParseCellTx, 2, 1) = "." _
                                And Not Trim(ParseCellTx) = "0" _
                                And WriteLeadingZeroes = "yes" Then
                                ParseCellTx = Chr(39) & ParseCellTx
                            End If                                       'Modified 12/21/04
                            L_Arr(DH_Arr(i).OrdNbr) = ParseCellTx
                        Next i
                        For i = 1 To PlusFile
                            If InStr(1, L_Arr(i), Chr(34), vbBinaryCompare) > 0 Then
                                L_Arr(i) = Replace(L_Arr(i), Chr(34), Chr(34) & Chr(34))
                            End If
                            If InStr(1, L_Arr(i), ",", vbBinaryCompare) _
                                <> 0 Or InStr(1, L_Arr(i), Chr(34), vbBinaryCompare) <> 0 Then
                                Print(4, Chr(34) & L_Arr(i) & Chr(34) & ",")
                            Else
                                Print(4, L_Arr(i) & ",")
                            End If
                        Next i
                        PrintLine(4, "")
                        'Won't print anything unless PageNbr defined.
                    End If                                  'End of If for writing Dline vals
                    ' With a footer pivot, the detail row is not written yet. Its header,
                    ' detail-column and row-ref values are quoted as CSV and appended to DStr as
                    ' one record ending in "#@", to wait for the totals line.
                    If IsFooterCol Then                     'to Dfile.  Next, writing Fline
                        For i = 1 To UBound(PH_Arr)         'information to CSV_Temp file.
                            ParseCellTx = Trim(TC_Arr(i))
                            If (Not IsDate(ParseCellTx)) And IsNumeric(ParseCellTx) _
                                And Left(ParseCellTx, 1) = "0" _
                                And Not Mid(ParseCellTx, 2, 1) = "," _
                                And Not Mid(ParseCellTx, 2, 1) = "." _
                                And Not Trim(ParseCellTx) = "0" _
                                And WriteLeadingZeroes = "yes" Then
                                ParseCellTx = Chr(39) & ParseCellTx
                            End If
                            If InStr(1, ParseCellTx, Chr(34), vbBinaryCompare) > 0 Then
                                ParseCellTx = Replace(ParseCellTx, Chr(34), Chr(34) & Chr(34))
                            End If
                            If InStr(1, ParseCellTx, ",", vbBinaryCompare) > 0 Then
                                DStr = DStr & Chr(34) & ParseCellTx & Chr(34) & ","
                            Else
                                DStr = DStr & ParseCellTx & ","
                            End If
                        Next i
                        For i = 1 To UBound(Tary_Arr)
                            ParseCellTx = Trim(TC_Temp(i))
                            If (Not IsDate(ParseCellTx)) And IsNumeric(ParseCellTx) _
                                And Left(ParseCellTx, 1) = "0" _
                                And Not Mid(ParseCellTx, 2, 1) = "," _
                                And Not Mid(ParseCellTx, 2, 1) = "." _
                                And Not Trim(ParseCellTx) = "0" _
                                And WriteLeadingZeroes = "yes" Then
                                ParseCellTx = Chr(39) & ParseCellTx
                            End If
                            If InStr(1, ParseCellTx, Chr(34), vbBinaryCompare) > 0 Then
                                ParseCellTx = Replace(ParseCellTx, Chr(34), Chr(34) & Chr(34))
                            End If
                            If InStr(1, ParseCellTx, ",", vbBinaryCompare) > 0 Then
                                DStr = DStr & Chr(34) & ParseCellTx & Chr(34) & ","
                            Else
                                DStr = DStr & ParseCellTx & ","
                            End If
                        Next i
                        For i = 1 To UBound(DH_Arr)
                            ParseCellTx = Trim(CH_Temp(i))
                            If (Not IsDate(ParseCellTx)) And IsNumeric(ParseCellTx) _
                                And Left(ParseCellTx, 1) = "0" _
                                And Not Mid(ParseCellTx, 2, 1) = "," _
                                And Not Mid(ParseCellTx, 2, 1) = "." _
                                And Not Trim(ParseCellTx) = "0" _
                                And WriteLeadingZeroes = "yes" Then
                                ParseCellTx = Chr(39) & ParseCellTx
                            End If
                            If InStr(1, ParseCellTx, Chr(34), vbBinaryCompare) > 0 Then
                                ParseCellTx = Replace(ParseCellTx, Chr(34), Chr(34) & Chr(34))
                            End If
                            If InStr(1, ParseCellTx, ",", vbBinaryCompare) > 0 Then
                                DStr = DStr & Chr(34) & ParseCellTx & Chr(34) & ","
                            Else
                                DStr = DStr & ParseCellTx & ","
                            End If
                        Next i
                        ' The "#@" marker separates buffered records. The flush loop below uses it
                        ' to split DStr back into one record per output row.
                        DStr = DStr & "#@"
                    End If
                End If
                ' On a footer row, FP_Arr values are scraped from the lines around it into Fline,
                ' in OrdNbr order. Each buffered detail record gets the same Fline.
                If Pro(1, PlusI) = "FooterPivot" And UBound(FP_Arr) >= 1 Then
                    Fline = ""                                              'Add "totals"
                    For i = 1 To UBound(FP_Arr)                             'line.
                        RowStatus = True
                        If FP_Arr(i).RefRows > 0 Then
                            RowStatus = ArrayRowStatus(PlusI, PlusI + FP_Arr(i).RefRows, "FooterPivot")
                        Else
                            RowStatus = ArrayRowStatus(PlusI + FP_Arr(i).RefRows, PlusI, "FooterPivot")
                        End If
                        If RowStatus And Len(Pro(2, PlusI + FP_Arr(i).RefRows) & spaces) >=
                                FP_Arr(i).SelCol + FP_Arr(i).SelLen - 1 Then
                            'Totals *line* addition sections
                            TD_Arr(i) = Mid(Pro(2, PlusI + FP_Arr(i).RefRows), FP_Arr(i).SelCol, FP_Arr(i).SelLen)
                            ParseCellTx = Trim(TD_Arr(i))
                                If (Not IsDate(ParseCellTx)) And IsNumeric(ParseCellTx) _
                               And Left(ParseCellTx, 1) = "0" _
                               And Not Mid(ParseCellTx, 2, 1) = "," _
                               And Not Mid(ParseCellTx, 2, 1) = "." _
                               And Not Trim(ParseCellTx) = "0" _
                               And WriteLeadingZeroes = "yes" Then
                                    ParseCellTx = Chr(39) & ParseCellTx
                                End If
                            If InStr(1, ParseCellTx, Chr(34), vbBinaryCompare) > 0 Then
                                ParseCellTx = Replace(ParseCellTx, Chr(34), Chr(34) & Chr(34))
                            End If
                            If InStr(1, ParseCellTx, ",", vbBinaryCompare) > 0 Then
                                Fline = Fline & Chr(34) & ParseCellTx & Chr(34) & ","
                            Else
                                Fline = Fline & ParseCellTx & ","
                            End If
                        Else
                            Fline = Fline & ","
                        End If
                    Next i
                    'Write msg values to CSV file.***

                End If
                ' The flush needs more than 2 characters in DStr, so a footer row with no buffered
                ' detail writes nothing. Each record plus Fline forms MStr, and L_Arr is filled
                ' from successive NextVal calls in the same group order used to build it.
                If Pro(1, PlusI) = "FooterPivot" And Len(DStr) > 2 Then
                    FileTotalDF = FileTotalDF + 1
                    While Len(DStr) > 2          'The While loop here
                        MStr = Mid(DStr, 1, InStr(1, DStr, "#@") - 1) & Fline
                        'Fline inserted into place of Totals in CSV output.
                        If UBound(PH_Arr) > 0 Then               'data entry values
                            For i = 1 To UBound(PH_Arr)
                                L_Arr(PH_Arr(i).OrdNbr) = NextVal()
                            Next i
                        End If
                        If UBound(Tary_Arr) > 0 Then
                            For i = 1 To UBound(Tary_Arr)
                                L_Arr(Tary_Arr(i).OrdNbr) = NextVal()
                            Next i
                        End If
                        If UBound(DH_Arr) > 0 Then
                            For i = 1 To UBound(DH_Arr)
                                L_Arr(DH_Arr(i).OrdNbr) = NextVal()
                            Next i
                        End If
                        If UBound(FP_Arr) > 0 Then
                            For i = 1 To UBound(FP_Arr)
                                L_Arr(FP_Arr(i).OrdNbr) = NextVal()
                            Next i
                        End If
                        For i = 1 To PlusFile
                            If InStr(1, L_Arr(i), Chr(34), vbBinaryCompare) > 0 Then
                                L_Arr(i) = Replace(L_Arr(i), Chr(34), Chr(34) & Chr(34))
                            End If
                            If InStr(1, L_Arr(i), ",", vbBinaryCompare) > 0 Then
                                Print(4, Chr(34) & L_Arr(i) & Chr(34) & ",")
                            Else
                                Print(4, L_Arr(i) & ",")
                            End If
                        Next i
                        PrintLine(4, "")
                        ' The written record and its "#@" are cut from the front of DStr. Example:
                        ' "a,b,#@c,d,#@" becomes "c,d,#@", then empty, which ends the loop.
                        If Len(DStr) > 2 Then
                            DStr = Mid(DStr, InStr(1, DStr, "#@") + 2)
                        Else
                            DStr = "#@"
                        End If
                        ' TotalsRowFound is set the first time the footer flush count exceeds the
                        ' header-row count, and only when both header and footer pivots are
                        ' defined.
                        If DetailPivotCol And IsFooterCol And Not TotalsRowFound Then
                            If FileTotal < FileTotalDF Then
                                TotalsRowFound = True
                            End If
                        End If
                    End While                            'From here to end of While loop may
                    'contradict some earlier code in
                    'For block.
                    Fline = ""
                    DStr = ""
                End If
                ' Shifts the window down one slot. The oldest line falls out of slot 1, and slot
                ' PF_Sel_Len is freed for the next input line.
                For i = 2 To PF_Sel_Len                 '**** TEST **** Adjust the size for the li
                    Pro(1, i - 1) = Pro(1, i)
                    Pro(2, i - 1) = Pro(2, i)      'Input lines into Pro array and push array
                Next i                              'down as each new input line read in.***
            End If                              'End of If for skipping line when
        Loop Until EOF(3)               'selected by *DS command in SR file.

        ' Both the report and the working CSV close here, before the working CSV is reopened as
        ' input below.
        Finally
        FileClose(3)                      'Close input temp CSV output file.
        FileClose(4)                      'Close output file; write output
        End Try

        TmpFile = RootDirectory & "\InputFiles\tmp" & RndVal

        Dim temp As String
        FileOpen(6, TmpFile, OpenMode.Output)
        FileOpen(9, CSVFileOutput, OpenMode.Input)
        ' Rewrites the working CSV through a temp file, dropping the single trailing comma left on
        ' each line by the per-cell writes. The result is then copied back over the working file.
        While Not EOF(9)
            temp = LineInput(9)
            'Cuts off extra comma from end of line.
            If Mid(temp, Len(temp), 1) = "," Then
                temp = Mid(temp, 1, Len(temp) - 1)
            End If
            PrintLine(6, temp)
        End While
        FileClose(9)
        FileClose(6)

        FileCopy(TmpFile, CSVFileOutput)
        Kill(TmpFile)

        ' If copying to the output folder fails, the working CSV is not deleted. When logging is
        ' on, the routine name, current time and error message are appended to the runtime log.
        Try
            FileCopy(CSVFileOutput, CSVFileOutput_Fin)
            Kill(CSVFileOutput)
        Catch ex As Exception
            If GenerateLog = True Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Create_Excel")
                PrintLine(12, DateAndTime.Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        End Try

    End Sub


End Module
