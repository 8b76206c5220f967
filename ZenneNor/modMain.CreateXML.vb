Option Strict Off
Option Explicit On
Imports Microsoft.Office.Interop
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb

Partial Module modMain
    ''' <summary>
    ''' Converts the print file `filex` into the report XML file. It first sorts the selections in
    ''' `ST` into lists by their `SelType` and works out how far before and after a key row any
    ''' selection reaches. Then it reads the print file line by line through the sliding window
    ''' `Pro`. Slot 1 of `Pro` holds the row type and slot 2 holds the padded text. Each row is
    ''' judged once it reaches slot `ClientPivot`, so its neighbours on both sides are already
    ''' loaded. Header values wait in `searchArr` until the next detail row, which opens a new
    ''' `subreport`; footers are written only after a heading has been written.
    ''' </summary>
    Sub CreateXML()

        ' Never assigned before the span checks below, so it starts at 0 and ends up as the
        ' largest row span that any header, detail or footer selection needs.
        Dim Mcr As Short
        Dim Y, Z, AL As Long
        Dim X As Integer

        'For Details Pivot
        Dim ClientPivot, ClientRef As Short
        Dim ClDetLabel As String
        Dim ClDetvalue As Boolean
        Dim ClDetvalue2 As String
        Dim DetPivot As Boolean
        Dim HdPivot() As SelSt 'List of the detail pivots
        'For Delete rows
        Dim DelSt() As SelSt 'List the DelSelectedRow
        ' Largest positive `RefRows` among the detail pivots and detail references.
        Dim DelDet As Short = 0
        'For Details Ref
        Dim DetRfSt() As SelSt 'List the DetailRowRef
        Dim DetRefArr() As String
        'For Detail Columns
        Dim DetColSt() As SelSt 'List the DetailColumn
        Dim DeArr() As String
        'For Column Labels-Values
        Dim CLPivot As Boolean
        Dim CLSt As SelSt
        'For Header Pivot
        Dim OnePivot As Boolean
        Dim HPivot As SelSt
        ' Starts at 0 and only decreases, so it holds the most negative header or detail row
        ' offset, or 0 when no such selection looks back.
        Dim NbHeader As Short = 0
        Dim HeadPivot As Boolean
        Dim HeaderOk As Boolean
        'For Header Ref
        Dim HDRfSt() As SelSt 'List the HeaderRowRef
        ' Largest header offset; together with `NbHeader` it gives the full header span.
        Dim Hderef As Short
        Hderef = 0
        Dim searchArr() As String
        'For Footer Pivot
        Dim FPivot As SelSt
        Dim FootPivot As Boolean
        Dim FHead As String
        'For Footer Ref
        Dim FoRfSt() As SelSt 'List the FooterRowRef
        ' `NbrFoot` keeps the largest footer offset and `Maxfooter` the most negative one, in the
        ' same way as the header pair.
        Dim Maxfooter, NbrFoot As Short
        Maxfooter = 0
        NbrFoot = 0
        Dim searchArr2() As String
        'For XMLfile
        Dim S1, G2 As Boolean
        Dim OpenFooter, OpenHeader As Boolean
        Dim ProValues As String
        Dim I, J, J1, ab, z1 As Short
        Dim ArrayLine() As String
        Dim SL, n1 As Short
        Dim ST2 As SelSt
        Dim HorV As Boolean
        Dim L2 As Boolean
        Dim Title2 As SelSt
        Dim comparstr2 As String
        Dim tempStr As String
        Dim toDelete As Boolean
        Dim Sorted As Boolean
        Dim arrDetail() As SelSt
        Dim arrDetailValue() As String
        Dim Drain As Short = 0

        ' Every list keeps index 0 empty and fills from 1, so `UBound` equals the number of
        ' entries and the loops below start at 1.
        ReDim DelSt(0)
        ReDim FoRfSt(0)
        ReDim HDRfSt(0)
        ReDim DetRfSt(0)
        ReDim DetColSt(0)
        ReDim HdPivot(0)

        GoodPDF = True

        HeadPivot = False
        DetPivot = False
        FootPivot = False
        CLPivot = False
        ' Fifty spaces added to a row before length checks and cuts, so selections near the end of
        ' a short line still fit.
        ProValues = Space(50)
        Z = 0
        Y = 0
        G2 = False
        ' Folder used in the stylesheet `href` written into the XML prolog.
        Dim Start2 As String = RootDirectory & "\XMLOutput\XSLT"

        ' A selection whose type matches none of these tests is ignored; for single-valued types
        ' such as `HeaderPivot` or `Title`, a later entry replaces an earlier one.
        For J1 = 1 To UBound(ST)
            If ST(J1).SelType = "DetailPivot" Then
                ReDim Preserve HdPivot(UBound(HdPivot) + 1)
                HdPivot(UBound(HdPivot)) = ST(J1)
                DetPivot = True
                If UBound(HdPivot) = 1 Then ReDim ListOfValues(0)
                ' `ListOfValues` is reset and filled from a list only for the first `DetailPivot`
                ' entry.
                If ST(J1).ListName <> "" And UBound(HdPivot) = 1 Then
                    CreateListOfValues(ST(J1).ListName)
                End If
                ' Only positive offsets matter here, since detail references are read after the
                ' detail row.
                If ST(J1).RefRows > DelDet Then
                    DelDet = ST(J1).RefRows
                End If
            End If
            If ST(J1).SelType = "DetailRowRef" Then
                If ST(J1).RefRows > DelDet Then
                    DelDet = ST(J1).RefRows
                End If
                If ST(J1).RefRows < NbHeader Then NbHeader = ST(J1).RefRows
                ReDim Preserve DetRfSt(UBound(DetRfSt) + 1)
                DetRfSt(UBound(DetRfSt)) = ST(J1)
            End If
            If ST(J1).SelType = "HeaderPivot" Then
                HPivot = ST(J1)
                HeadPivot = True
                'The highest reference rows header
                If ST(J1).RefRows > Hderef Then
                    Hderef = ST(J1).RefRows
                End If
                ' For example, header references at offsets -2 and +3 leave `NbHeader` = -2 and
                ' `Hderef` = 3.
                If ST(J1).RefRows < NbHeader Then
                    NbHeader = ST(J1).RefRows
                End If
            End If
            If ST(J1).SelType = "HeaderRef" Then
                If ST(J1).RefRows > Hderef Then
                    Hderef = ST(J1).RefRows
                End If
                If ST(J1).RefRows < NbHeader Then
                    NbHeader = ST(J1).RefRows
                End If

                ReDim Preserve HDRfSt(UBound(HDRfSt) + 1)
                HDRfSt(UBound(HDRfSt)) = ST(J1)
            End If
            If ST(J1).SelType = "FooterPivot" Then
                FPivot = ST(J1)
                FootPivot = True
            End If
            If ST(J1).SelType = "FooterRef" Then
                If ST(J1).RefRows > NbrFoot Then
                    NbrFoot = ST(J1).RefRows
                End If
                ' Same rule as the header pair: `Maxfooter` only moves below 0 when a footer
                ' reference points to an earlier row.
                If ST(J1).RefRows < Maxfooter Then
                    Maxfooter = ST(J1).RefRows
                End If
                ReDim Preserve FoRfSt(UBound(FoRfSt) + 1)
                FoRfSt(UBound(FoRfSt)) = ST(J1)
            End If
            If ST(J1).SelType = "ColumnsLabels" Then
                CLSt = ST(J1)
                CLPivot = True
            End If
            ' Output file names are built from the `Title` selection's text and label.
            If ST(J1).SelType = "Title" Then Title2 = ST(J1)
            If ST(J1).SelType = "DetailColumn" Then
                ReDim Preserve DetColSt(UBound(DetColSt) + 1)
                DetColSt(UBound(DetColSt)) = ST(J1)
            End If
            If ST(J1).SelType = "DelSelectedRow" Then
                ReDim Preserve DelSt(UBound(DelSt) + 1)
                DelSt(UBound(DelSt)) = ST(J1)
            End If

        Next
        'Sort the header and footer references by their order number
        Sorted = False
        ' Bubble sort by `OrdNbr`, repeated until a pass makes no swap; with zero or one entry the
        ' inner loop is skipped and it stops at once.
        Do Until Sorted
            Sorted = True
            For ab = 1 To UBound(HDRfSt) - 1

                If HDRfSt(ab).OrdNbr > HDRfSt(ab + 1).OrdNbr Then
                    ST2 = HDRfSt(ab + 1)
                    HDRfSt(ab + 1) = HDRfSt(ab)
                    HDRfSt(ab) = ST2
                    Sorted = False
                End If
            Next
        Loop

        Sorted = False
        Do Until Sorted
            Sorted = True
            For ab = 1 To UBound(FoRfSt) - 1

                If FoRfSt(ab).OrdNbr > FoRfSt(ab + 1).OrdNbr Then
                    ST2 = FoRfSt(ab + 1)
                    FoRfSt(ab + 1) = FoRfSt(ab)
                    FoRfSt(ab) = ST2
                    Sorted = False
                End If
            Next
        Loop
        ' Value arrays are sized to match their selection lists, so index J of a value matches
        ' entry J of its list.
        ReDim searchArr(UBound(HDRfSt))
        ReDim DetRefArr(UBound(DetRfSt))
        ReDim searchArr2(UBound(FoRfSt))
        ReDim DeArr(UBound(DetColSt))
        AL = UBound(HDRfSt) + UBound(DetColSt) + UBound(DetRfSt) + UBound(FoRfSt)
        ReDim ArrayLine(AL)
        ' Channel 3 reads the print file and channel 5 writes the XML; both are closed at the end
        ' of this routine.
        FileOpen(3, filex, OpenMode.Input)
        ' Only the XML file is opened here; the other output paths are stored in module variables
        ' for use elsewhere.
        XMLFileOutput = RootDirectory & "\XMLOutput\" & Trim(CleanFileName(Title2.SelText & " " & Title2.selLabel)) & ".xml"
        FileOpen(5, XMLFileOutput, OpenMode.Output)
        HTMLFileOutput = RootDirectory & "\HTMLOutput\" & Trim(CleanFileName(Title2.SelText & " " & Title2.selLabel)) & ".html"
        DatasetFileOutput = RootDirectory & "\Dataset\" & Trim(CleanFileName(Title2.SelText & " " & Title2.selLabel)) & ".xml"
        PDFFileOutput = RootDirectory & "\PDF\" & Trim(CleanFileName(Title2.SelText & " " & Title2.selLabel)) & ".pdf"
        ExcelCrFileOutput = RootDirectory & "\ExcelOutput\" & Trim(CleanFileName(Title2.SelText & " " & Title2.selLabel)) & ".xls"
        WordFileOutput = RootDirectory & "\Word\" & Trim(CleanFileName(Title2.SelText & " " & Title2.selLabel)) & ".doc"
        OpenHeader = False
        OnePivot = True
        OpenFooter = False
        'Choice line
        If Hderef - NbHeader > Mcr Then
            Mcr = Hderef - NbHeader
        End If
        If DelDet > Mcr Then
            Mcr = DelDet
        End If
        If NbrFoot - Maxfooter > Mcr Then
            Mcr = NbrFoot - Maxfooter
        End If
        ' `ClientPivot` is 2 minus the deepest look-back. With `NbHeader` = -2 and `Maxfooter` = 0
        ' it is 4, so slots 2 and 3 hold the two rows before the key row.
        If NbHeader < Maxfooter Then
            ClientPivot = 2 - NbHeader
        Else
            ClientPivot = 2 - Maxfooter
        End If
        'Right XML
        'start
        If GetFSISetting("Encoding") <> "" Then
            PrintLine(5, "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & GetFSISetting("Encoding") & Chr(34) & " standalone=" & Chr(34) & "yes" & Chr(34) & "?>")
        Else
            PrintLine(5, "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " standalone=" & Chr(34) & "yes" & Chr(34) & "?>")
        End If

        ' The DTD and stylesheet references use the same cleaned title name as the XML file.
        If GetFSISetting("CreateDTD") = "yes" Then
            PrintLine(5, "<!DOCTYPE report SYSTEM " & Chr(34) & Trim(CleanFileName(Title2.SelText & " " & Title2.selLabel)) & ".dtd" & Chr(34) & ">")
        End If

        If XSLTExist = True Then
            PrintLine(5, "<?xml-stylesheet type=" & Chr(34) & "text/xsl" & Chr(34) & " href=" & Chr(34) & Start2 & "\" & Trim(CleanFileName(Title2.SelText & " " & Title2.selLabel)) & ".xslt" & Chr(34) & "?>")
        End If
        PrintLine(5, "<report>")

        ' The newest row always enters the last slot. With `Mcr` = 5 the window has 25 slots, so
        ' from a pivot slot of 4 the code can look up to 21 rows ahead.
        ClientRef = Mcr + 20
        ReDim Pro(2, ClientRef)

        ' Each pass reads one line (a blank one once the file has ended), classifies it into the
        ' last slot, handles whatever row sits at `ClientPivot`, then shifts the window left by one.
        Do
            If EOF(3) Then
                Drain = Drain + 1
                ClDetLabel = ""
            Else
                ClDetLabel = LineInput(3)
            End If
            ' Form-feed characters at either end of the line are removed so page breaks do not
            ' shift column positions.
            If Microsoft.VisualBasic.Right(ClDetLabel, 1) = Chr(12) Then
                ClDetLabel = Mid(ClDetLabel, 1, Len(ClDetLabel) - 1)
            End If
            If Microsoft.VisualBasic.Left(ClDetLabel, 1) = Chr(12) Then
                ClDetLabel = Mid(ClDetLabel, 2)
            End If
            'added to make sure string is long enough to do string compare 
            'without error (variable length strings)  - 3/12/09
            ClDetLabel += VB.Space(250)

            'End of added code
            toDelete = False
            ' A row is dropped when the text at any `DelSelectedRow` position matches exactly,
            ' without trimming; a dropped row never enters the window.
            If UBound(DelSt) >= 1 And Drain = 0 Then
                For J = 1 To UBound(DelSt)
                    If Mid(ClDetLabel, DelSt(J).SelCol, DelSt(J).SelLen) = DelSt(J).SelText And DelSt(J).SelType = "DelSelectedRow" Then
                        toDelete = True
                    End If
                Next
            End If

            If toDelete = False Then
                ' Clears the incoming slot's type, so a row that matches no pivot stays untyped.
                Pro(1, ClientRef) = ""
                Pro(2, ClientRef) = ""
                If DetPivot = True Then

                    ' Without a list, every detail pivot must match its text at its position. With
                    ' a list, only the first pivot's field is compared, trimmed and ignoring case,
                    ' against each list value.
                    If UBound(ListOfValues) = 0 Then
                        ClDetvalue = True
                        'The first filed should be the variable
                        For J = 1 To UBound(HdPivot)
                            ClDetvalue2 = HdPivot(J).SelText
                            ' A pivot text of "." or "/" is replaced by the configured decimal or
                            ' date separator before comparing.
                            If ClDetvalue2 = "." Then
                                ClDetvalue2 = GetFSISetting("DecimalSep")
                            End If
                            If ClDetvalue2 = "/" Then
                                ClDetvalue2 = GetFSISetting("DateSep")
                            End If
                            'Leave this location if this is not the good variable
                            If Mid(ClDetLabel, HdPivot(J).SelCol, HdPivot(J).SelLen) <> ClDetvalue2 Then
                                ClDetvalue = False
                            End If
                        Next

                        If ClDetvalue = True Then
                            Pro(1, ClientRef) = HdPivot(1).SelType
                        End If
                    Else
                        For J = 1 To UBound(ListOfValues)
                            If UCase(Trim(Mid(ClDetLabel, HdPivot(1).SelCol, HdPivot(1).SelLen))) = UCase(Trim(ListOfValues(J))) Then
                                Pro(1, ClientRef) = HdPivot(1).SelType
                            End If
                        Next
                    End If
                End If

                ' Each later test overwrites the type, so the last match wins: footer beats header
                ' beats detail, column labels beat all three, and a blank row beats everything.
                If HeadPivot = True Then
                    If Trim(Mid(ClDetLabel, HPivot.SelCol, HPivot.SelLen)) = Trim(HPivot.SelText) Then
                        Pro(1, ClientRef) = HPivot.SelType
                    End If
                End If
                'Footer Pivot Row
                If FootPivot = True Then
                    If Trim(Mid(ClDetLabel, FPivot.SelCol, FPivot.SelLen)) = Trim(FPivot.SelText) Then
                        Pro(1, ClientRef) = FPivot.SelType
                    End If
                End If
                'XML for column labels and values 1
                If CLPivot Then
                    If Trim(Mid(ClDetLabel, CLSt.SelCol, CLSt.SelLen)) = Trim(CLSt.SelText) Then
                        Pro(1, ClientRef) = CLSt.SelType
                    End If
                End If
                ' Because 250 spaces were appended, only a line that was empty or all spaces trims
                ' to zero length.
                If Len(Trim(ClDetLabel)) = 0 Then
                    Pro(1, ClientRef) = "Blank Row"
                End If
                ' The stored text keeps its padding, so length checks on real rows pass; untouched
                ' window slots are still empty and fail them.
                Pro(2, ClientRef) = ClDetLabel

                'Need to avoid a array with Hderef=0 
                If UBound(HDRfSt) = 0 And OnePivot = True Then
                    HorV = True
                End If
                ' `Z` counts header pivots. Each header value is cut from the row at pivot +
                ' `RefRows`, after `ArrayRowStatus` has checked the span between that row and the
                ' pivot.
                If Pro(1, ClientPivot) = "HeaderPivot" And UBound(HDRfSt) >= 1 Then

                    Z = Z + 1
                    'individual rows
                    For J = 1 To UBound(HDRfSt)
                        searchArr(J) = ""
                        S1 = True
                        'These lines have been inverted
                        If HDRfSt(J).RefRows > 0 Then
                            n1 = ClientPivot + HDRfSt(J).RefRows
                            comparstr2 = "HeaderPivot"
                            S1 = ArrayRowStatus(ClientPivot, n1, comparstr2)
                        Else
                            n1 = ClientPivot + HDRfSt(J).RefRows
                            comparstr2 = "HeaderPivot"
                            S1 = ArrayRowStatus(n1, ClientPivot, comparstr2)
                        End If
                        ' The cut must end within the row. With `SelCol` 10 and `SelLen` 5, the
                        ' row needs at least 14 characters.
                        If S1 = True And Len(Pro(2, ClientPivot + HDRfSt(J).RefRows)) >= HDRfSt(J).SelCol + HDRfSt(J).SelLen - 1 Then
                            HeaderOk = True
                            ' For a negative `RefRows` this loop's end is below its start, so it
                            ' runs no times and only forward references are rejected for crossing
                            ' column labels or detail rows.
                            For X = ClientPivot To ClientPivot + HDRfSt(J).RefRows
                                If Pro(1, X) = "ColumnsLabels" Or Pro(1, X) = "DetailPivot" Then
                                    HeaderOk = False
                                End If
                            Next
                            If HeaderOk = True Then
                                searchArr(J) = Mid(Pro(2, ClientPivot + HDRfSt(J).RefRows), HDRfSt(J).SelCol, HDRfSt(J).SelLen)
                            End If
                        End If

                    Next
                    ' Marks a pending heading; it is written only when the next detail row
                    ' arrives, and another header pivot before then replaces the saved values.
                    L2 = True

                End If

                'Detail Pivot Row---XSLT
                If Pro(1, ClientPivot) = "DetailPivot" Then

                    If UBound(DetColSt) >= 1 Then
                        For J = 1 To UBound(DetColSt)
                            ' The value is cut only when the row is long enough to hold the whole
                            ' column.
                            If Len(Pro(2, ClientPivot)) >= DetColSt(J).SelCol + DetColSt(J).SelLen - 1 Then
                                DeArr(J) = Mid(Pro(2, ClientPivot), DetColSt(J).SelCol, DetColSt(J).SelLen)
                            End If

                        Next
                    End If

                    If UBound(DetRfSt) >= 1 Then
                        For J = 1 To UBound(DetRfSt)
                            S1 = True
                            DetRefArr(J) = ""
                            ' Only forward references are checked with `ArrayRowStatus`, over the
                            ' rows from just after the pivot up to the referenced row.
                            If DetRfSt(J).RefRows > 0 Then
                                n1 = ClientPivot + 1
                                SL = ClientPivot + DetRfSt(J).RefRows
                                comparstr2 = "XX"
                                S1 = ArrayRowStatus(n1, SL, comparstr2)
                            End If
                            If S1 = True And Len(Pro(2, ClientPivot + DetRfSt(J).RefRows) + ProValues) >= DetRfSt(J).SelCol + DetRfSt(J).SelLen - 1 Then
                                ' The value is skipped when the first 15 characters of the
                                ' referenced row contain ".p" or "Page:".
                                If InStr(Mid(Pro(2, ClientPivot + DetRfSt(J).RefRows) + ProValues, 1, 15), ".p") = 0 And InStr(Mid(Pro(2, ClientPivot + DetRfSt(J).RefRows) + ProValues, 1, 15), "Page:") = 0 Then
                                    DetRefArr(J) = Mid(Pro(2, ClientPivot + DetRfSt(J).RefRows) + ProValues, DetRfSt(J).SelCol, DetRfSt(J).SelLen)
                                End If
                            End If

                        Next
                    End If
                    ' Columns and references are merged into one list, columns first, so labels
                    ' and values can be written in a single `OrdNbr` order.
                    ReDim arrDetail(UBound(DetColSt) + UBound(DetRfSt))
                    ReDim arrDetailValue(UBound(DetColSt) + UBound(DetRfSt))

                    For J = 1 To UBound(DetColSt)
                        arrDetail(J) = DetColSt(J)
                        arrDetailValue(J) = DeArr(J)
                    Next

                    For J = 1 To UBound(DetRfSt)
                        arrDetail(J + UBound(DetColSt)) = DetRfSt(J)
                        arrDetailValue(J + UBound(DetColSt)) = DetRefArr(J)
                    Next


                    ' Sorting moves each value together with its selection, so `arrDetailValue(I)`
                    ' stays paired with `arrDetail(I)`.
                    Sorted = False
                    Do Until Sorted
                        Sorted = True
                        For ab = 1 To UBound(arrDetail) - 1

                            If arrDetail(ab).OrdNbr > arrDetail(ab + 1).OrdNbr Then
                                ST2 = arrDetail(ab + 1)
                                arrDetail(ab + 1) = arrDetail(ab)
                                arrDetail(ab) = ST2

                                'do the same for value
                                tempStr = arrDetailValue(ab + 1)
                                arrDetailValue(ab + 1) = arrDetailValue(ab)
                                arrDetailValue(ab) = tempStr
                                Sorted = False
                            End If
                        Next
                    Loop

                    'XSLT
                    If HorV = True Then

                        If OpenHeader = True Then
                            PrintLine(5, Space(5) + "</subreport>")
                        End If
                        OpenHeader = True
                        PrintLine(5, Space(5) + "<subreport>")
                        OnePivot = False
                        PrintLine(5, Space(10) + "<detail_labels>")

                        For I = 1 To UBound(arrDetail)
                            PrintLine(5, Space(15) + "<" + BlankOff(arrDetail(I).selLabel) & "_Lbl>" & CleanChar(arrDetail(I).selLabel) & "</" + BlankOff(arrDetail(I).selLabel) + "_Lbl>")
                        Next

                        PrintLine(5, Space(10) + "</detail_labels>")
                        HorV = False


                    End If
                    ' A pending heading closes any open `subreport`, starts a new one, and writes
                    ' the heading labels and values, then the detail labels.
                    If L2 = True Then
                        If OpenHeader = True Then
                            PrintLine(5, Space(5) + "</subreport>")
                        End If
                        OpenHeader = True
                        PrintLine(5, Space(5) + "<subreport>")
                        PrintLine(5, Space(10) + "<heading>")
                        For I = 1 To UBound(HDRfSt)
                            PrintLine(5, Space(15) + "<" + BlankOff(HDRfSt(I).selLabel) & "_Lbl>" & CleanChar(HDRfSt(I).selLabel) & "</" + BlankOff(HDRfSt(I).selLabel) + "_Lbl>")
                            PrintLine(5, Space(15) + "<" + BlankOff(HDRfSt(I).selLabel) & ">" & CleanChar(searchArr(I)) & "</" + BlankOff(HDRfSt(I).selLabel) + ">")
                        Next
                        PrintLine(5, Space(10) + "</heading>")

                        'To create detail_labels group
                        PrintLine(5, Space(10) + "<detail_labels>")
                        For I = 1 To UBound(arrDetail)
                            PrintLine(5, Space(15) + "<" + BlankOff(arrDetail(I).selLabel) & "_Lbl>" & CleanChar(arrDetail(I).selLabel) & "</" + BlankOff(arrDetail(I).selLabel) + "_Lbl>")
                        Next
                        PrintLine(5, Space(10) + "</detail_labels>")
                        L2 = False
                        ' Allows exactly one footer block for this heading; writing the footer
                        ' clears the flag again.
                        OpenFooter = True

                    End If

                    ' Every detail row produces one `detail_values` block inside the current
                    ' `subreport`.
                    PrintLine(5, Space(10) + "<detail_values>")
                    For I = 1 To UBound(arrDetail)
                        PrintLine(5, Space(15) + "<" + BlankOff(arrDetail(I).selLabel) & ">" & CleanChar(arrDetailValue(I)) & "</" + BlankOff(arrDetail(I).selLabel) + ">")
                    Next
                    PrintLine(5, Space(10) + "</detail_values>")


                End If

                'XML for footrer pivot
                If Pro(1, ClientPivot) = "FooterPivot" And UBound(FoRfSt) >= 1 Then
                    'If the total of columns label equal to the added colon between footer and header then
                    'You do not need to add the foot header for the next level of foot info.
                    Y = Y + 1
                    FHead = ""

                    ' `Y` counts footer pivots. Footer values are located the same way as header
                    ' values, with the `ArrayRowStatus` argument order swapped for negative
                    ' offsets.
                    For J = 1 To UBound(FoRfSt)
                        S1 = True
                        searchArr2(J) = ""
                        'These lines have been inverted
                        If FoRfSt(J).RefRows > 0 Then
                            SL = ClientPivot + FoRfSt(J).RefRows
                            comparstr2 = "FooterPivot"
                            S1 = ArrayRowStatus(ClientPivot, SL, comparstr2)
                        Else
                            SL = ClientPivot + FoRfSt(J).RefRows
                            comparstr2 = "FooterPivot"
                            S1 = ArrayRowStatus(SL, ClientPivot, comparstr2)
                        End If
                        'If the string is not long enough, avoid Error message
                        If S1 = True And Len(Pro(2, ClientPivot + FoRfSt(J).RefRows) + ProValues) >= FoRfSt(J).SelCol + FoRfSt(J).SelLen - 1 Then
                            ' `searchArr2(J)` stays empty when the check fails.
                            searchArr2(J) = Mid(Pro(2, ClientPivot + FoRfSt(J).RefRows), FoRfSt(J).SelCol, FoRfSt(J).SelLen)
                        End If
                    Next
                    ' A footer is written only if a heading has been written since the last
                    ' footer; other footer pivots are read but not written.
                    If OpenFooter = True Then
                        PrintLine(5, Space(10) + "<footer>")
                        For J = 1 To UBound(FoRfSt)
                            PrintLine(5, Space(15) + "<" + BlankOff(FoRfSt(J).selLabel) + "_Lbl>" + CleanChar(FoRfSt(J).selLabel) + "</" + BlankOff(FoRfSt(J).selLabel) + "_Lbl>")
                            PrintLine(5, Space(15) + "<" + BlankOff(FoRfSt(J).selLabel) + ">" + CleanChar(searchArr2(J)) + "</" + BlankOff(FoRfSt(J).selLabel) + ">")

                        Next
                        PrintLine(5, Space(10) + "</footer>")
                        OpenFooter = False
                    End If
                    If HeadPivot = True And FootPivot = True And G2 = False And Z < Y Then
                        G2 = True
                    End If
                End If
                ' Shifts every slot down by one, dropping slot 1, so the next line can be stored
                ' in `ClientRef` and the next row moves into `ClientPivot`.
                For z1 = 2 To ClientRef
                    Pro(1, z1 - 1) = Pro(1, z1)
                    Pro(2, z1 - 1) = Pro(2, z1)
                Next
            End If
        Loop Until EOF(3) = True And Drain >= ClientRef - ClientPivot

        ' A closing `subreport` tag ends the last group when one was opened.
        If OpenHeader = True Then
            PrintLine(5, Space(5) + "</subreport>")
        End If
        PrintLine(5, "</report>")
        FileClose(3)
        FileClose(5)

    End Sub


End Module
