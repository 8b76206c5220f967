Partial Module Module1

    'Create LayoutDef.dtd
    Public Sub Create_DTD()
        Dim HaveHeader, HaveDetailColumn, HaveDetalilRowRef, HaveFooter As Boolean
        Dim MyStr As String
        Dim I As Short
        Dim RowHeader As Boolean
        Dim SaveST As SelSt
        Try
            HaveHeader = False
            HaveDetailColumn = False
            HaveDetalilRowRef = False
            HaveFooter = False
            ' The first pass sets the section flags that decide which groups the subreport content
            ' model lists. It also remembers the last Title entry, whose text and label name the
            ' DTD file.
            For I = 1 To UBound(ST)
                'blank unused segments value
                If ST(I).SelType = "HeaderRef" Or ST(I).SelType = "DetailColumn" Or ST(I).SelType = "DetailRowRef" Or ST(I).SelType = "FooterRef" Then
                    ' Entries of the four section types get their selection text overwritten, so
                    ' later readers of ST see the marker instead of the entered text.
                    ST(I).SelText = "XXX" '/// to be used as a string for null value elements
                End If
                If ST(I).SelType = "Title" Then
                    SaveST = ST(I)
                End If
                If ST(I).SelType = "HeaderRef" Then
                    HaveHeader = True
                End If
                If ST(I).SelType = "DetailColumn" Then
                    HaveDetailColumn = True
                End If
                If ST(I).SelType = "DetailRowRef" Then
                    HaveDetalilRowRef = True
                    HaveDetailColumn = True

                End If
                If ST(I).SelType = "FooterRef" Then
                    HaveFooter = True
                End If
            Next I
            'Build DTD file
            DTDFileOutput = RootDirectory & "\InputFiles\" & CleanFileName(SaveST.SelText & " " & SaveST.selLabel) & RndVal & ".dtd"
            ' Both paths use the same cleaned name, built as title text, then a space, then the
            ' title label.
            DTDFileOutput_Fin = FSOutput & "\" & CleanFileName(SaveST.SelText & " " & SaveST.selLabel) & ".dtd"
            ' File number 15 stays open for all of the DTD writing and is closed only at the end
            ' of the Try block. An exception partway through therefore leaves it open.
            FileOpen(15, DTDFileOutput, OpenMode.Output)
            PrintLine(15, "<!ELEMENT report (subreport+)>")
            'Create Subreport definition
            Print(15, Space(3) & "<!ELEMENT subreport (")
            ' The trailing comma after heading? is written only when another group follows.
            ' footer? is written after the detail groups when detail columns exist, and on its
            ' own otherwise.
            If HaveHeader Then
                If HaveDetailColumn Or HaveFooter Then
                    Print(15, "heading?,")
                Else
                    Print(15, "heading?")
                End If
            End If
            If HaveDetailColumn Then
                If HaveFooter Then
                    Print(15, "detail_labels?,detail_values+,footer?")
                Else
                    Print(15, "detail_labels?,detail_values+")
                End If
            ElseIf HaveFooter Then
                Print(15, "footer?")
            End If
            PrintLine(15, ")>")
            'Create Heading section
            If HaveHeader Then
                Print(15, Space(6) & "<!ELEMENT heading (")
                MyStr = ""
                For I = 1 To UBound(ST)
                    If ST(I).SelType = "HeaderRef" Then
                        ' Each header selection adds a label element and a value element in
                        ' selection order. For labels "Name" and "Ship Date" this gives
                        ' "Name_Lbl,Name,Ship_Date_Lbl,Ship_Date,".
                        MyStr = MyStr & BlankOff(ST(I).selLabel) & "_Lbl," & BlankOff(ST(I).selLabel) & ","
                    End If
                Next I
                ' Mid with Len - 1 drops the trailing comma before the model is closed.
                PrintLine(15, Mid(MyStr, 1, Len(MyStr) - 1) & ")>")
                'Header selection Label
                For I = 1 To UBound(ST)
                    If ST(I).SelType = "HeaderRef" Then
                        ' Every declared name comes from BlankOff, so it matches the name used in
                        ' the content model above.
                        PrintLine(15, Space(9) & "<!ELEMENT " & BlankOff(ST(I).selLabel) & "_Lbl (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " & BlankOff(ST(I).selLabel) & "_Lbl id ID #IMPLIED>")
                        PrintLine(15, Space(9) & "<!ELEMENT " & BlankOff(ST(I).selLabel) & " (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " & BlankOff(ST(I).selLabel) & " id ID #IMPLIED>")
                    End If
                Next I
            End If
            'Create Detail columns section
            If HaveDetailColumn Then
                'Detail selections label
                Print(15, Space(6) & "<!ELEMENT detail_labels (")
                MyStr = ""
                For I = 1 To UBound(ST)
                    If ST(I).SelType = "DetailColumn" Then
                        ' DetailColumn and DetailRowRef entries share one list in ST order, so the
                        ' column labels and values keep the order of the selections.
                        MyStr = MyStr & BlankOff(ST(I).selLabel) & "_Lbl,"
                    End If
                    If ST(I).SelType = "DetailRowRef" Then
                        MyStr = MyStr & BlankOff(ST(I).selLabel) & "_Lbl,"
                    End If
                Next
                ' HaveDetailColumn guarantees at least one entry, so MyStr is never empty here and
                ' the Len - 1 cut is safe.
                PrintLine(15, Mid(MyStr, 1, Len(MyStr) - 1) & ")>")
                For I = 1 To UBound(ST)
                    If ST(I).SelType = "DetailColumn" Then
                        PrintLine(15, Space(9) & "<!ELEMENT " & BlankOff(ST(I).selLabel) & "_Lbl (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " & BlankOff(ST(I).selLabel) & "_Lbl id ID #IMPLIED>")
                    End If
                    If ST(I).SelType = "DetailRowRef" Then
                        PrintLine(15, Space(9) & "<!ELEMENT " & BlankOff(ST(I).selLabel) & "_Lbl (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " & BlankOff(ST(I).selLabel) & "_Lbl id ID #IMPLIED>")
                    End If
                Next I
                'Detail selections
                Print(15, Space(6) & "<!ELEMENT detail_values (")
                MyStr = ""
                For I = 1 To UBound(ST)
                    If ST(I).SelType = "DetailColumn" Then
                        MyStr = MyStr & BlankOff(ST(I).selLabel) & ","
                    End If
                    If ST(I).SelType = "DetailRowRef" Then
                        MyStr = MyStr & BlankOff(ST(I).selLabel) & ","
                    End If
                Next
                ' detail_values repeats the same names without the _Lbl suffix. The parent model
                ' allows it one or more times, once per data row.
                PrintLine(15, Mid(MyStr, 1, Len(MyStr) - 1) & ")>")
                For I = 1 To UBound(ST)
                    If ST(I).SelType = "DetailColumn" Then
                        PrintLine(15, Space(9) & "<!ELEMENT " & BlankOff(ST(I).selLabel) & " (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " & BlankOff(ST(I).selLabel) & " id ID #IMPLIED>")
                    End If
                    If ST(I).SelType = "DetailRowRef" Then
                        PrintLine(15, Space(9) & "<!ELEMENT " & BlankOff(ST(I).selLabel) & " (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " & BlankOff(ST(I).selLabel) & " id ID #IMPLIED>")
                    End If
                Next I
            End If
            'Create footer section
            If HaveFooter Then
                Print(15, Space(6) & "<!ELEMENT footer (")
                MyStr = ""
                For I = 1 To UBound(ST)
                    If ST(I).SelType = "FooterRef" Then
                        ' Footer selections follow the same label-then-value pairing as the
                        ' heading section.
                        MyStr = MyStr & BlankOff(ST(I).selLabel) & "_Lbl," & BlankOff(ST(I).selLabel) & ","

                    End If
                Next I
                PrintLine(15, Mid(MyStr, 1, Len(MyStr) - 1) & ")>")
                'Footer Selection Label
                For I = 1 To UBound(ST)
                    If ST(I).SelType = "FooterRef" Then
                        PrintLine(15, Space(9) & "<!ELEMENT " & BlankOff(ST(I).selLabel) & "_Lbl (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " & BlankOff(ST(I).selLabel) & "_Lbl id ID #IMPLIED>")
                        PrintLine(15, Space(9) & "<!ELEMENT " & BlankOff(ST(I).selLabel) & " (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " & BlankOff(ST(I).selLabel) & " id ID #IMPLIED>")
                    End If
                Next I
            End If
            ' The working file must be closed before the copy below can read it and before Kill
            ' can delete it.
            FileClose(15)
        Catch EX As Exception
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append)
                PrintLine(12, "CreateDTD")
                PrintLine(12, Now)
                PrintLine(12, EX.Message)
                FileClose(12)
            End If
        End Try
        ' This runs even if writing failed above. In that case the copy or delete error is caught
        ' and logged here.
        Try
            FileCopy(DTDFileOutput, DTDFileOutput_Fin)
            Kill(DTDFileOutput)
        Catch EX As Exception
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append)
                PrintLine(12, "CreateDTD")
                PrintLine(12, Now)
                PrintLine(12, EX.Message)
                FileClose(12)
            End If
        End Try
    End Sub

    Public Sub CreateListOfValues(ByRef ListNamex As String)
        Dim DR As DataRow
        Dim DT As DataTable
        Dim DTx As DataTable
        ' With XmlResolver set to Nothing, the reader fetches no external DTDs or entities that
        ' the list file refers to.
        Dim Reader As New System.Xml.XmlTextReader(XML_ListOfValues)
        Reader.XmlResolver = Nothing
        ' ReadXml loads into the shared ds DataSet, so rows from earlier calls stay in its tables.
        ds.ReadXml(Reader)
        Reader.Close()
        DTx = ds_temp.Tables("Tmp_LV")
        DT = ds.Tables("ListOfValues")
        DR = DT.NewRow
        ' Slot 0 is left empty and matches are stored from index 1, following the 1-based
        ' convention used for ST. A list with no matching rows ends with UBound 0.
        ReDim ListOfValues(0)
        Try
            Dim row As DataRow
            For Each row In DT.Rows
                DR = row
                ' Column 0 holds the list name and column 1 holds the value. For the rows
                ' ("Color","Red"), ("Size","L"), ("Color","Blue") and list name "Color", the
                ' result is ListOfValues(1) = "Red" and ListOfValues(2) = "Blue".
                If DR.Item(0) = ListNamex Then
                    ReDim Preserve ListOfValues(UBound(ListOfValues) + 1)
                    ListOfValues(UBound(ListOfValues)) = DR.Item(1)
                End If
            Next
        Catch EX As Exception
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append)
                PrintLine(12, "CreateListOfValues")
                PrintLine(12, Now)
                PrintLine(12, EX.Message)
                FileClose(12)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Characters outside space, digits and ASCII letters each become an underscore, and spaces are
    ''' kept. For example, "Q1 Sales/Costs" becomes "Q1 Sales_Costs". An empty input returns an
    ''' empty string.
    ''' </summary>
    Public Function CleanFileName(ByVal TextfileN As String)
        Dim I As Integer
        Dim outtext As String = ""
        For I = 1 To Len(TextfileN)
            If InStr(" 0123456789qwertyuiopasdfghjklzxcvbnmQWERTYUIOPASDFGHJKLZXCVBNM", Mid(TextfileN, I, 1)) = 0 Then
                outtext = outtext & "_"
            Else
                outtext = outtext & Mid(TextfileN, I, 1)
            End If
        Next
        Return outtext
    End Function

    ''' <summary>
    ''' Returns True when every row from StartRowx to StopRowx is empty, equals MainStatus, or is
    ''' "Blank Row". A single other status makes it False. If StartRowx is greater than StopRowx,
    ''' the loop does not run and the result is True.
    ''' </summary>
    Public Function ArrayRowStatus(ByRef StartRowx As Short, ByRef StopRowx As Short, ByRef MainStatus As String) As Boolean
        'Status Row
        Dim I As Short
        ArrayRowStatus = True
        For I = StartRowx To StopRowx
            If Pro(1, I) <> "" And Pro(1, I) <> MainStatus And Pro(1, I) <> "Blank Row" Then
                ArrayRowStatus = False
            End If
        Next I
    End Function

    ''' <summary>
    ''' Turns a label into an XML element name. The argument is ByRef and is trimmed in place, so
    ''' the caller's variable loses its outer spaces.
    ''' </summary>
    Public Function BlankOff(ByRef LblString As String) As String
        Dim MyStr As String = ""
        Dim I As Short
        LblString = Trim(LblString)
        ' XML names cannot begin with a digit, so a leading digit gets the prefix "XX_". For
        ' example, "1st Qty" becomes "XX_1st_Qty". The check reads the first character of the
        ' trimmed text.
        If InStr(1, "0123456789", Mid(LblString, 1, 1)) > 0 Then MyStr = MyStr & "XX_"
        If Len(LblString) >= 1 Then
            For I = 1 To Len(LblString)
                ' Inner spaces and any character that is not an ASCII letter or digit each become
                ' an underscore. Two different labels can therefore map to the same element name.
                If Mid(LblString, I, 1) = " " Or InStr(1, "0123456789qwertyuiopasdfghjklzxcvbnmQWERTYUIOPASDFGHJKLZXCVBNM", Mid(LblString, I, 1)) = 0 Then
                    MyStr = MyStr & "_"
                Else
                    MyStr = MyStr & Mid(LblString, I, 1)
                End If
            Next I
        End If
        Return MyStr
    End Function

    ''' <summary>
    ''' Escapes text for XML content. Like BlankOff, it trims the ByRef argument in place.
    ''' </summary>
    Public Function CleanChar(ByRef LblString As String) As String
        Dim MyStr As String = ""
        Dim I As Short
        Dim ABC As String
        LblString = Trim(LblString)

        If Len(LblString) >= 1 Then
            For I = 1 To Len(LblString)
                ABC = Mid(LblString, I, 1)
                If Mid(LblString, I, 1) = "&" Then
                    ' Each character is tested against the original input rather than the growing
                    ' result. This means the ampersand inside an entity added here is never
                    ' escaped a second time.
                    ABC = "&amp;"
                End If
                If Mid(LblString, I, 1) = ">" Then
                    ABC = "&gt;"
                End If
                If Mid(LblString, I, 1) = "<" Then
                    ABC = "&lt;"
                End If
                If Mid(LblString, I, 1) = """" Then
                    ABC = "&quot;"
                End If
                If Mid(LblString, I, 1) = "'" Then
                    ' An apostrophe is replaced by a space rather than by an entity. For example,
                    ' "O'Neil & Co" becomes "O Neil &amp; Co".
                    ABC = " "
                End If

                MyStr = MyStr & ABC
            Next I
        End If
        Return MyStr
    End Function

End Module
