Option Strict Off
Option Explicit On

Partial Module Module1
    ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' CREATION A FICHIER XML
    ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Public Sub CreateXML()
        Dim XSLT_Path As String
        ' XSLT_Path is used only in the stylesheet instruction written when filetype is XMLXSL. An
        ' empty setting falls back to the XSLT folder under RootDirectory.
        XSLT_Path = GetFSISetting("XSLT_Path")
        If XSLT_Path = "" Then XSLT_Path = RootDirectory & "\XMLOutput\XSLT"
        Dim File_Tit As Short
        Dim W_DetFlg As Boolean
        Dim F_NomDet As Short
        Dim F_NomFot As Short
        Dim F_FooTit As Short
        Dim F_DelSel() As SelSt
        Dim BloFoot() As SelSt
        Dim BloTit() As SelSt
        Dim BloDetCol() As SelSt
        Dim BloFot As SelSt
        Dim BloLbl As SelSt
        Dim Bloobj As SelSt
        Dim F_Lblcol() As String
        Dim F_DetRow() As String
        Dim F_FooTot() As String
        Dim F_DetCol() As String
        Dim F_DetTot() As String
        Dim W_TotRec As Long
        ' MaxRecord starts at zero and becomes the largest row span that any selection needs
        ' around its pivot line. It sizes the sliding window Pro.
        Dim MaxRecord As Short
        Dim U_FooTit As Short
        Dim I As Short
        Dim Inrec As String
        Dim W_LabFic As Boolean
        Dim W_FirstSub As Boolean
        Dim W_PrtFooter As Boolean
        Dim W_LbTit As Boolean
        Dim NomTableSub As Boolean
        Dim W_RowOK As Boolean

        'Bloc Pivot
        Dim W_RowNom As Short
        Dim NoSubReportYN As Boolean
        Dim W_File_OK As Boolean
        Dim BloDet() As SelSt
        Dim BloRow() As SelSt
        Dim BloPiv As SelSt
        Dim W_HdsFlg As Boolean
        Dim W_FtsFlg As Boolean
        Dim W_ColLabels As Boolean
        Dim W_NumPag As Long
        Dim W_NumObj As Long
        Dim Spc As String


        ' Every selection list starts as a one-element array and each match is appended at UBound
        ' + 1. Index 0 therefore stays unused, all loops run from 1, and an UBound of 0 means
        ' nothing of that kind is configured.
        ReDim F_DelSel(0), BloFoot(0)
        ReDim BloTit(0), BloRow(0)
        ReDim BloDetCol(0), BloDet(0)
        W_HdsFlg = False
        W_DetFlg = False
        W_FtsFlg = False
        W_ColLabels = False

        Spc = Space(50)
        W_NumPag = 0
        W_NumObj = 0
        W_File_OK = False
        NomTableSub = False

        ' The configured selections ST are sorted by SelType into one bucket per role. Single
        ' roles (HeaderPivot, FooterPivot, ColumnsLabels, Title) keep the last match, while
        ' references, columns and deleted rows accumulate. F_NomDet, W_RowNom and F_NomFot keep
        ' the largest RefRows, and File_Tit and F_FooTit the smallest. Since all of them start at
        ' zero, the minimums never exceed zero and the maximums never fall below it.
        For I = 1 To UBound(ST)
            If ST(I).SelType = "DetailPivot" Then
                ReDim Preserve BloDet(UBound(BloDet) + 1)
                BloDet(UBound(BloDet)) = ST(I)
                W_DetFlg = True
                ' ListOfValues is reset at the first DetailPivot only. CreateListOfValues is called only
                ' while handling the first DetailPivot that has a ListName. A non-empty list
                ' switches detail matching from fixed text to a value lookup.
                If UBound(BloDet) = 1 Then ReDim ListOfValues(0)
                If ST(I).ListName <> "" And UBound(BloDet) = 1 Then
                    CreateListOfValues(ST(I).ListName)
                End If
                If ST(I).RefRows > F_NomDet Then
                    F_NomDet = ST(I).RefRows
                End If
            End If

            If ST(I).SelType = "DetailRowRef" Then
                If ST(I).RefRows > F_NomDet Then
                    F_NomDet = ST(I).RefRows
                End If
                If ST(I).RefRows < File_Tit Then File_Tit = ST(I).RefRows
                ReDim Preserve BloRow(UBound(BloRow) + 1)
                BloRow(UBound(BloRow)) = ST(I)
            End If

            If ST(I).SelType = "HeaderPivot" Then
                BloPiv = ST(I)
                W_HdsFlg = True
                If ST(I).RefRows > W_RowNom Then
                    W_RowNom = ST(I).RefRows
                End If
                If ST(I).RefRows < File_Tit Then
                    File_Tit = ST(I).RefRows
                End If
            End If

            If ST(I).SelType = "HeaderRef" Then
                If ST(I).RefRows > W_RowNom Then
                    W_RowNom = ST(I).RefRows
                End If
                If ST(I).RefRows < File_Tit Then
                    File_Tit = ST(I).RefRows
                End If
                ReDim Preserve BloTit(UBound(BloTit) + 1)
                BloTit(UBound(BloTit)) = ST(I)
            End If

            If ST(I).SelType = "FooterPivot" Then
                BloFot = ST(I)
                W_FtsFlg = True
            End If

            If ST(I).SelType = "FooterRef" Then
                If ST(I).RefRows > F_NomFot Then
                    F_NomFot = ST(I).RefRows
                End If
                If ST(I).RefRows < F_FooTit Then
                    F_FooTit = ST(I).RefRows
                End If
                ReDim Preserve BloFoot(UBound(BloFoot) + 1)
                BloFoot(UBound(BloFoot)) = ST(I)
            End If
            If ST(I).SelType = "ColumnsLabels" Then
                BloLbl = ST(I)
                W_ColLabels = True
            End If

            If ST(I).SelType = "Title" Then
                Bloobj = ST(I)
            End If

            If ST(I).SelType = "DetailColumn" Then
                ReDim Preserve BloDetCol(UBound(BloDetCol) + 1)
                BloDetCol(UBound(BloDetCol)) = ST(I)
            End If

            If ST(I).SelType = "DelSelectedRow" Then
                ReDim Preserve F_DelSel(UBound(F_DelSel) + 1)
                F_DelSel(UBound(F_DelSel)) = ST(I)
            End If


        Next I

        Dim ordFound As Boolean
        Dim buffspot As SelSt

        ' Bubble sort of the heading references by OrdNbr, repeated until a full pass makes no
        ' swap, so heading elements come out in configured order rather than ST order.
        ordFound = False
        While ordFound = False
            ordFound = True
            For I = 1 To UBound(BloTit) - 1
                If BloTit(I).OrdNbr > BloTit(I + 1).OrdNbr Then
                    buffspot = BloTit(I + 1)
                    BloTit(I + 1) = BloTit(I)
                    BloTit(I) = buffspot
                    ordFound = False
                End If
            Next
        End While

        ' The same sort for footer references fixes the element order inside each footer block.
        ordFound = False
        While ordFound = False
            ordFound = True
            For I = 1 To UBound(BloFoot) - 1
                If BloFoot(I).OrdNbr > BloFoot(I + 1).OrdNbr Then
                    buffspot = BloFoot(I + 1)
                    BloFoot(I + 1) = BloFoot(I)
                    BloFoot(I) = buffspot
                    ordFound = False
                End If
            Next
        End While


        ' The value buffers mirror the reference lists one-for-one, so F_Lblcol(I) holds the text
        ' for BloTit(I), F_FooTot(I) for BloFoot(I), and so on.
        ReDim F_Lblcol(UBound(BloTit)), F_DetRow(UBound(BloRow))
        ReDim F_FooTot(UBound(BloFoot))
        ReDim F_DetCol(UBound(BloDetCol))
        W_TotRec = UBound(BloTit) + UBound(BloDetCol) + UBound(BloRow) + UBound(BloFoot)
        ReDim F_DetTot(W_TotRec)

        ' File 3 is the report text being converted and file 5 the temporary XML. Both stay open
        ' until the whole input has been read.
        FileOpen(3, filex, OpenMode.Input)
        Try

        ' The Title selection's text and label, passed through CleanFileName, give one base name.
        ' It is used for the temporary file under InputFiles (suffixed with RndVal), the final
        ' file and dataset path in FSOutput (suffixed with FileExtend), and the DTD and stylesheet
        ' names.
        XMLFileOutput = RootDirectory & "\InputFiles\" & CleanFileName(Bloobj.SelText & " " & Bloobj.selLabel) & RndVal & ".xml"
        XMLFileOutput_Fin = FSOutput & "\" & CleanFileName(Bloobj.SelText & " " & Bloobj.selLabel) & FileExtend & ".xml"
        DataSetOutput_Fin = FSOutput & "\DataSet_" & CleanFileName(Bloobj.SelText & " " & Bloobj.selLabel) & FileExtend & ".xml"

        FileOpen(5, XMLFileOutput, OpenMode.Output)

        W_LabFic = False
        W_FirstSub = True
        W_PrtFooter = False

        ' MaxRecord becomes the widest span needed: the heading span W_RowNom - File_Tit, the
        ' largest detail offset, or the footer span F_NomFot - F_FooTit. For example, heading
        ' references at -3 and +2 give 2 - (-3) = 5.
        If (W_RowNom - File_Tit) > MaxRecord Then
            MaxRecord = W_RowNom - File_Tit
        End If
        If F_NomDet > MaxRecord Then
            MaxRecord = F_NomDet
        End If
        If (F_NomFot - F_FooTit) > MaxRecord Then
            MaxRecord = F_NomFot - F_FooTit
        End If

        ' U_FooTit is the window slot where a line is examined: 2 minus the smaller of the heading
        ' and footer minimum offsets. With a heading reference at -3 and a footer reference at -1,
        ' U_FooTit = 5. The furthest row above, slot 5 - 3 = 2, is then still inside the window.
        If File_Tit < F_FooTit Then
            U_FooTit = 2 - File_Tit
        Else
            U_FooTit = 2 - F_FooTit
        End If

        'Ecriture Entete File XML
        If GetFSISetting("Encoding") <> "" Then
            ' The encoding attribute is written only when the Encoding setting is non-empty. The
            ' declaration is always marked standalone.
            PrintLine(5, "<?xml version=" & ControlChars.Quote & "1.0" & ControlChars.Quote & " encoding=" & ControlChars.Quote & GetFSISetting("Encoding") & ControlChars.Quote & " standalone=" & ControlChars.Quote & "yes" & ControlChars.Quote & "?>")
        Else
            PrintLine(5, "<?xml version=" & ControlChars.Quote & "1.0" & ControlChars.Quote & " standalone=" & ControlChars.Quote & "yes" & ControlChars.Quote & "?>")
        End If

        ' Depending on filetype, a DTD doctype or a stylesheet instruction is added. Any other
        ' filetype gets neither.
        If filetype = "XMLDTD" Then
            PrintLine(5, "<!DOCTYPE report SYSTEM " & ControlChars.Quote & CleanFileName(Bloobj.SelText & " " & Bloobj.selLabel) & ".dtd" & ControlChars.Quote & ">")
        End If

        If filetype = "XMLXSL" Then
            PrintLine(5, "<?xml-stylesheet type=" & ControlChars.Quote & "text/xsl" & ControlChars.Quote & " href=" & ControlChars.Quote & XSLT_Path & "\" & CleanFileName(Bloobj.SelText & " " & Bloobj.selLabel) & ".xslt" & ControlChars.Quote & "?>")
        End If


        PrintLine(5, "<report>")

        ' Pro is a sliding window: Pro(1, n) holds a line's classification and Pro(2, n) its
        ' padded text. New lines enter at slot BloMem and move down one slot per kept line. A line
        ' therefore reaches U_FooTit after BloMem - U_FooTit further lines, which are then its
        ' rows below. With MaxRecord 5 and U_FooTit 5, BloMem is 25, so up to 20 following lines
        ' can be referenced.
        Dim BloMem As Short = MaxRecord + 20

        ReDim Pro(2, BloMem + 1)

        'lecture fichier en entree 
        Do
            ' Form feeds at either end of the line are stripped so that page breaks do not shift
            ' column positions.
            Inrec = LineInput(3)
            If Right$(Inrec, 1) = vbFormFeed Then
                Inrec = Mid$(Inrec, 1, Len(Inrec) - 1)
            End If

            If Left$(Inrec, 1) = vbFormFeed Then
                Inrec = Mid$(Inrec, 2)
            End If

            ' Padding with 150 spaces keeps Mid$ from returning short strings when a selection
            ' reaches past the line end. It also makes every stored line at least 150 characters
            ' long.
            Inrec = Inrec & Space(150)

            ' Get rid of "DelSelectedLine"
            Dim DelSelectedLineYN As Boolean
            DelSelectedLineYN = False
            ' A line whose text at any DelSelectedRow column equals that selection's SelText is
            ' dropped completely. It is not classified, not stored and does not move the window,
            ' so row offsets count only kept lines.
            If UBound(F_DelSel) >= 1 Then
                For I = 1 To UBound(F_DelSel)
                    If Mid(Inrec, F_DelSel(I).SelCol, F_DelSel(I).SelLen) = F_DelSel(I).SelText _
                        And F_DelSel(I).SelType = "DelSelectedRow" Then
                        ' this is a DelSelectedLine
                        DelSelectedLineYN = True
                    End If
                Next I
            End If
            If DelSelectedLineYN = False Then
                Pro(1, BloMem) = ""
                Pro(2, BloMem) = ""



                Dim W_LbDet As Boolean
                Dim W_LbVal As String
                ' With no list of values, every DetailPivot selection must match its text exactly,
                ' untrimmed, at its column. A SelText of exactly "." or "/" is first replaced by
                ' the DecimalSep or DateSep setting. With a list, only the first detail
                ' selection's field is compared against each entry, trimmed and case-insensitive.
                If W_DetFlg = True Then
                    If UBound(ListOfValues) = 0 Then
                        W_LbDet = True
                        For I = 1 To UBound(BloDet)
                            W_LbVal = BloDet(I).SelText
                            If W_LbVal = "." Then
                                W_LbVal = GetFSISetting("DecimalSep")
                            End If
                            If W_LbVal = "/" Then
                                W_LbVal = GetFSISetting("DateSep")
                            End If
                            If Mid$(Inrec, BloDet(I).SelCol, BloDet(I).SelLen) _
                                    <> W_LbVal Then
                                W_LbDet = False
                            End If
                        Next I

                        If W_LbDet = True Then
                            Pro(1, BloMem) = BloDet(1).SelType
                        End If

                    Else
                        For I = 1 To UBound(ListOfValues)
                            If UCase(Trim(Mid$(Inrec, BloDet(1).SelCol _
                                    , BloDet(1).SelLen))) = UCase(Trim(ListOfValues(I))) Then
                                Pro(1, BloMem) = BloDet(1).SelType
                            End If
                        Next I
                    End If
                End If


                ' Header, footer and column-label pivots are tested after the detail test, trimmed
                ' on both sides. Each later match overwrites the earlier classification, and a
                ' line holding only spaces ends up as Blank Row.
                If W_HdsFlg = True Then
                    If Trim(Mid$(Inrec, BloPiv.SelCol, BloPiv.SelLen)) = Trim(BloPiv.SelText) Then
                        Pro(1, BloMem) = BloPiv.SelType
                    End If
                End If

                If W_FtsFlg = True Then
                    If Trim(Mid$(Inrec, BloFot.SelCol, BloFot.SelLen)) = Trim(BloFot.SelText) Then
                        Pro(1, BloMem) = BloFot.SelType
                    End If
                End If
                If W_ColLabels = True Then
                    If Trim(Mid$(Inrec, BloLbl.SelCol, BloLbl.SelLen)) = Trim(BloLbl.SelText) Then
                        Pro(1, BloMem) = BloLbl.SelType
                    End If
                End If
                ' Let's add labels to lines without any information
                If Len(Trim(Inrec)) = 0 Then
                    Pro(1, BloMem) = "Blank Row"
                End If

                Pro(2, BloMem) = Inrec

                ' With no heading references, NoSubReportYN marks that one subreport must be
                ' opened before the first detail line, because no HeaderPivot block will ever open
                ' one.
                If UBound(BloTit) = 0 And W_FirstSub = True Then
                    NoSubReportYN = True
                End If


                ''''''''From here'''''' Calculations and the reading bit'''''''''


                If Pro(1, U_FooTit) = "HeaderPivot" And UBound(BloTit) >= 1 Then
                    ' A HeaderPivot at the examined slot starts a new heading, counted in
                    ' W_NumPag. Each heading reference is read from the line RefRows away, above
                    ' for negative offsets and below for positive ones, once ArrayRowStatus
                    ' returns True for the span between the pivot and that row.
                    W_NumPag = W_NumPag + 1
                    For I = 1 To UBound(BloTit)
                        F_Lblcol(I) = ""
                        W_RowOK = True
                        If BloTit(I).RefRows > 0 Then
                            W_RowOK = ArrayRowStatus(U_FooTit, U_FooTit + BloTit(I).RefRows, "HeaderPivot")
                        Else
                            W_RowOK = ArrayRowStatus(U_FooTit + BloTit(I).RefRows, U_FooTit, "HeaderPivot")
                        End If
                        ' Unfilled window slots have zero length, so references into them are
                        ' skipped. Otherwise a field starting at SelCol and SelLen characters long
                        ' needs a line of at least SelCol + SelLen - 1 characters; column 10 with
                        ' length 5 needs 14.
                        If W_RowOK = True And Len(Pro(2, U_FooTit + BloTit(I).RefRows)) >= ((BloTit(I).SelCol + BloTit(I).SelLen) - 1) Then
                            Dim forimsht As Boolean
                            Dim forimktr As Integer
                            forimsht = True
                            ' A heading value is taken only when no ColumnsLabels or DetailPivot
                            ' line lies between the pivot and the referenced row. For a negative
                            ' RefRows this loop runs no iteration, so upward references always
                            ' pass this check.
                            For forimktr = U_FooTit To U_FooTit + BloTit(I).RefRows
                                If Pro(1, forimktr) = "ColumnsLabels" Or Pro(1, forimktr) = "DetailPivot" Then
                                    forimsht = False
                                End If
                            Next forimktr
                            If forimsht = True Then
                                F_Lblcol(I) = _
                                   Mid$(Pro(2, U_FooTit + BloTit(I).RefRows) _
                                   , BloTit(I).SelCol _
                                   , BloTit(I).SelLen)

                            End If

                        End If
                    Next I
                    ' W_LbTit defers writing the heading until the next DetailPivot line, so the
                    ' heading is emitted together with the detail labels of the block that
                    ' follows.
                    W_LbTit = True
                End If


                ' For a DetailPivot at the examined slot, DetailColumn fields come from the pivot
                ' line itself and DetailRowRef fields from lines RefRows away.
                If Pro(1, U_FooTit) = "DetailPivot" Then

                    If UBound(BloDetCol) >= 1 Then

                        For I = 1 To UBound(BloDetCol)
                            If Len(Pro(2, U_FooTit)) >= ((BloDetCol(I).SelCol + BloDetCol(I).SelLen) - 1) Then
                                F_DetCol(I) = _
                                   Mid$(Pro(2, U_FooTit) _
                                   , BloDetCol(I).SelCol _
                                   , BloDetCol(I).SelLen)
                            End If
                        Next I

                    End If
                    If UBound(BloRow) >= 1 Then
                        For I = 1 To UBound(BloRow)
                            W_RowOK = True
                            F_DetRow(I) = ""
                            If BloRow(I).RefRows > 0 Then  ' Lines are below the DetailPivot
                                ' Downward row references need ArrayRowStatus to return True for
                                ' the lines between the pivot and the target. Upward references
                                ' are taken without that test.
                                W_RowOK = ArrayRowStatus(U_FooTit + 1, U_FooTit + BloRow(I).RefRows, "XX")
                            End If

                            If W_RowOK = True And Len(Pro(2, U_FooTit + BloRow(I).RefRows) & Spc) >= ((BloRow(I).SelCol + BloRow(I).SelLen) - 1) Then
                                ' Referenced rows whose first 15 characters contain .p or Page:
                                ' are left empty rather than read.
                                If (InStr(Mid$(Pro(2, U_FooTit + BloRow(I).RefRows) & Spc, 1, 15), ".p") = 0 And InStr(Mid$(Pro(2, U_FooTit + BloRow(I).RefRows) & Spc, 1, 15), "Page:") = 0) Then
                                    F_DetRow(I) = _
                                       Mid$(Pro(2, U_FooTit + BloRow(I).RefRows) & Spc _
                                       , BloRow(I).SelCol _
                                       , BloRow(I).SelLen)
                                End If
                            End If

                        Next I

                    End If
                    ' Column and row values are merged into Lb_Ratt and Lb_Tmp, columns first, and
                    ' then bubble-sorted together by OrdNbr so each label stays paired with its
                    ' value. With columns ordered 2 and 5 and a row ordered 3, the output order
                    ' becomes 2, 3, 5.
                    Dim Lb_Ratt(UBound(BloDetCol) + UBound(BloRow)) As SelSt
                    Dim Lb_Tmp(UBound(BloDetCol) + UBound(BloRow)) As String
                    For I = 1 To UBound(BloDetCol)
                        Lb_Ratt(I) = BloDetCol(I)
                        Lb_Tmp(I) = F_DetCol(I)
                    Next I
                    'déplace les lignes à la suite des colonnes
                    For I = 1 To UBound(BloRow)
                        Lb_Ratt(I + UBound(BloDetCol)) = BloRow(I)
                        Lb_Tmp(I + UBound(BloDetCol)) = F_DetRow(I)
                    Next I
                    ordFound = False
                    Dim strbuff As String
                    While ordFound = False
                        ordFound = True
                        For I = 1 To UBound(Lb_Ratt) - 1
                            If Lb_Ratt(I).OrdNbr > Lb_Ratt(I + 1).OrdNbr Then
                                buffspot = Lb_Ratt(I + 1)
                                Lb_Ratt(I + 1) = Lb_Ratt(I)
                                Lb_Ratt(I) = buffspot
                                strbuff = Lb_Tmp(I + 1)
                                Lb_Tmp(I + 1) = Lb_Tmp(I)
                                Lb_Tmp(I) = strbuff
                                ordFound = False
                            End If
                        Next
                    End While

                    'pour chaque ligne Detail on écrit les valeurs positionnées sur des libellés
                    If NoSubReportYN = True Then
                        If W_LabFic = True Then
                            PrintLine(5, Space(5) & "</subreport>")
                            W_LabFic = True
                        End If

                        PrintLine(5, Space(5) & "<subreport>")
                        NomTableSub = True
                        W_FirstSub = False
                        PrintLine(5, Space(10) & "<detail_labels>")
                        For I = 1 To UBound(Lb_Ratt)
                            PrintLine(5, Space(15) & "<" & BlankOff(Lb_Ratt(I).selLabel) & "_Lbl>" & CleanChar(Lb_Ratt(I).selLabel) & "</" & BlankOff(Lb_Ratt(I).selLabel) & "_Lbl>")
                        Next I
                        PrintLine(5, Space(10) & "</detail_labels>")

                        NoSubReportYN = False
                        W_PrtFooter = True
                    End If

                    ' After a HeaderPivot, the previous subreport is closed if one was opened. A
                    ' new one is written with heading label/value pairs followed by the detail
                    ' labels, and W_PrtFooter then allows one footer for this subreport.
                    If W_LbTit = True Then
                        If W_LabFic = True Then
                            PrintLine(5, Space(5) & "</subreport>")
                        End If
                        W_LabFic = True
                        PrintLine(5, Space(5) & "<subreport>")
                        NomTableSub = True
                        PrintLine(5, Space(10) & "<heading>")
                        For I = 1 To UBound(BloTit)
                            PrintLine(5, Space(15) & "<" & BlankOff(BloTit(I).selLabel) & "_Lbl>" & CleanChar(BloTit(I).selLabel) & "</" & BlankOff(BloTit(I).selLabel) & "_Lbl>")
                            PrintLine(5, Space(15) & "<" & BlankOff(BloTit(I).selLabel) & ">" & CleanChar(F_Lblcol(I)) & "</" & BlankOff(BloTit(I).selLabel) & ">")
                        Next I

                        PrintLine(5, Space(10) & "</heading>")
                        PrintLine(5, Space(10) & "<detail_labels>")
                        For I = 1 To UBound(Lb_Ratt)
                            PrintLine(5, Space(15) & "<" & BlankOff(Lb_Ratt(I).selLabel) & "_Lbl>" & CleanChar(Lb_Ratt(I).selLabel) & "</" & BlankOff(Lb_Ratt(I).selLabel) & "_Lbl>")

                        Next I

                        PrintLine(5, Space(10) & "</detail_labels>")

                        W_LbTit = False
                        W_PrtFooter = True
                    End If


                    ' Every detail line yields one detail_values block, with each value under an
                    ' element named from its label through BlankOff and its text passed through
                    ' CleanChar.
                    PrintLine(5, Space(10) & "<detail_values>")

                    For I = 1 To UBound(Lb_Ratt)
                        PrintLine(5, Space(15) & "<" & BlankOff(Lb_Ratt(I).selLabel) & ">" & CleanChar(Lb_Tmp(I)) & "</" & BlankOff(Lb_Ratt(I).selLabel) & ">")

                    Next I

                    PrintLine(5, Space(10) & "</detail_values>")


                End If


                ' A FooterPivot at the examined slot, when footer references exist, is counted in
                ' W_NumObj. Each reference is read from the row RefRows away once ArrayRowStatus
                ' returns True for the span.
                If Pro(1, U_FooTit) = "FooterPivot" And UBound(BloFoot) >= 1 Then

                    W_NumObj = W_NumObj + 1

                    Dim W_CtrLig As String = ""

                    For I = 1 To UBound(BloFoot)
                        F_FooTot(I) = ""
                        W_RowOK = True
                        If BloFoot(I).RefRows > 0 Then  'Lignes sont en dessous du FooterPivot
                            W_RowOK = ArrayRowStatus(U_FooTit, U_FooTit + BloFoot(I).RefRows, "FooterPivot")
                        Else
                            W_RowOK = ArrayRowStatus(U_FooTit + BloFoot(I).RefRows, U_FooTit, "FooterPivot")
                        End If

                        If W_RowOK = True And Len(Pro(2, U_FooTit + BloFoot(I).RefRows) & Spc) >= ((BloFoot(I).SelCol + BloFoot(I).SelLen) - 1) Then
                            F_FooTot(I) = _
                               Mid$(Pro(2, U_FooTit + BloFoot(I).RefRows) _
                               , BloFoot(I).SelCol _
                               , BloFoot(I).SelLen)
                        End If

                    Next I

                    ' Only the first footer after a heading is written. Later footers before the
                    ' next heading are read but not output, because W_PrtFooter is cleared here.
                    If W_PrtFooter = True Then

                        PrintLine(5, Space(10) & "<footer>")
                        'pour chaque ligne Footer on écrit les valeurs positionnées sur des libellés
                        For I = 1 To UBound(BloFoot)
                            PrintLine(5, Space(15) & "<" & BlankOff(BloFoot(I).selLabel) & "_Lbl>" & CleanChar(BloFoot(I).selLabel) & "</" & BlankOff(BloFoot(I).selLabel) & "_Lbl>")
                            PrintLine(5, Space(15) & "<" & BlankOff(BloFoot(I).selLabel) & ">" & CleanChar(F_FooTot(I)) & "</" & BlankOff(BloFoot(I).selLabel) & ">")

                        Next I
                        PrintLine(5, Space(10) & "</footer>")

                        W_PrtFooter = False
                    End If

                    ' W_File_OK is set once, when both pivots are configured and footers have come
                    ' to outnumber headings.
                    If W_HdsFlg = True And W_FtsFlg = True And W_File_OK = False Then
                        If (W_NumPag < W_NumObj) = True Then
                            W_File_OK = True
                        End If
                    End If
                End If

                ' The window shifts down one slot: slot 1's line is discarded, and slot BloMem is
                ' overwritten by the next kept line.
                For I = 2 To BloMem
                    Pro(1, I - 1) = Pro(1, I)
                    Pro(2, I - 1) = Pro(2, I)
                Next I
            End If

        Loop Until EOF(3)


        ' The last opened subreport is closed only here, since each other subreport is closed when
        ' the next one opens.
        If NomTableSub = True Then
            PrintLine(5, Space(5) & "</subreport>")
        End If

        PrintLine(5, "</report>")

        Finally
            FileClose(3)
            FileClose(5)
        End Try

        ' The temporary file is copied to its final path and then deleted. If the copy throws, the
        ' delete is skipped and the temporary file remains. Failures are logged with the routine
        ' name, the time and the message, but only when GenerateLog is set.
        Try
            FileCopy(XMLFileOutput, XMLFileOutput_Fin)
            Kill(XMLFileOutput)
        Catch ex As Exception
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "CreateXML")
                PrintLine(12, Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        End Try

    End Sub
End Module
