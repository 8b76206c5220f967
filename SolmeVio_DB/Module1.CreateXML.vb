Partial Module Module1

    ''' <summary>
    ''' Makes one pass over the print file named by filex, keeping the most recent lines in the
    ''' sliding window Pro. Each line is classified as it arrives, and is examined later, once it
    ''' reaches slot SkipPivot, together with the lines above and below it at the configured RefRows
    ''' offsets. The XML is written through file number 5 to a temporary file, which is copied to
    ''' FSOutput after the input loop ends.
    ''' </summary>
    Sub CreateXML()

        Dim iMaxLines As Short
        ' iStartDetail ends as the most negative HeaderPivot, HeaderRef or DetailRowRef offset,
        ' and iMaxColUnit as the most negative FooterRef offset. Both start at zero and are only
        ' ever lowered, so neither is ever positive.
        Dim iStartDetail, iMaxColUnit, iMaxRefUnit As Short
        Dim J, iLastLine As Short
        Dim iDrain As Short
        ' MaxUnitsInColumn keeps the largest header offset; together with iStartDetail it gives
        ' the vertical span that header references cover.
        Dim MaxUnitsInColumn As Short
        Dim EndDetail As Short

        'Intialize Number of units in column
        MaxUnitsInColumn = 0
        ' EndDetail keeps the largest RefRows among DetailPivot and DetailRowRef entries, which is
        ' how far below a detail row the window must reach.
        EndDetail = 0
        iMaxColUnit = 0
        iMaxRefUnit = 0


        'Intialize Tables
        Dim HeaderRefArray(0) As SelSt
        ' Each array is created with one element, so index 0 is a placeholder and entries are
        ' appended from index 1. A UBound of 0 therefore means no entry of that kind was
        ' configured.
        Dim FooterRefArray(0) As SelSt
        Dim DelSelectedRowArray(0) As SelSt
        Dim DetailRowRefArray(0) As SelSt
        Dim DetailColumnArray(0) As SelSt

        'Intialize Array holding detail values after each pass on print file
        Dim DetailColumnString() As String
        ' Each string array runs parallel to its SelSt array: slot J holds the text extracted for
        ' configuration entry J on the current pass.
        Dim DetailRowRefString() As String
        Dim HeaderRefString() As String
        Dim FooterRefString() As String
        Dim DetailLabels() As String

        'Intialize Labels for pivots selection types
        Dim HeaderPivotLabel As SelSt
        Dim FooterPivotLabel As SelSt
        Dim ColumnsLabelsLbl As SelSt
        Dim TitleLabel As SelSt


        ' The status flags record whether a marker of that kind exists in ST, so line
        ' classification only tests configured markers.
        Dim HeaderPivotStatus As Boolean
        Dim FooterPivotStatus As Boolean
        Dim ColumnsLabelsStatus As Boolean
        Dim DetailSectionStatus As Boolean
        Dim LogHeaderDetail As Boolean

        'Initialize detail array
        Dim DetailSelectionTypes(0) As SelSt
        Dim DetailSection As String
        ' DetailSection is appended to referenced row text before measuring and slicing. A window
        ' slot not yet filled by any line then yields spaces instead of a string too short for the
        ' column.
        DetailSection = Space(50)


        Dim EndStringLen, TotalNbrPivots, CountPivot As Long
        ' TotalNbrPivots counts heading pivots handled and CountPivot counts footer pivots; they
        ' are compared only to set ReachEnd.
        TotalNbrPivots = 0
        CountPivot = 0
        Dim ReachEnd As Boolean
        ReachEnd = False
        ' FirstLoop turns True once a subreport has been opened, FooterPending is True while a
        ' heading still awaits its footer, and FirstLap stays True until the first labels-only
        ' subreport is written.
        Dim FirstLap, FirstLoop, FooterPending As Boolean
        ' SkipPivot is the Pro index of the row under examination; lower indices hold earlier
        ' lines and higher indices later ones.
        Dim SkipPivot As Short
        Dim temp3 As SelSt
        Dim NotDone As Boolean
        Dim CheckRow As Boolean
        Dim TitleNotFound As Boolean
        Dim CondExist As Boolean
        Dim iCompteur As Integer
        Dim Line As String
        Dim Header2 As String

        'Creation of Detail Columns and References
        Dim LevelRow As Integer = 1
        Dim EndDetailPage As Boolean = False
        Dim StartExec, LineBlankAfter As Boolean
        Dim Temp4() As SelSt
        Dim Temp5() As String
        Dim Temp6 As String
        Dim Temp As String
        Dim errExc As Exception


        'Parse selection column
        For J = LevelRow To UBound(ST)
            'Put Counters on Header Row within ST if Selection type is DetailPivot and ListOfValues selectedistOfValues(0)
            If ST(J).SelType = "DetailPivot" Then
                ' Every DetailPivot entry is appended. With no list of values, a line counts as a
                ' detail row only when all of them match.
                ReDim Preserve DetailSelectionTypes(UBound(DetailSelectionTypes) + 1)
                DetailSelectionTypes(UBound(DetailSelectionTypes)) = ST(J)
                DetailSectionStatus = True
                ' ListOfValues is emptied, and refilled when it names a list, only for the first
                ' DetailPivot entry; later DetailPivot entries leave the list as it is.
                If UBound(DetailSelectionTypes) = 1 Then ReDim ListOfValues(0)
                If ST(J).ListName <> "" And UBound(DetailSelectionTypes) = 1 Then
                    CreateListOfValues(ST(J).ListName)
                End If
                If ST(J).RefRows > EndDetail Then
                    EndDetail = ST(J).RefRows
                End If
            End If
            If ST(J).SelType = "DetailRowRef" Then
                If ST(J).RefRows > EndDetail Then
                    EndDetail = ST(J).RefRows
                End If
                If ST(J).RefRows < iStartDetail Then iStartDetail = ST(J).RefRows
                ReDim Preserve DetailRowRefArray(UBound(DetailRowRefArray) + 1)
                DetailRowRefArray(UBound(DetailRowRefArray)) = ST(J)
            End If
            'Message to put if Selection type is HeaderPivot
            If ST(J).SelType = "HeaderPivot" Then
                ' Only the last HeaderPivot entry in ST is kept as the marker, but every such
                ' entry widens the header span.
                HeaderPivotLabel = ST(J)
                HeaderPivotStatus = True
                If ST(J).RefRows > MaxUnitsInColumn Then MaxUnitsInColumn = ST(J).RefRows
                If ST(J).RefRows < iStartDetail Then iStartDetail = ST(J).RefRows
            End If
            If ST(J).SelType = "HeaderRef" Then
                If ST(J).RefRows > MaxUnitsInColumn Then MaxUnitsInColumn = ST(J).RefRows
                If ST(J).RefRows < iStartDetail Then iStartDetail = ST(J).RefRows
                ' HeaderRef offsets also widen the span, so the window keeps every row a heading
                ' value can be read from.
                ReDim Preserve HeaderRefArray(UBound(HeaderRefArray) + 1)
                HeaderRefArray(UBound(HeaderRefArray)) = ST(J)
            End If
            'Message to put if Selection type is FooterPivot
            If ST(J).SelType = "FooterPivot" Then
                ' As with the heading marker, a later FooterPivot entry replaces an earlier one.
                FooterPivotLabel = ST(J)
                FooterPivotStatus = True
            End If
            If ST(J).SelType = "FooterRef" Then
                ' Footer offsets are tracked in their own pair so the footer span can be compared
                ' separately when sizing the window.
                If ST(J).RefRows > iMaxRefUnit Then iMaxRefUnit = ST(J).RefRows
                If ST(J).RefRows < iMaxColUnit Then iMaxColUnit = ST(J).RefRows
                ReDim Preserve FooterRefArray(UBound(FooterRefArray) + 1)
                FooterRefArray(UBound(FooterRefArray)) = ST(J)
            End If
            'Message to put if Selection type is ColumnLabels
            If ST(J).SelType = "ColumnsLabels" Then
                ' The column-label marker is only used to classify rows; a heading value is not
                ' read past a row carrying it.
                ColumnsLabelsLbl = ST(J)
                ColumnsLabelsStatus = True
            End If
            If ST(J).SelType = "Title" Then TitleLabel = ST(J)
            If ST(J).SelType = "DetailColumn" Then
                ReDim Preserve DetailColumnArray(UBound(DetailColumnArray) + 1)
                DetailColumnArray(UBound(DetailColumnArray)) = ST(J)
            End If
            If ST(J).SelType = "DelSelectedRow" Then
                ' Rows matching any DelSelectedRow entry are dropped before classification.
                ReDim Preserve DelSelectedRowArray(UBound(DelSelectedRowArray) + 1)
                DelSelectedRowArray(UBound(DelSelectedRowArray)) = ST(J)
            End If
        Next


        'Sort header and footer reference arrays in ascending order
        NotDone = False
        ' This is a bubble sort by OrdNbr from index 1, repeated until a pass makes no swap;
        ' heading and footer tags are written in this order. For example, OrdNbr 3,1,2 becomes
        ' 1,3,2 and then 1,2,3 in the first pass, and the second pass swaps nothing and stops.
        Do Until NotDone = True
            NotDone = True
            For J = 1 To UBound(HeaderRefArray) - 1
                If HeaderRefArray(J).OrdNbr > HeaderRefArray(J + 1).OrdNbr Then
                    temp3 = HeaderRefArray(J + 1)
                    HeaderRefArray(J + 1) = HeaderRefArray(J)
                    HeaderRefArray(J) = temp3
                    NotDone = False
                End If
            Next J
        Loop

        NotDone = False
        ' Footer references get the same sort, so footer tags follow OrdNbr.
        Do Until NotDone = True
            NotDone = True
            For J = 1 To UBound(FooterRefArray) - 1
                If FooterRefArray(J).OrdNbr > FooterRefArray(J + 1).OrdNbr Then
                    temp3 = FooterRefArray(J + 1)
                    FooterRefArray(J + 1) = FooterRefArray(J)
                    FooterRefArray(J) = temp3
                    NotDone = False
                End If
            Next J
        Loop


        'Label Section
        ReDim HeaderRefString(UBound(HeaderRefArray))
        ' The string arrays are resized to match their SelSt arrays so index J pairs value with
        ' entry.
        ReDim DetailRowRefString(UBound(DetailRowRefArray))
        ReDim FooterRefString(UBound(FooterRefArray))
        ReDim DetailColumnString(UBound(DetailColumnArray))
        EndStringLen = UBound(HeaderRefArray) + UBound(DetailColumnArray) + UBound(DetailRowRefArray) + UBound(FooterRefArray)
        ReDim DetailLabels(EndStringLen)

        Try
        'Open the FilesLocation\PrintHold.TXT file - contained prepared data
        FileOpen(3, filex, OpenMode.Input)
        'Open Output XML file
        XMLFileOutput = RootDirectory & "\InputFiles\" & CleanFileName(TitleLabel.SelText & " " & TitleLabel.selLabel) & RndVal & ".xml"
        ' DatasetFieldsTypes and DataSetOutput_Fin are only assigned here; this method writes
        ' neither file.
        DatasetFieldsTypes = CleanFileName(TitleLabel.SelText & " " & TitleLabel.selLabel) & ".xml"

        XMLFileOutput_Fin = FSOutput & "\" & CleanFileName(TitleLabel.SelText & " " & TitleLabel.selLabel) & FileExtend & ".xml"
        DataSetOutput_Fin = FSOutput & "\DataSet_" & CleanFileName(TitleLabel.SelText & " " & TitleLabel.selLabel) & FileExtend & ".xml"
        FileOpen(5, XMLFileOutput, OpenMode.Output)

        'Preparation of File
        FirstLoop = False
        FirstLap = True
        FooterPending = False
        ' iMaxLines starts at zero and becomes the largest of the header span, EndDetail and the
        ' footer span. For example, header offsets -3 and 2 give 5, EndDetail 1 and footer offsets
        ' 0 give 0, so iMaxLines is 5.
        If MaxUnitsInColumn - iStartDetail > iMaxLines Then
            iMaxLines = MaxUnitsInColumn - iStartDetail
        End If
        If EndDetail > iMaxLines Then
            iMaxLines = EndDetail
        End If
        If iMaxRefUnit - iMaxColUnit > iMaxLines Then
            iMaxLines = iMaxRefUnit - iMaxColUnit
        End If
        'Be sure to save the reference, otherwise all references are shifted
        If iStartDetail < iMaxColUnit Then
            ' SkipPivot is 2 minus the most negative offset, so the farthest referenced row above
            ' still lies at index 2 or more. For example, a HeaderRef at -3 and a FooterRef at -1
            ' give SkipPivot 5, and row 5-3=2 stays in the window.
            SkipPivot = 2 - iStartDetail
        Else
            SkipPivot = 2 - iMaxColUnit
        End If
        ' The encoding attribute is added only when the Encoding setting is non-empty.
        If GetFSISetting("Encoding") <> "" Then
            PrintLine(5, "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & GetFSISetting("Encoding") & Chr(34) & " standalone=" & Chr(34) & "yes" & Chr(34) & "?>")
        Else
            PrintLine(5, "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " standalone=" & Chr(34) & "yes" & Chr(34) & "?>")
        End If
        ' filetype adds either a DOCTYPE pointing at a .dtd or a stylesheet instruction pointing
        ' at an .xslt, both named like the output file.
        If filetype = "XMLDTD" Then
            PrintLine(5, "<!DOCTYPE report SYSTEM " & Chr(34) & CleanFileName(TitleLabel.SelText & " " & TitleLabel.selLabel) & ".dtd" & Chr(34) & ">")
        End If
        If filetype = "XMLXSL" Then
            PrintLine(5, "<?xml-stylesheet type=" & Chr(34) & "text/xsl" & Chr(34) & " href=" & Chr(34) & ".\XSLT\" & CleanFileName(TitleLabel.SelText & " " & TitleLabel.selLabel) & ".xslt" & Chr(34) & "?>")
        End If
        PrintLine(5, "<report>")
        ' The window is 20 rows larger than the widest span, giving room below SkipPivot for
        ' positive offsets. With iMaxLines 5, Pro has slots up to 25.
        iLastLine = iMaxLines + 20
        ' Pro(1, n) holds a row's classification and Pro(2, n) its text. Every new line is placed
        ' in slot iLastLine.
        ReDim Pro(2, iLastLine)

        Do
            If FileSystem.EOF(3) Then
                Line = ""
                iDrain = iDrain + 1
            Else
                Line = LineInput(3)
            End If
            ' One form feed is removed from each end. The 150 padding spaces let Mid read columns
            ' past the printed text and get spaces.
            If Right(Line, 1) = vbFormFeed Then Line = Mid(Line, 1, Len(Line) - 1)
            If Left(Line, 1) = vbFormFeed Then Line = Mid(Line, 2)
            Line = Line & Space(150)
            'Avoid adding a line into XML if DelSelectedRow
            CheckRow = False

            ' A deleted line never enters the window, so it causes no shift and no offset can
            ' reach it.
            If UBound(DelSelectedRowArray) >= 1 Then
                For J = 1 To UBound(DelSelectedRowArray)
                    If Mid(Line, DelSelectedRowArray(J).SelCol, DelSelectedRowArray(J).SelLen) = DelSelectedRowArray(J).SelText And DelSelectedRowArray(J).SelType = "DelSelectedRow" Then
                        CheckRow = True
                    End If
                Next J
            End If
            If CheckRow = False Then
                ' The last slot still holds the previous line's values after the shift, so both
                ' parts are cleared before classifying.
                Pro(1, iLastLine) = ""
                Pro(2, iLastLine) = ""
                'Put selection types values if DetailPivot and listOfValues = 0
                If DetailSectionStatus = True Then
                    ' With an empty list, every DetailPivot entry must find its SelText at its
                    ' column; otherwise only the first entry's column is compared with the list.
                    If UBound(ListOfValues) = 0 Then
                        LogHeaderDetail = True
                        For J = 1 To UBound(DetailSelectionTypes)
                            Temp = DetailSelectionTypes(J).SelText
                            ' The markers "." and "/" are replaced by the configured separators.
                            ' With DecimalSep ",", a "." entry at column 10 needs "," at column
                            ' 10.
                            If Temp = "." Then
                                Temp = GetFSISetting("DecimalSep")
                            End If
                            If Temp = "/" Then
                                Temp = GetFSISetting("DateSep")
                            End If
                            If Mid(Line, DetailSelectionTypes(J).SelCol, DetailSelectionTypes(J).SelLen) <> Temp Then
                                LogHeaderDetail = False
                            End If
                        Next J
                        If LogHeaderDetail = True Then
                            Pro(1, iLastLine) = DetailSelectionTypes(1).SelType
                        End If
                    Else
                        For J = 1 To UBound(ListOfValues)
                            ' Both sides are trimmed and upper-cased, so spacing and case do not
                            ' affect list matching.
                            If UCase$(Trim$(Mid(Line, DetailSelectionTypes(1).SelCol, DetailSelectionTypes(1).SelLen))) = UCase$(Trim$(ListOfValues(J))) Then
                                Pro(1, iLastLine) = DetailSelectionTypes(1).SelType
                            End If
                        Next J
                    End If
                End If
                ' Each later test overwrites the classification. A blank line beats column labels,
                ' which beat footer, heading and detail markers, in that order.
                If HeaderPivotStatus = True Then
                    If Trim$(Mid(Line, HeaderPivotLabel.SelCol, HeaderPivotLabel.SelLen)) = Trim$(HeaderPivotLabel.SelText) Then Pro(1, iLastLine) = HeaderPivotLabel.SelType
                End If
                If FooterPivotStatus = True Then
                    If Trim$(Mid(Line, FooterPivotLabel.SelCol, FooterPivotLabel.SelLen)) = Trim$(FooterPivotLabel.SelText) Then Pro(1, iLastLine) = FooterPivotLabel.SelType
                End If
                If ColumnsLabelsStatus = True Then
                    If Trim$(Mid(Line, ColumnsLabelsLbl.SelCol, ColumnsLabelsLbl.SelLen)) = Trim$(ColumnsLabelsLbl.SelText) Then Pro(1, iLastLine) = ColumnsLabelsLbl.SelType
                End If
                If Len(Trim$(Line)) = 0 Then Pro(1, iLastLine) = "Blank Row"
                Pro(2, iLastLine) = Line
                If iDrain > 0 Then
                    Pro(1, iLastLine) = ""
                    Pro(2, iLastLine) = ""
                End If
                ' With no heading references, the first detail row opens a single subreport that
                ' has labels only.
                If UBound(HeaderRefArray) = 0 And FirstLap = True Then LineBlankAfter = True
                ' Heading values are read when the heading marker reaches SkipPivot, so rows at
                ' negative and positive offsets are both in the window.
                If Pro(1, SkipPivot) = "HeaderPivot" And UBound(HeaderRefArray) >= 1 Then
                    TotalNbrPivots = TotalNbrPivots + 1
                    For J = 1 To UBound(HeaderRefArray)
                        HeaderRefString(J) = ""
                        CondExist = True
                        ' ArrayRowStatus always receives the lower index first, whichever side of
                        ' the pivot the reference lies on.
                        If HeaderRefArray(J).RefRows > 0 Then
                            CondExist = ArrayRowStatus(SkipPivot, SkipPivot + HeaderRefArray(J).RefRows, "HeaderPivot")
                        Else
                            CondExist = ArrayRowStatus(SkipPivot + HeaderRefArray(J).RefRows, SkipPivot, "HeaderPivot")
                        End If

                        If CondExist = True And Len(Pro(2, SkipPivot + HeaderRefArray(J).RefRows)) >= (HeaderRefArray(J).SelCol + HeaderRefArray(J).SelLen - 1) Then
                            'Test to see if title above is really a header Pivot

                            TitleNotFound = True
                            ' For a negative offset this loop runs zero times, so the label and
                            ' detail check applies only to references at or below the pivot.
                            For iCompteur = SkipPivot To SkipPivot + HeaderRefArray(J).RefRows
                                If Pro(1, iCompteur) = "ColumnsLabels" Or Pro(1, iCompteur) = "DetailPivot" Then
                                    TitleNotFound = False
                                End If
                            Next iCompteur
                            If TitleNotFound = True Then
                                HeaderRefString(J) = Mid(Pro(2, SkipPivot + HeaderRefArray(J).RefRows), HeaderRefArray(J).SelCol, HeaderRefArray(J).SelLen)
                            End If
                        End If
                    Next J
                    ' StartExec makes the next detail row open a new subreport carrying this
                    ' heading.
                    StartExec = True
                End If
                If Pro(1, SkipPivot) = "DetailPivot" Then
                    If UBound(DetailColumnArray) >= 1 Then
                        For J = 1 To UBound(DetailColumnArray)
                            ' DetailColumn values come from the detail row itself; DetailRowRef
                            ' values come from rows at their offset.
                            If Len(Pro(2, SkipPivot)) >= (DetailColumnArray(J).SelCol + DetailColumnArray(J).SelLen - 1) Then
                                DetailColumnString(J) = Mid(Pro(2, SkipPivot), DetailColumnArray(J).SelCol, DetailColumnArray(J).SelLen)
                            End If
                        Next J
                    End If
                    If UBound(DetailRowRefArray) >= 1 Then

                        For J = 1 To UBound(DetailRowRefArray)
                            CondExist = True
                            DetailRowRefString(J) = ""
                            ' With an offset of zero or less, ArrayRowStatus is not called and
                            ' CondExist stays True.
                            If DetailRowRefArray(J).RefRows > 0 Then
                                CondExist = ArrayRowStatus(SkipPivot + 1, SkipPivot + DetailRowRefArray(J).RefRows, "XX")
                            End If
                            'Test to make sure no page info or page header is coming up
                            If CondExist = True And Len(Pro(2, SkipPivot + DetailRowRefArray(J).RefRows) & DetailSection) >= (DetailRowRefArray(J).SelCol + DetailRowRefArray(J).SelLen - 1) Then
                                ' A referenced row whose first 15 characters contain ".p" or
                                ' "Page:" leaves the value empty.
                                If InStr(Mid(Pro(2, SkipPivot + DetailRowRefArray(J).RefRows) & DetailSection, 1, 15), ".p") = 0 And InStr(Mid(Pro(2, SkipPivot + DetailRowRefArray(J).RefRows) & DetailSection, 1, 15), "Page:") = 0 Then
                                    DetailRowRefString(J) = Mid(Pro(2, SkipPivot + DetailRowRefArray(J).RefRows) & DetailSection, DetailRowRefArray(J).SelCol, DetailRowRefArray(J).SelLen)
                                End If
                            End If
                        Next J
                    End If
                    'Create Temp array to put detail row reference and detail column array reference once they are sorted on order.
                    ReDim Temp4(UBound(DetailColumnArray) + UBound(DetailRowRefArray))
                    ReDim Temp5(UBound(DetailColumnArray) + UBound(DetailRowRefArray))
                    'Loading of Array Temp4(column selection order) and Temp5(column selection returned value)
                    For J = 1 To UBound(DetailColumnArray)
                        Temp4(J) = DetailColumnArray(J)
                        Temp5(J) = DetailColumnString(J)
                    Next J
                    For J = 1 To UBound(DetailRowRefArray)
                        Temp4(J + UBound(DetailColumnArray)) = DetailRowRefArray(J)
                        Temp5(J + UBound(DetailColumnArray)) = DetailRowRefString(J)
                    Next J

                    'Reorder Array Temp4 from low to high (column at 1)
                    NotDone = False
                    ' Temp5 is swapped alongside Temp4 so each value stays with its entry. A
                    ' column with OrdNbr 3 and a row reference with OrdNbr 1 end in the order row
                    ' reference, then column.
                    Do Until NotDone = True
                        NotDone = True
                        For J = 1 To UBound(Temp4) - 1
                            If Temp4(J).OrdNbr > Temp4(J + 1).OrdNbr Then
                                temp3 = Temp4(J + 1)
                                Temp4(J + 1) = Temp4(J)
                                Temp4(J) = temp3
                                Temp6 = Temp5(J + 1)
                                Temp5(J + 1) = Temp5(J)
                                Temp5(J) = Temp6
                                NotDone = False
                            End If
                        Next J
                    Loop


                    'Creation of subreport sections with the right group names and sorting performed before to be sure
                    'detail row labels matches what is needed.
                    If LineBlankAfter = True Then
                        If FirstLoop = True Then
                            'Close last subreport section
                            PrintLine(5, Space(5) & "</subreport>")
                            FirstLoop = True
                        End If


                        'Start subreport section
                        PrintLine(5, Space(5) & "<subreport>")

                        EndDetailPage = True
                        FirstLap = False

                        'Header section
                        PrintLine(5, Space(10) & "<detail_labels>")
                        For J = 1 To UBound(Temp4)
                            PrintLine(5, Space(15) & "<" & BlankOff(Temp4(J).selLabel) & "_Lbl>" & CleanChar(Temp4(J).selLabel) & "</" & BlankOff(Temp4(J).selLabel) & "_Lbl>")
                        Next
                        PrintLine(5, Space(10) & "</detail_labels>")
                        LineBlankAfter = False
                    End If

                    ' A new heading closes any open subreport, then writes heading labels and
                    ' values followed by detail labels.
                    If StartExec = True Then
                        If FirstLoop = True Then
                            'Close last subreport section
                            PrintLine(5, Space(5) & "</subreport>")
                        End If
                        FirstLoop = True

                        'Start subreport section
                        PrintLine(5, Space(5) & "<subreport>")
                        EndDetailPage = True

                        'Heading section
                        PrintLine(5, Space(10) & "<heading>")
                        For J = 1 To UBound(HeaderRefArray)
                            PrintLine(5, Space(15) & "<" & BlankOff(HeaderRefArray(J).selLabel) & "_Lbl>" & CleanChar(HeaderRefArray(J).selLabel) & "</" & BlankOff(HeaderRefArray(J).selLabel) & "_Lbl>")
                            PrintLine(5, Space(15) & "<" & BlankOff(HeaderRefArray(J).selLabel) & ">" & CleanChar(HeaderRefString(J)) & "</" & BlankOff(HeaderRefArray(J).selLabel) & ">")
                        Next J
                        PrintLine(5, Space(10) & "</heading>")

                        PrintLine(5, Space(10) & "<detail_labels>")
                        For J = 1 To UBound(Temp4)
                            PrintLine(5, Space(15) & "<" & BlankOff(Temp4(J).selLabel) & "_Lbl>" & CleanChar(Temp4(J).selLabel) & "</" & BlankOff(Temp4(J).selLabel) & "_Lbl>")
                        Next
                        PrintLine(5, Space(10) & "</detail_labels>")
                        StartExec = False
                        ' FooterPending lets exactly one footer follow this heading.
                        FooterPending = True
                    End If


                    'Detail Values Section
                    PrintLine(5, Space(10) & "<detail_values>")
                    For J = 1 To UBound(Temp4)
                        PrintLine(5, Space(15) & "<" & BlankOff(Temp4(J).selLabel) & ">" & CleanChar(Temp5(J)) & "</" & BlankOff(Temp4(J).selLabel) & ">")
                    Next
                    PrintLine(5, Space(10) & "</detail_values>")
                End If

                ' Footer values are read when the footer marker reaches SkipPivot, using the same
                ' offset rules as headings.
                If Pro(1, SkipPivot) = "FooterPivot" And UBound(FooterRefArray) >= 1 Then
                    CountPivot = CountPivot + 1
                    Header2 = ""
                    For J = 1 To UBound(FooterRefArray)
                        FooterRefString(J) = ""
                        CondExist = True
                        If FooterRefArray(J).RefRows > 0 Then
                            CondExist = ArrayRowStatus(SkipPivot, SkipPivot + FooterRefArray(J).RefRows, "FooterPivot")
                        Else
                            CondExist = ArrayRowStatus(SkipPivot + FooterRefArray(J).RefRows, SkipPivot, "FooterPivot")
                        End If
                        ' FooterRefString is cleared first, so a reference that fails its test is
                        ' written empty.
                        If CondExist = True And Len(Pro(2, SkipPivot + FooterRefArray(J).RefRows) & DetailSection) >= (FooterRefArray(J).SelCol + FooterRefArray(J).SelLen - 1) Then
                            FooterRefString(J) = Mid(Pro(2, SkipPivot + FooterRefArray(J).RefRows), FooterRefArray(J).SelCol, FooterRefArray(J).SelLen)
                        End If
                    Next J
                    ' A footer marker with no heading written since the last footer adds nothing
                    ' to the XML.
                    If FooterPending = True Then
                        'No more detail columns or rows, "footer section" is forced in database through same loop with label within group
                        PrintLine(5, Space(10) & "<footer>")
                        For J = 1 To UBound(FooterRefArray)
                            PrintLine(5, Space(15) & "<" & BlankOff(FooterRefArray(J).selLabel) & "_Lbl>" & CleanChar(FooterRefArray(J).selLabel) & "</" & BlankOff(FooterRefArray(J).selLabel) & "_Lbl>")
                            PrintLine(5, Space(15) & "<" & BlankOff(FooterRefArray(J).selLabel) & ">" & CleanChar(FooterRefString(J)) & "</" & BlankOff(FooterRefArray(J).selLabel) & ">")
                        Next J
                        PrintLine(5, Space(10) & "</footer>")
                        FooterPending = False
                    End If
                    'End Loop - need to perform last test if same as the one above
                    If HeaderPivotStatus = True And FooterPivotStatus = True And ReachEnd = False Then
                        If TotalNbrPivots < CountPivot Then
                            ReachEnd = True
                        End If
                    End If
                End If
                ' Every row moves up one slot and slot 1's row is dropped, so each line passes
                ' through SkipPivot exactly once.
                For J = 2 To iLastLine
                    Pro(1, J - 1) = Pro(1, J)
                    Pro(2, J - 1) = Pro(2, J)
                Next
            End If
            'Task completed: let's get outta here!
        Loop Until iDrain >= iLastLine - SkipPivot
        ' Only the last open subreport is left to close; earlier ones were closed when the next
        ' one opened.
        If EndDetailPage = True Then
            'Close last subreport section
            PrintLine(5, Space(5) & "</subreport>")
        End If

        'Write END REPORT lines to XML File
        PrintLine(5, "</report>")

        'Close Input and Output XML files
        FileClose(3)
        FileClose(5)
        Catch
            FileClose(3)
            FileClose(5)
            Throw
        End Try

        ' The temporary file is deleted only after a successful copy. If the copy fails, it stays
        ' in place and, when GenerateLog is set, the routine name, time and message are appended
        ' to LogRuntime.
        Try
            FileSystem.FileCopy(XMLFileOutput, XMLFileOutput_Fin)
            FileSystem.Kill(XMLFileOutput)
        Catch errExc
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.Write)
                PrintLine(12, "CreateXML")
                PrintLine(12, Now())
                PrintLine(12, errExc.Message)
                FileClose(12)
            End If
        End Try

    End Sub

End Module
