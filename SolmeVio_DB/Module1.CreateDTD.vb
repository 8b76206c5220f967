Imports System.xml
Partial Module Module1


    Public Sub Create_DTD()

        'Begin create DTD file
        Dim someError As System.Exception
        Try
            Dim HasHeading As Boolean
            Dim HasDetail As Boolean
            Dim HasDetail_lbl As Boolean
            Dim HasFooter As Boolean
            Dim TextfileN As SelSt

            Dim i As Int16
            Dim s As String
            HasHeading = False
            HasDetail = False
            HasDetail_lbl = False
            HasFooter = False

            ' One pass over the selections sets the section flags and picks the title entry; if
            ' several entries are titles, the last one wins.
            For i = 1 To UBound(ST)
                If ST(i).SelType = "HeaderRef" Or ST(i).SelType = "DetailColumn" Or ST(i).SelType = "DetailRowRef" Or ST(i).SelType = "FooterRef" Then
                    ' The SelText of header, detail-column, detail-row and footer entries is
                    ' overwritten in ST itself, so later readers of ST see "XXX" there.
                    ST(i).SelText = "XXX"
                End If
                If ST(i).SelType = "Title" Then
                    TextfileN = ST(i)
                End If
                If ST(i).SelType = "HeaderRef" Then
                    HasHeading = True
                End If

                If ST(i).SelType = "DetailColumn" Then
                    HasDetail = True
                End If


                If ST(i).SelType = "DetailRowRef" Then
                    HasDetail_lbl = True
                    HasDetail = True
                End If

                If ST(i).SelType = "FooterRef" Then
                    HasFooter = True
                End If
            Next

            ' For example, a title with SelText "Sales" and selLabel "Q1/2" gives "Sales Q1_2"
            ' followed by RndVal and ".dtd", because CleanFileName keeps spaces and turns "/" into
            ' "_".
            DTDFileOutput = RootDirectory & "\InputFiles\" & CleanFileName(TextfileN.SelText & " " & TextfileN.selLabel) & RndVal & ".dtd"
            DTDFileOutput_Fin = FSOutput & "\" & CleanFileName(TextfileN.SelText & " " & TextfileN.selLabel) & ".dtd"

            FileOpen(15, DTDFileOutput, OpenMode.Output)

            PrintLine(15, "<!ELEMENT report (subreport+)>")
            ' Writes the subreport content model; with heading, detail and footer it reads
            ' (heading?,detail_labels?,detail_values+,footer?), and footer? is always written
            ' last.
            Print(15, Space(3) & "<!ELEMENT subreport (")
            If HasHeading Then
                If HasDetail Or HasFooter Then
                    Print(15, "heading?,")
                Else
                    Print(15, "heading?")
                End If
            End If
            If HasDetail Then
                If HasFooter Then
                    Print(15, "detail_labels?,detail_values+,footer?")
                Else
                    Print(15, "detail_labels?,detail_values+")
                End If

            ElseIf HasFooter Then
                Print(15, "footer?")
            End If
            PrintLine(15, ")>")

            If HasHeading Then
                Print(15, Space(6) & "<!ELEMENT heading (")
                ' Pairs a label element with a value element for each header entry, in ST order,
                ' then drops the trailing comma; HasHeading guarantees s is not empty, so Len(s)-1
                ' is at least 1. For example, "Order No" and "Date" give
                ' (Order_No_Lbl,Order_No,Date_Lbl,Date).
                s = ""
                For i = 1 To UBound(ST)
                    If ST(i).SelType = "HeaderRef" Then
                        s = s & BlankOff(ST(i).selLabel) & "_Lbl," & BlankOff(ST(i).selLabel) & ","
                    End If
                Next
                PrintLine(15, Mid(s, 1, Len(s) - 1) & ")>")

                ' Every element gets an optional ID attribute named id.
                For i = 1 To UBound(ST)
                    If ST(i).SelType = "HeaderRef" Then
                        PrintLine(15, Space(9) & "<!ELEMENT " & BlankOff(ST(i).selLabel) & "_Lbl" & " (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " & BlankOff(ST(i).selLabel) & "_Lbl" & " id ID #IMPLIED>")

                        PrintLine(15, Space(9) & "<!ELEMENT " & BlankOff(ST(i).selLabel) & " (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " & BlankOff(ST(i).selLabel) & " id ID #IMPLIED>")
                    End If
                Next
            End If

            If HasDetail Then

                ' detail_labels lists only the "_Lbl" names of detail columns and detail rows,
                ' while detail_values below lists the same names without the suffix, in the same
                ' order.
                Print(15, Space(6) & "<!ELEMENT detail_labels (")
                s = ""
                For i = 1 To UBound(ST)
                    If ST(i).SelType = "DetailColumn" Then
                        s = s & BlankOff(ST(i).selLabel) & "_Lbl,"
                    End If
                    If ST(i).SelType = "DetailRowRef" Then
                        s = s & BlankOff(ST(i).selLabel) & "_Lbl,"
                    End If
                Next
                PrintLine(15, Mid(s, 1, Len(s) - 1) & ")>")

                For i = 1 To UBound(ST)
                    If ST(i).SelType = "DetailColumn" Then
                        PrintLine(15, Space(9) & "<!ELEMENT " & BlankOff(ST(i).selLabel) & "_Lbl" & " (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " & BlankOff(ST(i).selLabel) & "_Lbl" & " id ID #IMPLIED>")
                    End If
                    If ST(i).SelType = "DetailRowRef" Then
                        PrintLine(15, Space(9) & "<!ELEMENT " & BlankOff(ST(i).selLabel) & "_Lbl" & " (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " & BlankOff(ST(i).selLabel) & "_Lbl" & " id ID #IMPLIED>")
                    End If
                Next




                Print(15, Space(6) & "<!ELEMENT detail_values (")
                s = ""
                For i = 1 To UBound(ST)
                    If ST(i).SelType = "DetailColumn" Then
                        s = s & BlankOff(ST(i).selLabel) & ","
                    End If
                    If ST(i).SelType = "DetailRowRef" Then
                        s = s & BlankOff(ST(i).selLabel) & ","
                    End If
                Next
                PrintLine(15, Mid(s, 1, Len(s) - 1) & ")>")

                For i = 1 To UBound(ST)
                    If ST(i).SelType = "DetailColumn" Then
                        PrintLine(15, Space(9) & "<!ELEMENT " & BlankOff(ST(i).selLabel) & " (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " & BlankOff(ST(i).selLabel) & " id ID #IMPLIED>")
                    End If
                    If ST(i).SelType = "DetailRowRef" Then
                        PrintLine(15, Space(9) & "<!ELEMENT " & BlankOff(ST(i).selLabel) & " (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " & BlankOff(ST(i).selLabel) & " id ID #IMPLIED>")
                    End If
                Next

            End If
            If HasFooter Then
                Print(15, Space(6) & "<!ELEMENT footer (")
                ' The footer follows the heading pattern, a label element and a value element per
                ' footer entry.
                s = ""
                For i = 1 To UBound(ST)
                    If ST(i).SelType = "FooterRef" Then
                        s = s & BlankOff(ST(i).selLabel) & "_Lbl," & BlankOff(ST(i).selLabel) & ","
                    End If
                Next
                PrintLine(15, Mid(s, 1, Len(s) - 1) & ")>")


                For i = 1 To UBound(ST)
                    If ST(i).SelType = "FooterRef" Then
                        PrintLine(15, Space(9) & "<!ELEMENT " & BlankOff(ST(i).selLabel) & "_Lbl" & " (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " & BlankOff(ST(i).selLabel) & "_Lbl" & " id ID #IMPLIED>")

                        PrintLine(15, Space(9) & "<!ELEMENT " & BlankOff(ST(i).selLabel) + " (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " & BlankOff(ST(i).selLabel) + " id ID #IMPLIED>")
                    End If

                Next


            End If

            FileClose(15)
        Catch someError
            If GenerateLog = True Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)

                PrintLine(12, "Create_DTD 1")
                PrintLine(12, Now)
                PrintLine(12, someError.Message)

                FileClose(12)
            End If

        End Try
        ' Runs even when writing failed; the temporary file is deleted only after the copy
        ' succeeds, because an error in FileCopy skips Kill.
        Try
            FileCopy(DTDFileOutput, DTDFileOutput_Fin)
            Kill(DTDFileOutput)
        Catch someError
            If GenerateLog = True Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)

                PrintLine(12, "Create_DTD 2")
                PrintLine(12, Now)
                PrintLine(12, someError.Message)

                FileClose(12)
            End If

        End Try
    End Sub
    Public Sub CreateListOfValues(ByRef ListNamex As String)
        Dim someError As System.Exception
        ' ReadXml sits outside the Try, so an error while loading the XML reaches the caller and
        ' is not logged.
        ds.ReadXml(XML_ListOfValues)
        Dim ds_tb_LV As DataTable
        Dim dr As DataRow
        Dim tb As DataTable

        'output DataTable
        tb = ds_temp.Tables("Tmp_LV")
        ds_tb_LV = ds.Tables("ListOfValues")
        dr = ds_tb_LV.NewRow
        ReDim ListOfValues(0)
        Try
            ' Keeps rows whose first column equals ListNamex and appends their second column. For
            ' example, rows (Region,North), (Color,Red) and (Region,South) with "Region" give {"",
            ' "North", "South"}.
            For Each dr In ds_tb_LV.Rows
                If dr(0) = ListNamex Then
                    ReDim Preserve ListOfValues(UBound(ListOfValues) + 1)
                    ListOfValues(UBound(ListOfValues)) = dr(1)
                End If
            Next
        Catch someError
            If GenerateLog = True Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)

                PrintLine(12, "CreateListOfValues")
                PrintLine(12, Now)
                PrintLine(12, someError.Message)

                FileClose(12)
            End If

        End Try
    End Sub


    ''' <summary>
    ''' Keeps letters, digits and spaces and replaces every other character with "_", so the result
    ''' has the same length as the input; an empty input gives "".
    ''' </summary>
    Public Function CleanFileName(ByVal TextfileN As String) As Object
        Dim i As Integer
        Dim s As String
        s = ""
        For i = 1 To Len(TextfileN)
            If (InStr(" 0123456789qwertyuiopasdfghjklzxcvbnmQWERTYUIOPASDFGHJKLZXCVBNM", Mid(TextfileN, i, 1)) = 0) Then
                s = s + "_"
            Else
                s = s & Mid(TextfileN, i, 1)
            End If
        Next
        Return (s)
    End Function
    ''' <summary>
    ''' The range is inclusive, and when StartRowx is greater than StopRowx no row is checked and
    ''' the result is True. For example, the statuses "", "Done" and "Blank Row" with MainStatus
    ''' "Done" give True, while any "Pending" gives False.
    ''' </summary>
    Public Function ArrayRowStatus(ByRef StartRowx As Int16, ByRef StopRowx As Int16, ByRef MainStatus As String) As Boolean
        ' result true if all Rows are empty, blank rows or have MainStatus
        Dim i As Int16
        ArrayRowStatus = True
        For i = StartRowx To StopRowx
            If (Pro(1, i) <> "" And Pro(1, i) <> MainStatus And Pro(1, i) <> "Blank Row") Then
                ArrayRowStatus = False
            End If
        Next
    End Function
    ''' <summary>
    ''' Builds an element name: the caller's argument is trimmed in place, a leading digit adds the
    ''' prefix "XX_", and every non-alphanumeric character becomes "_". For example, " 2nd Qty "
    ''' gives "XX_2nd_Qty", and "A-B" and "A B" both give "A_B". An empty label gives "XX_", because
    ''' InStr with an empty search string returns the start position.
    ''' </summary>
    Public Function BlankOff(ByRef LblString As String) As String
        Dim i As Int16
        BlankOff = ""
        LblString = Trim(LblString)
        If InStr(1, "0123456789", Mid(LblString, 1, 1)) > 0 Then
            BlankOff = BlankOff & "XX_"
        End If

        If Len(LblString) >= 1 Then
            For i = 1 To Len(LblString)
                If (Mid(LblString, i, 1) = " " Or InStr(1, "0123456789qwertyuiopasdfghjklzxcvbnmQWERTYUIOPASDFGHJKLZXCVBNM", Mid(LblString, i, 1)) = 0) Then
                    BlankOff = BlankOff + "_"
                Else
                    BlankOff = BlankOff & Mid(LblString, i, 1)
                End If
            Next
        End If

    End Function
    ''' <summary>
    ''' Escapes each character on its own, so the "&amp;" of an entity that was just written is
    ''' never escaped again. The apostrophe becomes a space, and the argument is trimmed in place.
    ''' For example, "Tom's &lt;b&gt;" gives "Tom s &amp;lt;b&amp;gt;".
    ''' </summary>
    Public Function CleanChar(ByRef LblString As String) As String
        Dim i As Int16
        Dim s As String
        CleanChar = ""
        LblString = Trim(LblString)


        If Len(LblString) >= 1 Then
            For i = 1 To Len(LblString)
                s = Mid(LblString, i, 1)
                If Mid(LblString, i, 1) = "&" Then s = "&amp;"
                If Mid(LblString, i, 1) = ">" Then s = "&gt;"
                If Mid(LblString, i, 1) = "<" Then s = "&lt;"
                If Mid(LblString, i, 1) = """" Then s = "&quot;"
                If Mid(LblString, i, 1) = "'" Then s = " "
                CleanChar = CleanChar + s
            Next
        End If
    End Function

End Module
