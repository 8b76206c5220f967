Partial Module Module1
    ''' <summary>
    ''' Reads the report file named by filex line by line and sorts each line into a kind
    ''' (header, detail, footer, column labels or blank) by matching configured text at
    ''' configured positions. It writes one CSV row per detail line, built from values at fixed
    ''' column positions on that line and on lines a set number of rows away. Selections come
    ''' from ST starting at index 1. The output goes first to a working file under
    ''' RootDirectory\InputFiles, has trailing commas stripped, and is then copied to the
    ''' FSOutput folder.
    ''' </summary>
    Public Sub Create_Excel()

        'PURPOSE: Take the data extracted from the FS and create an Excel (CSV) file

        Dim LastCol As Long
        ' Holds the footer values for the current group, already quoted and comma-terminated;
        ' they are appended to every buffered detail row when a footer line arrives.
        Dim StOfRB As String
        ' Holds the current report line, padded with spaces after it is read.
        Dim You As String
        Dim I As Short
        Dim Cnt000 As Short
        Dim Cnt002 As Short
        Dim Cnt003 As Short
        Dim Cnt004 As Short
        Dim Cnt005 As Short
        Dim Cnt006 As Short
        Dim Cnt007 As Short
        Dim Cnt009 As Short
        Dim Cnt011 As Short
        Dim CntSorted1 As Short
        Dim C1 As Short
        Dim CNT012X As Short
        ' Holds the DetailRowRef selections. Like the other collection arrays it grows by
        ' ReDim Preserve and leaves element 0 unused, so UBound equals the number of entries.
        Dim RB() As SelSt
        Dim AllOK001 As Boolean
        Dim CVar As String
        Dim CVar1 As String
        Dim HeaderRow() As SelSt
        Dim AllOK003 As Boolean
        ' Never assigned before the checks below, so it starts at zero and ends as the largest
        ' of the header span, the detail reference depth and the footer span.
        Dim Maxrows As Short
        Dim MaxVar As Short
        Dim FooterRows() As SelSt
        Dim ColLab() As String
        Dim Col_Labels() As String
        Dim lines As Long
        Dim LineCnt As Long
        Dim FooterArray() As String
        Dim DetArr() As String
        Dim DetRbArr() As String
        Dim LimitRows As Boolean
        Dim Arr0() As SelSt
        ' Fifty spaces appended to a referenced line so Mid does not run past the end of a
        ' short line.
        Dim xy As String
        Dim PrtVal As String
        Dim ftrFull As Boolean
        Dim RecStatus As Boolean
        Dim ctr As Boolean
        Dim APVX As String
        ' Only the exact lowercase value yes turns on the apostrophe prefix that keeps leading
        ' zeros.
        Dim LeadZeroablk As String
        Dim SrtArr() As SelSt
        Dim Tmp1 As SelSt
        Dim TmpCol As String
        Dim SFTBCol() As String
        Dim Det() As SelSt
        Dim DelSelRow() As SelSt
        Dim Axe1vals As SelSt
        Dim FooterPivot As SelSt
        Dim CollabelsArr As SelSt
        Dim TitleSel As SelSt
        Dim DetailsColGotIt As Boolean
        Dim HeaderPivotGotIt As Boolean
        Dim FooterPivotGotIt As Boolean
        Dim ColLabelsGotIt As Boolean
        Dim AllIval As Boolean
        Dim redo As Boolean
        ' Buffers detail rows that wait for their footer. Each row is its comma-terminated
        ' fields followed by the #@ marker.
        Dim FullBreakS As String
        ' The index in the Pro window of the line being processed. Lines referenced with a
        ' negative RefRows sit below it and positive ones above it.
        Dim StartCol As Short
        Dim ValFrom As Short
        Dim ValTo As Short
        Dim ValFromf As Short
        Dim ValTof As Short
        ' The deepest positive RefRows among DetailPivot and DetailRowRef selections, so the
        ' window holds enough lines after a detail line.
        Dim Axe1ValuesRow As Short
        Dim indx As Integer

        ValTo = 0
        ValFrom = 0
        Axe1ValuesRow = 0
        ValTof = 0
        ValFromf = 0

        ReDim DelSelRow(0)
        ReDim FooterRows(0)
        ReDim HeaderRow(0)
        ReDim RB(0)
        ReDim Arr0(0)
        ReDim Det(0)

        HeaderPivotGotIt = False
        DetailsColGotIt = False
        FooterPivotGotIt = False
        ColLabelsGotIt = False

        xy = Space(50)
        lines = 0
        LineCnt = 0
        redo = False

        ' Read once before the loop and compared case-sensitively against yes in every
        ' leading-zero test.
        LeadZeroablk = GetFSISetting("LeadingZeroes")

        'Collect the selections by type
        For I = 1 To UBound(ST)
            ' Each selection goes into the array or single slot for its SelType. For the
            ' single-slot kinds (HeaderPivot, FooterPivot, ColumnsLabels, Title) a later entry
            ' overwrites an earlier one, while every DetailPivot is kept in Det.
            If ST(I).SelType = "DetailPivot" Then
                ReDim Preserve Det(UBound(Det) + 1)
                Det(UBound(Det)) = ST(I)
                DetailsColGotIt = True
                ' ListOfValues is reset to one empty slot, and CreateListOfValues called when it
                ' names a list, only for the first DetailPivot, so a later one keeps that list.
                If UBound(Det) = 1 Then ReDim ListOfValues(0)
                If Not ST(I).ListName = "" And UBound(Det) = 1 Then
                    CreateListOfValues(ST(I).ListName)
                End If
                If ST(I).RefRows > Axe1ValuesRow Then
                    Axe1ValuesRow = ST(I).RefRows
                End If
            End If
            If ST(I).SelType = "DetailRowRef" Then
                If ST(I).RefRows > Axe1ValuesRow Then
                    Axe1ValuesRow = ST(I).RefRows
                End If
                If ST(I).RefRows < ValTo Then
                    ValTo = ST(I).RefRows
                End If
                ReDim Preserve RB(UBound(RB) + 1)
                RB(UBound(RB)) = ST(I)
            End If
            If ST(I).SelType = "HeaderPivot" Then
                Axe1vals = ST(I)
                HeaderPivotGotIt = True
                ' ValFrom and ValTo start at zero, so ValFrom ends as the largest non-negative
                ' RefRows and ValTo as the most negative one across HeaderPivot and HeaderRef.
                ' For RefRows of -2 and 1 they become 1 and -2.
                If ST(I).RefRows > ValFrom Then
                    ValFrom = ST(I).RefRows
                End If
                If ST(I).RefRows < ValTo Then
                    ValTo = ST(I).RefRows
                End If
            End If
            If ST(I).SelType = "HeaderRef" Then
                If ST(I).RefRows > ValFrom Then
                    ValFrom = ST(I).RefRows
                End If
                If ST(I).RefRows < ValTo Then
                    ValTo = ST(I).RefRows
                End If
                ReDim Preserve HeaderRow(UBound(HeaderRow) + 1)
                HeaderRow(UBound(HeaderRow)) = ST(I)
            End If
            If ST(I).SelType = "FooterPivot" Then
                FooterPivot = ST(I)
                FooterPivotGotIt = True
            End If
            If ST(I).SelType = "FooterRef" Then
                ' Tracks the same span for footer references, kept separately in ValFromf and
                ' ValTof.
                If ST(I).RefRows > ValFromf Then
                    ValFromf = ST(I).RefRows
                End If
                If ST(I).RefRows < ValTof Then
                    ValTof = ST(I).RefRows
                End If
                ReDim Preserve FooterRows(UBound(FooterRows) + 1)
                FooterRows(UBound(FooterRows)) = ST(I)
            End If
            If ST(I).SelType = "ColumnsLabels" Then
                CollabelsArr = ST(I)
                ColLabelsGotIt = True
            End If
            If ST(I).SelType = "Title" Then
                TitleSel = ST(I)
            End If
            If ST(I).SelType = "DetailColumn" Then
                ReDim Preserve Arr0(UBound(Arr0) + 1)
                Arr0(UBound(Arr0)) = ST(I)
            End If
            If ST(I).SelType = "DelSelectedRow" Then
                ReDim Preserve DelSelRow(UBound(DelSelRow) + 1)
                DelSelRow(UBound(DelSelRow)) = ST(I)
            End If
        Next

        'Sort HeaderRef
        AllOK003 = False
        ' Bubble sort by OrdNbr starting at index 1, so the unused slot 0 is left alone. It
        ' repeats passes until one pass makes no swap.
        Do While AllOK003 = False
            AllOK003 = True
            For I = 1 To UBound(HeaderRow) - 1
                If HeaderRow(I).OrdNbr > HeaderRow(I + 1).OrdNbr Then
                    Tmp1 = HeaderRow(I + 1)
                    HeaderRow(I + 1) = HeaderRow(I)
                    HeaderRow(I) = Tmp1
                    AllOK003 = False
                End If
            Next
        Loop

        'Sort FooterRef
        Dim Temp12 As SelSt
        Dim NotSorted10 As Boolean
        NotSorted10 = False
        Do While NotSorted10 = False
            NotSorted10 = True
            ' Same sort for footer references. With zero or one entry the inner loop never
            ' runs, and the Do ends after a single pass.
            For CNT012X = 1 To UBound(FooterRows) - 1
                If FooterRows(CNT012X).OrdNbr > FooterRows(CNT012X + 1).OrdNbr Then
                    Temp12 = FooterRows(CNT012X + 1)
                    FooterRows(CNT012X + 1) = FooterRows(CNT012X)
                    FooterRows(CNT012X) = Temp12
                    NotSorted10 = False
                End If
            Next
        Loop

        ' The per-line value buffers share the index of their selection arrays, so ColLab(n)
        ' belongs to HeaderRow(n), DetArr(n) to Arr0(n), and so on.
        ReDim ColLab(UBound(HeaderRow))
        ReDim DetRbArr(UBound(RB))
        ReDim FooterArray(UBound(FooterRows))
        ReDim DetArr(UBound(Arr0))

        ' One output column per selection across the four column kinds. Every OrdNbr must lie
        ' within 1 to LastCol, or the Col_Labels assignments below throw.
        LastCol = UBound(HeaderRow) + UBound(Arr0) + UBound(RB) + UBound(FooterRows)

        ReDim Col_Labels(LastCol)

        Try
        ' Channel 3 stays open on the report until the read loop ends.
        FileOpen(3, filex, OpenMode.Input)

        ' The working file name uses RndVal and the final name uses FSOutput and FileExtend.
        ' Both are built from the Title selection's text and label through CleanFileName.
        CSVFileOutput = RootDirectory & "\InputFiles\" & CleanFileName(TitleSel.SelText & " " & TitleSel.selLabel) & RndVal & ".csv"
        CSVFileOutput_Fin = FSOutput & "\" & CleanFileName(TitleSel.SelText & " " & TitleSel.selLabel) & FileExtend & ".csv"

        FileOpen(4, CSVFileOutput, OpenMode.Output)
        AllOK001 = False

        LimitRows = False

        ' Maxrows becomes the widest window any selection needs. StartCol is 2 minus the more
        ' negative of ValTo and ValTof. With a HeaderRef at RefRows -3 and no negative footer
        ' reference, StartCol is 5 and Pro(.., 2) holds the line three before the one being
        ' processed.
        If ValFrom - ValTo > Maxrows Then Maxrows = ValFrom - ValTo
        If Axe1ValuesRow > Maxrows Then Maxrows = Axe1ValuesRow
        If ValFromf - ValTof > Maxrows Then Maxrows = ValFromf - ValTof
        If ValTo < ValTof Then StartCol = 2 - ValTo Else StartCol = 2 - ValTof

        ' Headings are placed by OrdNbr, not by selection kind, so the column order of the
        ' output follows OrdNbr alone.
        If UBound(HeaderRow) >= 1 Then
            For Cnt011 = 1 To UBound(HeaderRow)
                Col_Labels(HeaderRow(Cnt011).OrdNbr) = HeaderRow(Cnt011).selLabel
            Next
        End If
        If UBound(Arr0) >= 1 Then
            For Cnt011 = 1 To UBound(Arr0)
                Col_Labels(Arr0(Cnt011).OrdNbr) = Arr0(Cnt011).selLabel
            Next
        End If
        If UBound(RB) >= 1 Then
            For Cnt011 = 1 To UBound(RB)
                Col_Labels(RB(Cnt011).OrdNbr) = RB(Cnt011).selLabel
            Next
        End If
        If UBound(FooterRows) >= 1 Then
            For Cnt011 = 1 To UBound(FooterRows)
                Col_Labels(FooterRows(Cnt011).OrdNbr) = FooterRows(Cnt011).selLabel
            Next
        End If

        '************* Add Header row
        For I = 1 To LastCol
            If InStr(1, Col_Labels(I), Chr(34)) > 0 Then
                Col_Labels(I) = Replace(Col_Labels(I), Chr(34), Chr(34) & Chr(34))
            End If
            If InStr(1, Col_Labels(I), ",") Then
                Print(4, Chr(34) & BlankOff(Trim(Col_Labels(I))) & Chr(34) & ",")
            Else
                Print(4, BlankOff(Trim(Col_Labels(I))) & ",")
            End If
        Next

        PrintLine(4, "")

        ' The window keeps 20 slots beyond the widest span. A new line enters at MaxVar and
        ' moves down one slot per kept line, so it reaches StartCol MaxVar minus StartCol kept
        ' lines after it was read.
        MaxVar = Maxrows + 20

        ' Pro(1, n) holds the kind of a line and Pro(2, n) its padded text. Index 0 is not
        ' used in either dimension.
        ReDim Pro(2, MaxVar)
        Do
            You = LineInput(3)
            ' A form feed at either end of the line is dropped so it does not shift the fixed
            ' column positions.
            If Right(You, 1) = vbFormFeed Then
                You = Mid(You, 1, Len(You) - 1)
            End If
            If Left(You, 1) = vbFormFeed Then
                You = Mid(You, 2)
            End If
            ' Padding with 150 spaces lets Mid take any field lying up to 150 characters past
            ' the end of the line without coming up short.
            You = You & Space(150)
            ctr = False
            ' A line whose text at a DelSelectedRow position equals that selection's SelText
            ' is dropped entirely. It is not classified or written and does not advance the
            ' window, so RefRows offsets count only kept lines.
            If UBound(DelSelRow) >= 1 Then 'has delselectedRow been defined??
                For I = 1 To UBound(DelSelRow)
                    If Mid(You, DelSelRow(I).SelCol, DelSelRow(I).SelLen) = DelSelRow(I).SelText And DelSelRow(I).SelType = "DelSelectedRow" Then
                        ctr = True
                    End If
                Next I
            End If
            If ctr = False Then
                Pro(1, MaxVar) = ""
                Pro(2, MaxVar) = ""
                ' Later checks overwrite earlier ones, so the effective priority is blank
                ' line, then column labels, then footer pivot, then header pivot, then detail
                ' pivot.
                If DetailsColGotIt Then
                    ' Without a value list, every DetailPivot must match exactly, untrimmed,
                    ' at its own position. A SelText of a single dot or slash is first
                    ' replaced by the configured decimal or date separator.
                    If UBound(ListOfValues) = 0 Then
                        AllIval = True
                        For I = 1 To UBound(Det)
                            CVar1 = Det(I).SelText
                            If CVar1 = "." Then CVar1 = GetFSISetting("DecimalSep")
                            If CVar1 = "/" Then CVar1 = GetFSISetting("DateSep")
                            If Mid(You, Det(I).SelCol, Det(I).SelLen) <> CVar1 Then
                                AllIval = False
                            End If
                        Next
                        If AllIval Then
                            Pro(1, MaxVar) = Det(1).SelType
                        End If
                    Else
                        ' With a value list only the first DetailPivot is used. Its field,
                        ' trimmed and upper-cased, must equal one list entry compared the same
                        ' way.
                        For I = 1 To UBound(ListOfValues)
                            If UCase(Trim(Mid(You, Det(1).SelCol, Det(1).SelLen))) = UCase(Trim(ListOfValues(I))) Then
                                Pro(1, MaxVar) = Det(1).SelType
                            End If
                        Next
                    End If
                End If
                ' Header, footer and column-label markers are compared with both sides
                ' trimmed, unlike the untrimmed DetailPivot match.
                If HeaderPivotGotIt Then
                    If Trim(Mid(You, Axe1vals.SelCol, Axe1vals.SelLen)) = Trim(Axe1vals.SelText) Then
                        Pro(1, MaxVar) = Axe1vals.SelType
                    End If
                End If
                If FooterPivotGotIt Then
                    If Trim(Mid(You, FooterPivot.SelCol, FooterPivot.SelLen)) = Trim(FooterPivot.SelText) Then
                        Pro(1, MaxVar) = FooterPivot.SelType
                    End If
                End If
                If ColLabelsGotIt Then
                    If Trim(Mid(You, CollabelsArr.SelCol, CollabelsArr.SelLen)) = Trim(CollabelsArr.SelText) Then
                        Pro(1, MaxVar) = CollabelsArr.SelType
                    End If
                End If
                ' The padded line trims to empty only when the line read had nothing but
                ' spaces.
                If Len(Trim(You)) = 0 Then
                    Pro(1, MaxVar) = "Blank Row"
                End If
                ' The new line always enters the top slot, and only the line at StartCol is
                ' acted on below.
                Pro(2, MaxVar) = You

                ' On a header pivot line, each HeaderRef value is taken from the line RefRows
                ' away. The lines counter counts these header lines.
                If Pro(1, StartCol) = "HeaderPivot" And UBound(HeaderRow) >= 1 Then
                    lines = lines + 1
                    For Cnt011 = 1 To UBound(HeaderRow)
                        ColLab(Cnt011) = ""
                        RecStatus = True
                        ' ArrayRowStatus always gets the lower index first. With StartCol 5,
                        ' RefRows 2 passes 5 to 7 and RefRows -2 passes 3 to 5.
                        If HeaderRow(Cnt011).RefRows > 0 Then
                            RecStatus = ArrayRowStatus(StartCol, StartCol + HeaderRow(Cnt011).RefRows, "HeaderPivot")
                        Else
                            RecStatus = ArrayRowStatus(StartCol + HeaderRow(Cnt011).RefRows, StartCol, "HeaderPivot")
                        End If

                        '*** Get the Caption
                        If RecStatus And Not Len(Pro(2, StartCol + HeaderRow(Cnt011).RefRows)) < HeaderRow(Cnt011).SelCol + HeaderRow(Cnt011).SelLen - 1 Then
                            ' The caption stays blank when any line from the pivot up to the
                            ' referenced line is a column-label or detail line. For a negative
                            ' RefRows the For below counts down from a higher start with step
                            ' 1 and runs no pass, so ftrFull stays True.
                            ftrFull = True
                            For indx = StartCol To StartCol + HeaderRow(Cnt011).RefRows
                                If Pro(1, indx) = "ColumnsLabels" Or Pro(1, indx) = "DetailPivot" Then
                                    ftrFull = False
                                End If
                            Next
                            If ftrFull Then
                                ' ColLab is reset only on a header pivot line, so these
                                ' captions carry over to every detail line until the next
                                ' header.
                                ColLab(Cnt011) = Mid(Pro(2, StartCol + HeaderRow(Cnt011).RefRows), HeaderRow(Cnt011).SelCol, HeaderRow(Cnt011).SelLen)
                            End If
                        End If
                    Next
                End If

                ' A detail pivot line yields one output row, with DetailColumn fields from the
                ' line itself and DetailRowRef fields from lines RefRows away.
                If Pro(1, StartCol) = "DetailPivot" Then
                    'Get the DetailColumn Pivot Values
                    If UBound(Arr0) >= 1 Then                  'See if DetailColumn are defined
                        For Cnt006 = 1 To UBound(Arr0)       'Loop for each Column defined
                            If Len(Pro(2, StartCol)) >= Arr0(Cnt006).SelCol + Arr0(Cnt006).SelLen - 1 Then  'Avoid empty strings.
                                DetArr(Cnt006) = Mid(Pro(2, StartCol), Arr0(Cnt006).SelCol, Arr0(Cnt006).SelLen)
                            End If
                        Next
                    End If

                    'Get the DetailRowRef Pivot Values
                    If UBound(RB) >= 1 Then
                        For Cnt007 = 1 To UBound(RB)
                            RecStatus = True
                            ' Each row-ref value starts empty, so a field that fails either
                            ' check below is written as an empty column.
                            DetRbArr(Cnt007) = ""
                            ' Only a positive reference is checked with ArrayRowStatus, over
                            ' the lines after the pivot. A zero or negative RefRows is read
                            ' without that check.
                            If RB(Cnt007).RefRows > 0 Then
                                RecStatus = ArrayRowStatus(StartCol + 1, StartCol + RB(Cnt007).RefRows, "XX")
                            End If
                            If RecStatus And Not Len(Pro(2, StartCol + RB(Cnt007).RefRows) & xy) < RB(Cnt007).SelCol + RB(Cnt007).SelLen - 1 Then  'Avoid problems when you make mid$.
                                ' The referenced line is skipped, leaving the value empty,
                                ' when its first 15 characters contain .p or Page:.
                                If InStr(Mid$(Pro(2, StartCol + RB(Cnt007).RefRows) & xy, 1, 15), ".p") = 0 And InStr(Mid$(Pro(2, StartCol + RB(Cnt007).RefRows) & xy, 1, 15), "Page:") = 0 Then
                                    DetRbArr(Cnt007) = Mid(Pro(2, StartCol + RB(Cnt007).RefRows) & xy, RB(Cnt007).SelCol, RB(Cnt007).SelLen)
                                End If
                            End If
                        Next
                    End If

                    ReDim SrtArr(UBound(Arr0) + UBound(RB))
                    ReDim SFTBCol(UBound(Arr0) + UBound(RB))
                    For CntSorted1 = 1 To UBound(Arr0)
                        SrtArr(CntSorted1) = Arr0(CntSorted1)
                        SFTBCol(CntSorted1) = DetArr(CntSorted1)
                    Next
                    For CntSorted1 = 1 To UBound(RB)
                        SrtArr(CntSorted1 + UBound(Arr0)) = RB(CntSorted1)
                        SFTBCol(CntSorted1 + UBound(Arr0)) = DetRbArr(CntSorted1)
                    Next

                    AllOK003 = False
                    Do While AllOK003 = False
                        AllOK003 = True
                        For Cnt000 = 1 To UBound(SrtArr) - 1
                            If SrtArr(Cnt000).OrdNbr > SrtArr(Cnt000 + 1).OrdNbr Then
                                Tmp1 = SrtArr(Cnt000 + 1)
                                SrtArr(Cnt000 + 1) = SrtArr(Cnt000)
                                SrtArr(Cnt000) = Tmp1
                                TmpCol = SFTBCol(Cnt000 + 1)
                                SFTBCol(Cnt000 + 1) = SFTBCol(Cnt000)
                                SFTBCol(Cnt000) = TmpCol
                                AllOK003 = False
                            End If
                        Next
                    Loop

                    ' Without a footer pivot, each detail line is written at once. Col_Labels
                    ' is reused as the row buffer and filled by OrdNbr, overwriting the
                    ' heading text.
                    If Not FooterPivotGotIt Then
                        'Write the detail line straight to the CSV file
                        For I = 1 To UBound(HeaderRow)
                            CVar = Trim(ColLab(I))
                            ' Leading-zero rule: a non-date numeric value that starts with 0,
                            ' whose second character is not a comma or dot and which is not
                            ' just 0, gets an apostrophe prefix when the setting is yes. So
                            ' 00123 becomes '00123, while 0.5 and 0 stay unchanged.
                            If Not IsDate(CVar) And IsNumeric(CVar) And Left(CVar, 1) = "0" And Not Mid(CVar, 2, 1) = "," And Not Mid(CVar, 2, 1) = "." And Not Trim(CVar) = "0" And LeadZeroablk = "yes" Then
                                CVar = "'" & CVar
                            End If
                            Col_Labels(HeaderRow(I).OrdNbr) = CVar
                        Next
                        For I = 1 To UBound(Arr0)
                            CVar = Trim(DetArr(I))
                            If Not IsDate(CVar) And IsNumeric(CVar) And Left(CVar, 1) = "0" And Not Mid(CVar, 2, 1) = "," And Not Mid(CVar, 2, 1) = "." And Not Trim(CVar) = "0" And LeadZeroablk = "yes" Then
                                CVar = "'" & CVar
                            End If
                            Col_Labels(Arr0(I).OrdNbr) = CVar
                        Next
                        For I = 1 To UBound(RB)
                            CVar = Trim(DetRbArr(I))
                            If Not IsDate(CVar) And IsNumeric(CVar) And Left(CVar, 1) = "0" And Not Mid(CVar, 2, 1) = "," And Not Mid(CVar, 2, 1) = "." And Not Trim(CVar) = "0" And LeadZeroablk = "yes" Then
                                CVar = "'" & CVar
                            End If
                            Col_Labels(RB(I).OrdNbr) = CVar
                        Next
                        ' Uses the same quote doubling and comma quoting as the heading row,
                        ' but without BlankOff and Trim, because the values were trimmed when
                        ' gathered.
                        For I = 1 To LastCol
                            If InStr(1, Col_Labels(I), Chr(34)) > 0 Then
                                Col_Labels(I) = Replace(Col_Labels(I), Chr(34), Chr(34) & Chr(34))
                            End If
                            If InStr(1, Col_Labels(I), ",") > 0 Then
                                Print(4, Chr(34) & Col_Labels(I) & Chr(34) & ",")
                            Else
                                Print(4, Col_Labels(I) & ",")
                            End If
                        Next
                        PrintLine(4, "")
                    End If

                    ' With a footer pivot, the row is built as text in FullBreakS instead and
                    ' waits for the footer line to supply its values. Each field gets its
                    ' leading-zero prefix, quote doubling and comma quoting now.
                    If FooterPivotGotIt Then
                        '******************
                        '***LOOP FOR HEADER COLUMNS ON PAGE
                        '******************
                        For Cnt002 = 1 To UBound(HeaderRow)
                            CVar = Trim(ColLab(Cnt002))
                            If Not IsDate(CVar) And IsNumeric(CVar) And Left(CVar, 1) = "0" And Not Mid(CVar, 2, 1) = "," And Not Mid(CVar, 2, 1) = "." And Not Trim(CVar) = "0" And LeadZeroablk = "yes" Then
                                CVar = "'" & CVar
                            End If

                            'Handle " like a regular text character
                            If InStr(1, CVar, Chr(34)) > 0 Then
                                CVar = Replace(CVar, Chr(34), Chr(34) & Chr(34))
                            End If

                            If InStr(1, CVar, ",") > 0 Then
                                FullBreakS = FullBreakS & Chr(34) & CVar & Chr(34) & ","
                            Else
                                FullBreakS = FullBreakS & CVar & ","
                            End If
                        Next Cnt002

                        '******************
                        '**** LOOP FOR DETAIL COLUMNS
                        '******************
                        For Cnt003 = 1 To UBound(Arr0)
                            CVar = Trim(DetArr(Cnt003))
                            If Not IsDate(CVar) And IsNumeric(CVar) And Left(CVar, 1) = "0" And Not Mid(CVar, 2, 1) = "," And Not Mid(CVar, 2, 1) = "." And Not Trim(CVar) = "0" And LeadZeroablk = "yes" Then
                                CVar = "'" & CVar
                            End If

                            'Handle " like a regular text character
                            If InStr(1, CVar, Chr(34)) > 0 Then
                                CVar = Replace(CVar, Chr(34), Chr(34) & Chr(34))
                            End If

                            If InStr(1, CVar, ",") > 0 Then
                                FullBreakS = FullBreakS & Chr(34) & CVar & Chr(34) & ","
                            Else
                                FullBreakS = FullBreakS & CVar & ","
                            End If
                        Next Cnt003

                        '******************
                        '**** LOOP FOR DETAILRB COLUMNS
                        '******************
                        For Cnt004 = 1 To UBound(RB)
                            CVar = Trim(DetRbArr(Cnt004))
                            If Not IsDate(CVar) And IsNumeric(CVar) And Left(CVar, 1) = "0" And Not Mid(CVar, 2, 1) = "," And Not Mid(CVar, 2, 1) = "." And Not Trim(CVar) = "0" And LeadZeroablk = "yes" Then
                                CVar = "'" & CVar
                            End If

                            'Handle " like a regular text character
                            If InStr(1, CVar, Chr(34)) > 0 Then
                                CVar = Replace(CVar, Chr(34), Chr(34) & Chr(34))
                            End If

                            If InStr(1, CVar, ",") > 0 Then
                                FullBreakS = FullBreakS & Chr(34) & CVar & Chr(34) & ","
                            Else
                                FullBreakS = FullBreakS & CVar & ","
                            End If
                        Next Cnt004

                        ' The #@ marker closes this detail row, so several rows can queue
                        ' before one footer.
                        FullBreakS = FullBreakS & "#@"
                    End If
                End If

                'Manage the FullBreakS & writes to CSV file

                If Pro(1, StartCol) = "FooterPivot" And UBound(FooterRows) >= 1 Then
                    ' On a footer pivot line, each FooterRef value is read RefRows away, with
                    ' the same low-to-high ArrayRowStatus range as the header.
                    StOfRB = ""
                    For Cnt005 = 1 To UBound(FooterRows)       ' Loop for each Column defined
                        RecStatus = True
                        If FooterRows(Cnt005).RefRows > 0 Then
                            RecStatus = ArrayRowStatus(StartCol, StartCol + FooterRows(Cnt005).RefRows, "FooterPivot")
                        Else
                            RecStatus = ArrayRowStatus(StartCol + FooterRows(Cnt005).RefRows, StartCol, "FooterPivot")
                        End If
                        If RecStatus And Not Len(Pro(2, StartCol + FooterRows(Cnt005).RefRows) & xy) < FooterRows(Cnt005).SelCol + FooterRows(Cnt005).SelLen - 1 Then  'Avoid problems when you make mid$.
                            FooterArray(Cnt005) = Mid(Pro(2, StartCol + FooterRows(Cnt005).RefRows), FooterRows(Cnt005).SelCol, FooterRows(Cnt005).SelLen)
                            CVar = Trim(FooterArray(Cnt005))

                            If Not IsDate(CVar) And IsNumeric(CVar) And Left(CVar, 1) = "0" And Not Mid(CVar, 2, 1) = "," And Not Mid(CVar, 2, 1) = "." And Not Trim(CVar) = "0" And LeadZeroablk = "yes" Then
                                CVar = "'" & CVar
                            End If

                            'Handle " like a regular text character
                            If InStr(1, CVar, Chr(34)) > 0 Then
                                CVar = Replace(CVar, Chr(34), Chr(34) & Chr(34))
                            End If

                            If InStr(1, CVar, ",") > 0 Then
                                StOfRB = StOfRB & Chr(34) & CVar & Chr(34) & ","
                            Else
                                StOfRB = StOfRB & CVar & ","
                            End If
                        Else
                            StOfRB = StOfRB & ","
                        End If
                    Next
                End If

                ' Output happens only when a footer line arrives with at least one buffered
                ' row. Each buffered row is written once, with the same footer values
                ' appended.
                If Pro(1, StartCol) = "FooterPivot" And Len(FullBreakS) > 2 Then    'Begin Prints out the data

                    LineCnt = LineCnt + 1

                    ' Each pass writes one buffered row. For FullBreakS a,b,#@c,d,#@ the first
                    ' pass writes a,b plus the footer values and cuts to c,d,#@. The second
                    ' pass writes that row and cuts to empty, which ends the loop.
                    Do While Len(FullBreakS) > 2

                        ' MStr holds the current row's fields followed by the footer fields.
                        ' The NextVal calls below run in the same header, detail, row-ref,
                        ' footer order in which those fields were appended.
                        MStr = Mid(FullBreakS, 1, InStr(1, FullBreakS, "#@") - 1) & StOfRB

                        '  This is writing for the next line on the list.
                        If UBound(HeaderRow) > 0 Then
                            For Cnt002 = 1 To UBound(HeaderRow)       'Loop for each Column defined
                                Col_Labels(HeaderRow(Cnt002).OrdNbr) = NextVal()
                            Next Cnt002
                        End If
                        If UBound(Arr0) > 0 Then
                            For Cnt003 = 1 To UBound(Arr0)       'Loop for each Column defined
                                Col_Labels(Arr0(Cnt003).OrdNbr) = NextVal()
                            Next Cnt003
                        End If
                        If UBound(RB) > 0 Then
                            For Cnt007 = 1 To UBound(RB)       'Loop for each Column defined
                                Col_Labels(RB(Cnt007).OrdNbr) = NextVal()
                            Next Cnt007
                        End If
                        If UBound(FooterRows) > 0 Then
                            For Cnt005 = 1 To UBound(FooterRows)       'Loop for each Column defined
                                Col_Labels(FooterRows(Cnt005).OrdNbr) = NextVal()
                            Next Cnt005
                        End If
                        For Cnt009 = 1 To LastCol          'Loop for each row and col in spreadsheet
                            If InStr(1, Col_Labels(Cnt009), Chr(34)) > 0 Then
                                Col_Labels(Cnt009) = Replace(Col_Labels(Cnt009), Chr(34), Chr(34) & Chr(34))
                            End If
                            If InStr(1, Col_Labels(Cnt009), ",") > 0 Then
                                Print(4, Chr(34) & Col_Labels(Cnt009) & Chr(34) & ",")
                            Else
                                Print(4, Col_Labels(Cnt009) & ",")
                            End If
                        Next Cnt009

                        PrintLine(4, "")                      'To endline and start a new row

                        If Not Len(FullBreakS) <= 2 Then    'Cut the first line of the FullBreak
                            FullBreakS = Mid(FullBreakS, InStr(1, FullBreakS, "#@") + 2)
                        Else
                            FullBreakS = "#@"
                        End If

                        If HeaderPivotGotIt And FooterPivotGotIt And Not redo Then
                            If lines < LineCnt Then
                                redo = True
                            End If
                        End If

                    Loop
                    ' Clearing both buffers starts the next footer group empty. Detail rows
                    ' still in FullBreakS when reading stops are never written, because only a
                    ' footer line writes them.
                    StOfRB = ""
                    FullBreakS = ""
                End If

                'Copy the next item down the list to the present item
                For C1 = 2 To MaxVar
                    Pro(1, C1 - 1) = Pro(1, C1)
                    Pro(2, C1 - 1) = Pro(2, C1)
                Next
            End If
        Loop Until EOF(3)
        Finally
        FileClose(3)        'Reports File
        FileClose(4)        'CSV File
        End Try

        '********************
        ' SECTION   Copy to Excel file
        '********************
        APVX = RootDirectory & "\InputFiles\tmp" & RndVal 'need this to kill and copy otherwise you get file not found error at resave stage

        ' Rewrites the working CSV line by line into the temporary file APVX with the last
        ' trailing comma of each line removed. The result is then copied back over the working
        ' file and the temporary file is deleted.
        FileOpen(6, APVX, OpenMode.Output)
        FileOpen(9, CSVFileOutput, OpenMode.Input)

        Do Until EOF(9)
            PrtVal = LineInput(9)
            If Mid(PrtVal, Len(PrtVal), 1) = "," Then
                PrtVal = Mid(PrtVal, 1, Len(PrtVal) - 1)
            End If
            PrintLine(6, PrtVal)
        Loop
        FileClose(9)
        FileClose(6)

        FileCopy(APVX, CSVFileOutput)   'Copy the tmp anti blank col file back
        Kill(APVX)

        Try
            ' If the copy to FSOutput fails, Kill is not reached, so the working file stays
            ' under InputFiles. The error is logged only when GenerateLog is set.
            FileCopy(CSVFileOutput, CSVFileOutput_Fin)
            Kill(CSVFileOutput)
        Catch exc As Exception
            If GenerateLog Then
                ' The log is opened for append on channel 12 and closed at once, so each
                ' failure adds a timestamp line and the exception message.
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Create Excel - " & Now)
                PrintLine(12, exc.Message)
                FileClose(12)
            End If
        End Try
    End Sub
End Module
