Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VBCore = Microsoft.VisualBasic.Information
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileSystem
Imports Microsoft.VisualBasic.DateAndTime
Imports system.xml
Imports system.IO


Partial Module modMain

    ''' <summary>
    ''' Builds a dataset file from the report XML in XMLFileOutput by reading that file three times.
    ''' The first pass collects column names, the second picks a type for each column, and the third
    ''' fills HeaderTable, DetailTable and FooterTable and writes them to DatasetFileOutput.
    ''' Afterwards it can merge records that share a doc_nbr and can put an encoding into the XML
    ''' declaration.
    ''' </summary>
    Public Sub Create_DataSet()

        Dim xmlTxtReader As XmlTextReader = Nothing
        Dim bFound As Boolean, iDCount As Integer
        Dim strHead As String
        Dim bIsHeading, blnFootField As Boolean
        ' These are the name lists for the three sections. Element 0 is never filled, so every
        ' column loop starts at 1, and column i of a table matches entry i of its list.
        Dim strHeadList(0), strDetailList(0), strFootList(0) As String
        ' These hold the values of the record being read. They run parallel to the name lists and
        ' are rebuilt each time a section starts.
        Dim arrHead(0), arrDetail(0), arrFoot(0) As String
        ' These hold the type chosen for each column, parallel to the name lists: "", "String",
        ' "Double", "Integer" or "Date".
        Dim strVarType(0), strDetailVarType(0), strFootVartype(0) As String
        Dim dsXMLDataSet As New DataSet
        Dim tblHeaderTable As New DataTable("HeaderTable")
        Dim tblDetailTable As New DataTable("DetailTable")
        Dim tblFooterTable As New DataTable("FooterTable")
        Dim tblDataSet As DataTable
        Dim rowDetail, rowFooter, rowNewRowDetail As DataRow
        Dim blnFirstRow As Boolean
        Dim file As FileInfo
        Dim strHeaderName As String
        Dim strDetailName, strFootName As String
        Dim strApplPath As String
        Dim sCrystalFolder As String, strFolder As String
        Dim dsDataTypeSet As DataSet
        Dim iList1, iList2 As Integer
        Dim sVarType As String

        file = New FileInfo("ffff")

        ' Errors while building the type-file path are ignored, and strApplPath keeps whatever
        ' value it had reached, which may be empty.
        Try
            ' The file name after the last backslash is taken only when the path ends in ".xml".
            ' For C:\out\inv.xml, strFolder is "inv.xml", so the type file looked for is
            ' DataSet_inv.xml.
            If Mid(XMLFileOutput, Len(XMLFileOutput) - 3) = ".xml" Then
                strFolder = Mid(XMLFileOutput, InStrRev(XMLFileOutput, "\") + 1)
            End If

            sCrystalFolder = GetFSISetting("Crystal_Folder")

            If sCrystalFolder <> "" Then strApplPath = sCrystalFolder & "\DataType\DatasetType\DataSet_" & strFolder
            If strApplPath <> "" Then file = New FileInfo(strApplPath)
            ' The Crystal_Folder location is used only when that setting is not empty and the type
            ' file exists there. Otherwise the same relative path under RootDirectory is used,
            ' whether or not that file exists.
            If strApplPath = "" OrElse file.Exists = False Then
                strApplPath = RootDirectory & "\DataType\DatasetType\DataSet_" & strFolder
            End If

        Catch ex As Exception

        End Try

        ' A type file holds rows whose first column is a field name and whose second is String,
        ' Double, Integer or Date. These rows override the inferred types further down. A missing
        ' or unreadable file leaves this DataSet with no tables, so inference alone decides the
        ' types.
        dsDataTypeSet = New DataSet("DataSet_Type")

        Try
            file = New FileInfo(strApplPath)
            If file.Exists Then
                dsDataTypeSet.ReadXml(strApplPath)
            End If
        Catch ex As Exception

        End Try

        tblDataSet = New DataTable("DataSetFile")
        ' iDCount numbers the headings in the last pass. It starts at zero, so the first heading
        ' gets ID 1.
        iDCount = 0

        Try
            ' First pass: collect the distinct column names. Heading and footer names come from
            ' the text of elements whose names contain "_Lbl". Every text node inside
            ' detail_labels is a detail name.
            xmlTxtReader = New XmlTextReader(XMLFileOutput)
            ' Setting the resolver to Nothing stops the reader from fetching external DTDs or
            ' entities.
            xmlTxtReader.XmlResolver = Nothing
            xmlTxtReader.WhitespaceHandling = WhitespaceHandling.All
            Do While (xmlTxtReader.Read)
                Select Case xmlTxtReader.NodeType
                    Case XmlNodeType.Element
                        ' The node is an element.
                        If xmlTxtReader.Name = "heading" Then strHead = "heading"
                        ' strHead tracks the section being read and stays set until that section's
                        ' end tag resets it to "none". bIsHeading is recomputed for every element,
                        ' so it always refers to the element opened last.
                        If strHead = "heading" And InStr(xmlTxtReader.Name.ToString, "_Lbl") > 0 Then
                            bIsHeading = True
                        Else
                            bIsHeading = False
                        End If
                        If xmlTxtReader.Name = "detail_labels" Then strHead = "detail_labels"
                        If xmlTxtReader.Name = "footer" Then strHead = "footer"
                        If strHead = "footer" And InStr(xmlTxtReader.Name.ToString, "_Lbl") > 0 Then
                            blnFootField = True
                        Else
                            blnFootField = False
                        End If
                    Case XmlNodeType.Text
                        If strHead = "heading" And bIsHeading = True Then
                            bFound = False
                            For iList1 = 0 To UBound(strHeadList)
                                ' The scan includes element 0, which is Nothing, and VB treats
                                ' Nothing and "" as equal, so an empty label is never added. A
                                ' repeated label is kept only once, in the order first seen.
                                If strHeadList(iList1) = BlankOff(xmlTxtReader.Value) Then bFound = True
                            Next iList1
                            If bFound = False Then
                                ReDim Preserve strHeadList(UBound(strHeadList) + 1)
                                strHeadList(UBound(strHeadList)) = BlankOff(xmlTxtReader.Value)
                            End If
                        End If
                        ' Unlike heading and footer, every text node here counts as a name, with
                        ' no "_Lbl" test.
                        If strHead = "detail_labels" Then
                            bFound = False
                            For iList1 = 0 To UBound(strDetailList)
                                If strDetailList(iList1) = BlankOff(xmlTxtReader.Value) Then bFound = True
                            Next iList1
                            If bFound = False Then
                                ReDim Preserve strDetailList(UBound(strDetailList) + 1)
                                strDetailList(UBound(strDetailList)) = BlankOff(xmlTxtReader.Value)
                            End If
                        End If
                        If (strHead = "footer") And blnFootField = True Then
                            bFound = False
                            For iList1 = 0 To UBound(strFootList)
                                If strFootList(iList1) = BlankOff(xmlTxtReader.Value) Then bFound = True
                            Next iList1
                            If bFound = False Then
                                ReDim Preserve strFootList(UBound(strFootList) + 1)
                                strFootList(UBound(strFootList)) = BlankOff(xmlTxtReader.Value)
                            End If
                        End If
                    Case XmlNodeType.XmlDeclaration
                    Case XmlNodeType.Document
                    Case XmlNodeType.EndElement
                        ' These end tags reset strHead, so text that follows a section is not
                        ' collected.
                        If xmlTxtReader.Name = "heading" Then strHead = "none"
                        If xmlTxtReader.Name = "detail_labels" Then strHead = "none"
                        If xmlTxtReader.Name = "footer" Then strHead = "none"
                End Select
            Loop

            xmlTxtReader.Close()

            ' Second pass: reopen the file to read the values. Each column's type is decided from
            ' all records, because that one type has to accept every row added later.
            xmlTxtReader = New XmlTextReader(XMLFileOutput)
            xmlTxtReader.XmlResolver = Nothing
            xmlTxtReader.WhitespaceHandling = WhitespaceHandling.Significant
            ' ReDim without Preserve gives one slot per list entry, with index 0 unused.
            ReDim strVarType(UBound(strHeadList))
            ReDim strDetailVarType(UBound(strDetailList))
            ReDim strFootVartype(UBound(strFootList))

            ' Every type starts as "", meaning undecided, so the first value seen sets it.
            For iList1 = 1 To UBound(strHeadList)
                strVarType(iList1) = ""
            Next iList1
            For iList1 = 1 To UBound(strDetailList)
                strDetailVarType(iList1) = ""
            Next iList1
            For iList1 = 1 To UBound(strFootList)
                strFootVartype(iList1) = ""
            Next iList1

            Do While (xmlTxtReader.Read)
                Select Case xmlTxtReader.NodeType
                    Case XmlNodeType.Element
                        ' The node is an element.
                        If xmlTxtReader.Name = "heading" Then
                            strHead = "heading"
                            ' Resetting the array at each heading clears the previous record's
                            ' values, so a field absent from this record is Nothing.
                            ReDim arrHead(UBound(strHeadList))
                        End If
                        ' Value elements are the ones inside the section without "_Lbl". Their
                        ' element name is matched against the label texts, so a value element must
                        ' be named exactly like its label's text; for example, label text "Cust"
                        ' pairs with an element named Cust.
                        If strHead = "heading" And InStr(xmlTxtReader.Name.ToString, "_Lbl") > 0 Then
                            bIsHeading = True
                        Else
                            bIsHeading = False
                            strHeaderName = xmlTxtReader.Name
                        End If
                        ' Values come from detail_values while names came from detail_labels. The
                        ' two are linked only by element name matching label text.
                        If xmlTxtReader.Name = "detail_values" Then
                            strHead = "detail_values"
                            ReDim arrDetail(UBound(strDetailList))
                        End If
                        If strHead = "detail_values" Then
                            ' Every element inside detail_values, including detail_values itself,
                            ' becomes the current name, and the text that follows is stored under
                            ' that name.
                            strDetailName = xmlTxtReader.Name
                        End If
                        If xmlTxtReader.Name = "footer" Then
                            strHead = "footer"
                            ReDim arrFoot(UBound(strFootList))
                        End If
                        If strHead = "footer" And InStr(xmlTxtReader.Name.ToString, "_Lbl") > 0 Then
                            blnFootField = True
                        Else
                            blnFootField = False
                            strFootName = xmlTxtReader.Name
                        End If
                    Case XmlNodeType.Text
                        ' Only text whose element name equals a label is kept, and other text is
                        ' dropped. If a name appears twice in one record, the last value wins.
                        If strHead = "heading" And bIsHeading = False Then
                            For iList1 = 1 To UBound(strHeadList)
                                If strHeaderName = strHeadList(iList1) Then
                                    arrHead(iList1) = xmlTxtReader.Value
                                End If
                            Next iList1
                        End If
                        If strHead = "detail_values" Then
                            For iList1 = 1 To UBound(strDetailList)
                                If strDetailName = strDetailList(iList1) Then
                                    arrDetail(iList1) = xmlTxtReader.Value
                                End If
                            Next iList1
                        End If
                        If (strHead = "footer") And blnFootField = False Then
                            For iList1 = 1 To UBound(strFootList)
                                If strFootName = strFootList(iList1) Then
                                    arrFoot(iList1) = xmlTxtReader.Value
                                End If
                            Next iList1
                        End If
                    Case XmlNodeType.XmlDeclaration
                    Case XmlNodeType.Document
                    Case XmlNodeType.EndElement
                        ' When each heading record ends, each column's type is refined with this
                        ' record's value. The rules apply in this order: not numeric and not a
                        ' date gives String; a last character that is not a digit gives String;
                        ' more than 18 characters gives String; a number picks Integer or Double;
                        ' a leading zero not followed by a point or comma gives String; a date
                        ' containing "/" gives Date unless the column already has another type.
                        If xmlTxtReader.Name = "heading" Then
                            strHead = "none"
                            For iList1 = 1 To UBound(arrHead)
                                ' A field missing from the record is Nothing, which neither
                                ' IsNumeric nor IsDate accepts, so that column becomes String.
                                If IsNumeric(arrHead(iList1)) = False And IsDate(arrHead(iList1)) = False Then strVarType(iList1) = "String"
                                If Len(Trim(arrHead(iList1))) > 0 Then
                                    ' This looks at the last character after trimming, so values
                                    ' such as "12%" or "5-" become String even where IsNumeric
                                    ' accepts them.
                                    If InStr("0123456789", (Mid(Trim(arrHead(iList1)), Len(Trim(arrHead(iList1)))))) = 0 Then
                                        strVarType(iList1) = "String"
                                    End If
                                    ' Long digit runs stay text. This also means CLng below is
                                    ' only reached for values of at most 18 characters, which fit
                                    ' in a Long.
                                    If Len(arrHead(iList1)) > 18 Then
                                        strVarType(iList1) = "String"
                                        If InStr(arrHead(iList1), ".") = 0 And InStr(arrHead(iList1), ",") = 0 And Len(arrHead(iList1)) > 11 Then
                                            strVarType(iList1) = "String"
                                        End If
                                    End If
                                End If
                                If IsNumeric(arrHead(iList1)) = True Then
                                    If strVarType(iList1) <> "String" Then
                                        ' Integer needs a whole value with no comma or point that
                                        ' fits in 32 bits. "42" is Integer; "42.0" and "1,000"
                                        ' stay Double even though they are whole; "42.5" is Double
                                        ' because CLng rounds it to 42, which differs from CDbl.
                                        sVarType = "Double"
                                        If CLng(arrHead(iList1)) = CDbl(arrHead(iList1)) Then
                                            If InStr(arrHead(iList1), ",") = 0 Then
                                                If InStr(arrHead(iList1), ".") = 0 Then
                                                    If CLng(arrHead(iList1)) < 2147483648 Then
                                                        If CLng(arrHead(iList1)) > (-2147483648) Then
                                                            sVarType = "Integer"
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                        ' Merging with earlier records only widens the type.
                                        ' Undecided takes the new type, Integer may rise to
                                        ' Double, Double stays Double, and a Date column becomes
                                        ' String. For example, the values 5, 7.5 and 3 across
                                        ' three headings give Integer, then Double, then Double.
                                        If strVarType(iList1) = "" Then
                                            strVarType(iList1) = sVarType
                                        ElseIf strVarType(iList1) = "Integer" Then
                                            strVarType(iList1) = sVarType
                                        ElseIf strVarType(iList1) <> "Double" Then
                                            strVarType(iList1) = "String"
                                        End If
                                        ' A code such as "007" becomes String, so a numeric column
                                        ' cannot drop its leading zero. "0.5" and "0,5" stay
                                        ' numeric.
                                        If Len(Trim(arrHead(iList1))) >= 2 Then
                                            If Mid(Trim(arrHead(iList1)), 1, 1) = "0" And Mid(Trim(arrHead(iList1)), 2, 1) <> "." And Mid(Trim(arrHead(iList1)), 2, 1) <> "," Then
                                                strVarType(iList1) = "String"
                                            End If
                                        End If
                                    End If
                                End If
                                ' Only values containing "/" can become Date. A Date column that
                                ' later sees a number, or a numeric column that later sees a date,
                                ' ends as String.
                                If InStr(arrHead(iList1), "/") <> 0 Then
                                    If IsDate(arrHead(iList1)) = True Then
                                        If strVarType(iList1) = "" Then
                                            strVarType(iList1) = "Date"
                                        ElseIf strVarType(iList1) <> "Date" Then
                                            strVarType(iList1) = "String"
                                        End If
                                    End If
                                End If
                            Next iList1
                        End If
                        ' The same rules run for each detail_values record. There is one record
                        ' per detail line, so a detail column's type must fit every line.
                        If xmlTxtReader.Name = "detail_values" Then
                            strHead = "none"
                            For iList1 = 1 To UBound(arrDetail)
                                If IsNumeric(arrDetail(iList1)) = False And IsDate(arrDetail(iList1)) = False Then strDetailVarType(iList1) = "String"
                                If Len(Trim(arrDetail(iList1))) > 0 Then
                                    If InStr("0123456789", (Mid(Trim(arrDetail(iList1)), Len(Trim(arrDetail(iList1)))))) = 0 Then
                                        strDetailVarType(iList1) = "String"
                                    End If
                                    If Len(arrDetail(iList1)) > 18 Then
                                        strDetailVarType(iList1) = "String"
                                        If InStr(arrDetail(iList1), ".") = 0 And InStr(arrDetail(iList1), ",") = 0 And Len(arrDetail(iList1)) > 11 Then
                                            strDetailVarType(iList1) = "String"
                                        End If
                                    End If
                                End If
                                If IsNumeric(arrDetail(iList1)) = True Then
                                    If strDetailVarType(iList1) <> "String" Then
                                        sVarType = "Double"
                                        If CLng(arrDetail(iList1)) = CDbl(arrDetail(iList1)) Then
                                            If InStr(arrDetail(iList1), ",") = 0 Then
                                                If InStr(arrDetail(iList1), ".") = 0 Then
                                                    If CLng(arrDetail(iList1)) < 2147483648 Then
                                                        If CLng(arrDetail(iList1)) > (-2147483648) Then
                                                            sVarType = "Integer"
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                        If strDetailVarType(iList1) = "" Then
                                            strDetailVarType(iList1) = sVarType
                                        ElseIf strDetailVarType(iList1) = "Integer" Then
                                            strDetailVarType(iList1) = sVarType
                                        ElseIf strDetailVarType(iList1) <> "Double" Then
                                            strDetailVarType(iList1) = "String"
                                        End If
                                        If Len(Trim(arrDetail(iList1))) >= 2 Then
                                            If Mid(Trim(arrDetail(iList1)), 1, 1) = "0" And Mid(Trim(arrDetail(iList1)), 2, 1) <> "." And Mid(Trim(arrDetail(iList1)), 2, 1) <> "," Then
                                                strDetailVarType(iList1) = "String"
                                            End If
                                        End If
                                    End If
                                End If
                                If InStr(arrDetail(iList1), "/") <> 0 Then
                                    If IsDate(arrDetail(iList1)) = True Then
                                        If strDetailVarType(iList1) = "" Then
                                            strDetailVarType(iList1) = "Date"
                                        ElseIf strDetailVarType(iList1) <> "Date" Then
                                            strDetailVarType(iList1) = "String"
                                        End If
                                    End If
                                End If
                            Next iList1
                        End If
                        ' Footer records use the same rules, with a repeated final check that rules
                        ' out values that are neither numbers nor dates.
                        If xmlTxtReader.Name = "footer" Then
                            strHead = "none"
                            For iList1 = 1 To UBound(strFootList)
                                If IsNumeric(arrFoot(iList1)) = False Then
                                    If IsDate(arrFoot(iList1)) = False Then
                                        strFootVartype(iList1) = "String"
                                    End If
                                End If
                                If Len(Trim(arrFoot(iList1))) > 0 Then
                                    If InStr("0123456789", (Mid(Trim(arrFoot(iList1)), Len(Trim(arrFoot(iList1)))))) = 0 Then
                                        strFootVartype(iList1) = "String"
                                    End If
                                    If Len(arrFoot(iList1)) > 18 Then
                                        strFootVartype(iList1) = "String"
                                        If InStr(arrFoot(iList1), ".") = 0 And InStr(arrFoot(iList1), ",") = 0 And Len(arrFoot(iList1)) > 11 Then
                                            strFootVartype(iList1) = "String"
                                        End If
                                    End If
                                End If
                                If IsNumeric(arrFoot(iList1)) = True Then
                                    If strFootVartype(iList1) <> "String" Then
                                        sVarType = "Double"
                                        If CLng(arrFoot(iList1)) = CDbl(arrFoot(iList1)) Then
                                            If InStr(arrFoot(iList1), ",") = 0 Then
                                                If InStr(arrFoot(iList1), ".") = 0 Then
                                                    If CLng(arrFoot(iList1)) < 2147483648 Then
                                                        If CLng(arrFoot(iList1)) > (-2147483648) Then
                                                            sVarType = "Integer"
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                        If strFootVartype(iList1) = "" Then
                                            strFootVartype(iList1) = sVarType
                                        ElseIf strFootVartype(iList1) = "Integer" Then
                                            strFootVartype(iList1) = sVarType
                                        ElseIf strFootVartype(iList1) <> "Double" Then
                                            strFootVartype(iList1) = "String"
                                        End If
                                        If Len(Trim(arrFoot(iList1))) >= 2 Then
                                            If Mid(Trim(arrFoot(iList1)), 1, 1) = "0" And Mid(Trim(arrFoot(iList1)), 2, 1) <> "." And Mid(Trim(arrFoot(iList1)), 2, 1) <> "," Then
                                                strFootVartype(iList1) = "String"
                                            End If
                                        End If
                                    End If
                                End If
                                If InStr(arrFoot(iList1), "/") <> 0 Then
                                    If IsDate(arrFoot(iList1)) = True Then
                                        If strFootVartype(iList1) = "" Then
                                            strFootVartype(iList1) = "Date"
                                        ElseIf strFootVartype(iList1) <> "Date" Then
                                            strFootVartype(iList1) = "String"
                                        End If
                                    End If
                                End If
                                If Not IsNumeric(arrFoot(iList1)) Then
                                    If Not IsDate(arrFoot(iList1)) Then
                                        strFootVartype(iList1) = "String"
                                    End If
                                End If
                            Next iList1
                        End If
                End Select
            Loop

            ' The overrides apply only when the type file found earlier exists. Each label is
            ' looked up in every row of every table of that file. A later match overwrites an
            ' earlier one, and type names other than the four listed are ignored.
            If file.Exists Then
                For iList1 = 1 To UBound(strHeadList)
                    For Each tblDataSet In dsDataTypeSet.Tables
                        For Each rowNewRowDetail In tblDataSet.Rows
                            If strHeadList(iList1) = rowNewRowDetail(0) Then
                                If rowNewRowDetail(1) = "String" Then
                                    strVarType(iList1) = "String"
                                End If
                                If rowNewRowDetail(1) = "Double" Then
                                    strVarType(iList1) = "Double"
                                End If
                                If rowNewRowDetail(1) = "Integer" Then
                                    strVarType(iList1) = "Integer"
                                End If
                                If rowNewRowDetail(1) = "Date" Then
                                    strVarType(iList1) = "Date"
                                End If
                            End If
                        Next rowNewRowDetail
                    Next
                Next iList1
                For iList1 = 1 To UBound(strDetailList)
                    For Each tblDataSet In dsDataTypeSet.Tables
                        For Each rowNewRowDetail In tblDataSet.Rows
                            If strDetailList(iList1) = rowNewRowDetail(0) Then
                                If rowNewRowDetail(1) = "String" Then
                                    strDetailVarType(iList1) = "String"
                                End If
                                If rowNewRowDetail(1) = "Double" Then
                                    strDetailVarType(iList1) = "Double"
                                End If
                                If rowNewRowDetail(1) = "Integer" Then
                                    strDetailVarType(iList1) = "Integer"
                                End If
                                If rowNewRowDetail(1) = "Date" Then
                                    strDetailVarType(iList1) = "Date"
                                End If
                            End If
                        Next rowNewRowDetail
                    Next
                Next iList1
                For iList1 = 1 To UBound(strFootList)
                    For Each tblDataSet In dsDataTypeSet.Tables
                        For Each rowNewRowDetail In tblDataSet.Rows
                            If strFootList(iList1) = rowNewRowDetail(0) Then
                                If rowNewRowDetail(1) = "String" Then
                                    strFootVartype(iList1) = "String"
                                End If
                                If rowNewRowDetail(1) = "Double" Then
                                    strFootVartype(iList1) = "Double"
                                End If
                                If rowNewRowDetail(1) = "Integer" Then
                                    strFootVartype(iList1) = "Integer"
                                End If
                                If rowNewRowDetail(1) = "Date" Then
                                    strFootVartype(iList1) = "Date"
                                End If
                            End If
                        Next rowNewRowDetail
                    Next
                Next iList1
            End If
            ' Anything still undecided or unknown becomes String, so every column ends with
            ' exactly one of the four types.
            For iList1 = 1 To UBound(strHeadList)
                If strVarType(iList1) <> "String" And strVarType(iList1) <> "Double" And strVarType(iList1) <> "Integer" And strVarType(iList1) <> "Date" Then strVarType(iList1) = "String"
            Next iList1
            For iList1 = 1 To UBound(strDetailList)
                If strDetailVarType(iList1) <> "String" And strDetailVarType(iList1) <> "Double" And strDetailVarType(iList1) <> "Integer" And strDetailVarType(iList1) <> "Date" Then strDetailVarType(iList1) = "String"
            Next iList1
            For iList1 = 1 To UBound(strFootList)
                If strFootVartype(iList1) <> "String" And strFootVartype(iList1) <> "Double" And strFootVartype(iList1) <> "Integer" And strFootVartype(iList1) <> "Date" Then strFootVartype(iList1) = "String"
            Next iList1

            ' The merge step below reads record IDs from column 0, so the ID column must stay
            ' first. Integer columns are created as Int64, not Int32.
            tblHeaderTable.Columns.Add("Header_ID", GetType(System.Int32))
            For iList1 = 1 To UBound(strHeadList)
                If strVarType(iList1) = "" Or strVarType(iList1) = "String" Then tblHeaderTable.Columns.Add(strHeadList(iList1), GetType(System.String))
                If strVarType(iList1) = "Double" Then tblHeaderTable.Columns.Add(strHeadList(iList1), GetType(System.Double))
                If strVarType(iList1) = "Integer" Then tblHeaderTable.Columns.Add(strHeadList(iList1), GetType(System.Int64))
                If strVarType(iList1) = "Date" Then tblHeaderTable.Columns.Add(strHeadList(iList1), GetType(System.DateTime))
            Next iList1

            dsXMLDataSet.Tables.Add(tblHeaderTable)

            tblDetailTable.Columns.Add("Detail_ID", GetType(System.Int32))
            For iList1 = 1 To UBound(strDetailList)
                If strDetailVarType(iList1) = "" Or strDetailVarType(iList1) = "String" Then tblDetailTable.Columns.Add(strDetailList(iList1), GetType(System.String))
                If strDetailVarType(iList1) = "Double" Then tblDetailTable.Columns.Add(strDetailList(iList1), GetType(System.Double))
                If strDetailVarType(iList1) = "Integer" Then tblDetailTable.Columns.Add(strDetailList(iList1), GetType(System.Int64))
                If strDetailVarType(iList1) = "Date" Then tblDetailTable.Columns.Add(strDetailList(iList1), GetType(System.DateTime))
            Next iList1

            dsXMLDataSet.Tables.Add(tblDetailTable)

            tblFooterTable.Columns.Add("Footer_ID", GetType(System.Int32))
            For iList1 = 1 To UBound(strFootList)
                If strFootVartype(iList1) = "" Or strFootVartype(iList1) = "String" Then tblFooterTable.Columns.Add(strFootList(iList1), GetType(System.String))
                If strFootVartype(iList1) = "Double" Then tblFooterTable.Columns.Add(strFootList(iList1), GetType(System.Double))
                If strFootVartype(iList1) = "Integer" Then tblFooterTable.Columns.Add(strFootList(iList1), GetType(System.Int64))
                If strFootVartype(iList1) = "Date" Then tblFooterTable.Columns.Add(strFootList(iList1), GetType(System.DateTime))
            Next iList1

            dsXMLDataSet.Tables.Add(tblFooterTable)
            ' The second reader is closed here. The third one, opened next, is closed only in the
            ' Finally block.
            xmlTxtReader.Close()

            ' Third pass: the same section tracking as the second pass, but each finished record
            ' becomes a table row.
            xmlTxtReader = New XmlTextReader(XMLFileOutput)
            xmlTxtReader.XmlResolver = Nothing
            xmlTxtReader.WhitespaceHandling = WhitespaceHandling.Significant

            Do While (xmlTxtReader.Read)
                Select Case xmlTxtReader.NodeType
                    Case XmlNodeType.Element
                        ' The node is an element.
                        If xmlTxtReader.Name = "heading" Then
                            strHead = "heading"
                            ReDim arrHead(UBound(strHeadList))
                            ' Each heading start adds one to iDCount, and detail and footer rows
                            ' take the current value. They therefore link to the heading read most
                            ' recently; with two headings, rows that follow the second one get ID
                            ' 2.
                            iDCount = iDCount + 1
                        End If
                        If strHead = "heading" And InStr(xmlTxtReader.Name.ToString, "_Lbl") > 0 Then
                            bIsHeading = True
                        Else
                            bIsHeading = False
                            strHeaderName = xmlTxtReader.Name
                        End If
                        If xmlTxtReader.Name = "detail_values" Then
                            strHead = "detail_values"
                            ReDim arrDetail(UBound(strDetailList))
                        End If
                        If strHead = "detail_values" Then
                            strDetailName = xmlTxtReader.Name
                        End If
                        If xmlTxtReader.Name = "footer" Then
                            strHead = "footer"
                            ReDim arrFoot(UBound(strFootList))
                        End If
                        If strHead = "footer" And InStr(xmlTxtReader.Name.ToString, "_Lbl") > 0 Then
                            blnFootField = True
                        Else
                            blnFootField = False
                            strFootName = xmlTxtReader.Name
                        End If
                    Case XmlNodeType.Text
                        If strHead = "heading" And bIsHeading = False Then
                            For iList1 = 1 To UBound(strHeadList)
                                If strHeaderName = strHeadList(iList1) Then
                                    arrHead(iList1) = xmlTxtReader.Value
                                End If
                            Next iList1
                        End If
                        If strHead = "detail_values" Then
                            For iList1 = 1 To UBound(strDetailList)
                                If strDetailName = strDetailList(iList1) Then
                                    arrDetail(iList1) = xmlTxtReader.Value
                                End If
                            Next iList1
                        End If
                        If strHead = "footer" And blnFootField = False Then
                            For iList1 = 1 To UBound(strFootList)
                                If strFootName = strFootList(iList1) Then
                                    arrFoot(iList1) = xmlTxtReader.Value
                                End If
                            Next iList1
                        End If
                    Case XmlNodeType.XmlDeclaration
                    Case XmlNodeType.Document
                    Case XmlNodeType.EndElement
                        If xmlTxtReader.Name = "heading" Then
                            strHead = "none"
                            ' Numeric text is converted to the column's numeric type first and
                            ' the row converts the rest to the column's type. A value that does
                            ' not convert throws, and the whole run ends in the outer Catch.
                            rowDetail = tblHeaderTable.NewRow()
                            rowDetail("Header_ID") = iDCount
                            For iList1 = 1 To UBound(arrHead)
                                rowDetail(strHeadList(iList1)) = ToColumnValue(tblHeaderTable.Columns(strHeadList(iList1)), arrHead(iList1))
                                ' A missing field assigned as Nothing is stored as DBNull. String
                                ' columns get "" instead, so WriteXml, which skips null columns,
                                ' still writes the element. Typed columns keep DBNull, and their
                                ' element is left out of the file.
                                If strVarType(iList1) = "" Or strVarType(iList1) = "String" Then
                                    If IsDBNull(rowDetail(strHeadList(iList1))) Then rowDetail(strHeadList(iList1)) = ""
                                End If
                            Next iList1
                            tblHeaderTable.Rows.Add(rowDetail)
                        End If
                        ' One detail row is added per detail_values element, all carrying the
                        ' current heading's ID.
                        If xmlTxtReader.Name = "detail_values" Then
                            strHead = "none"
                            rowDetail = tblDetailTable.NewRow()
                            rowDetail("Detail_ID") = iDCount

                            For iList1 = 1 To UBound(arrDetail)
                                rowDetail(strDetailList(iList1)) = ToColumnValue(tblDetailTable.Columns(strDetailList(iList1)), arrDetail(iList1))
                                If strDetailVarType(iList1) = "" Or strDetailVarType(iList1) = "String" Then
                                    If IsDBNull(rowDetail(strDetailList(iList1))) Then rowDetail(strDetailList(iList1)) = ""
                                End If
                            Next iList1
                            tblDetailTable.Rows.Add(rowDetail)
                        End If
                        If xmlTxtReader.Name = "footer" Then
                            strHead = "none"
                            rowFooter = tblFooterTable.NewRow()
                            rowFooter("Footer_ID") = iDCount

                            ' Footer rows are filled the same way, one per footer element, under
                            ' the current heading's ID.
                            For iList1 = 1 To UBound(strFootList)
                                rowFooter(strFootList(iList1)) = ToColumnValue(tblFooterTable.Columns(strFootList(iList1)), arrFoot(iList1))
                                If strFootVartype(iList1) = "" Or strFootVartype(iList1) = "String" Then
                                    If IsDBNull(rowFooter(strFootList(iList1))) Then rowFooter(strFootList(iList1)) = ""
                                End If
                            Next iList1
                            tblFooterTable.Rows.Add(rowFooter)
                        End If
                End Select
            Loop

            ' IgnoreSchema writes the data only. Reading this file back without a schema, as the
            ' merge below does, infers every column as a string.
            dsXMLDataSet.WriteXml(DatasetFileOutput, XmlWriteMode.IgnoreSchema)
            dsXMLDataSet.Dispose()
            dsDataTypeSet.Dispose()

            '******************************************************
            'Join Configuration
            '******************************************************
            If TryConsolidated = True Then
                ' Any failure in the merge is swallowed, and the file written above stays as it is
                ' unless the rewrite had already begun.
                Try


                    Dim dsJoin As New DataSet("NewDataSet")
                    Dim tblJoinDetail As DataTable
                    Dim rowJoinDetail As DataRow
                    Dim rowJoinHead As DataRow
                    Dim rowJoinHeadMatch As DataRow
                    Dim rowJoinFoot As DataRow
                    Dim tblJoinHead As DataTable
                    Dim tblJoinHeadMatch As DataTable
                    Dim tblJoinFoot As DataTable
                    Dim iRecStart As Integer
                    Dim blnFound As Boolean
                    Dim strDocNbr As String
                    Dim strDocNbr2 As String
                    Dim aBetween() As Integer
                    Dim aDocGroup() As Integer
                    Dim dsNewDataSet As DataSet
                    Dim workColumn As DataColumn

                    ' This reads back the file just written, so the merge works on the final rows,
                    ' with their record ID in column 0 of each table.
                    dsJoin.ReadXml(DatasetFileOutput)

                    tblJoinDetail = dsJoin.Tables("DetailTable")
                    rowJoinDetail = tblJoinDetail.NewRow
                    tblJoinHeadMatch = dsJoin.Tables("HeaderTable")
                    rowJoinHeadMatch = tblJoinHeadMatch.NewRow
                    tblJoinHead = dsJoin.Tables("HeaderTable")
                    rowJoinHead = tblJoinHead.NewRow

                    tblJoinFoot = dsJoin.Tables("FooterTable")
                    rowJoinFoot = tblJoinFoot.NewRow
                    ReDim aBetween(0)
                    blnFirstRow = False
                    ' Clone copies the three table structures without rows, and the merged rows
                    ' are added there.
                    dsNewDataSet = dsJoin.Clone

                    For Each rowJoinHead In tblJoinHead.Rows
                        For Each workColumn In tblJoinHead.Columns()
                            ' doc_nbr and fs_field6 are found by column name. If the table lacks
                            ' one of them, its variable keeps the value from an earlier row.
                            If workColumn.ColumnName = "doc_nbr" Then strDocNbr = rowJoinHead(workColumn)
                            If workColumn.ColumnName = "fs_field6" Then strDocNbr2 = rowJoinHead(workColumn)
                        Next workColumn
                        ' Merging starts at the first header whose doc_nbr equals its fs_field6.
                        ' blnFirstRow is never reset, so that header and all later ones are
                        ' processed, while earlier headers are left out of the merged file.
                        If strDocNbr = strDocNbr2 Then blnFirstRow = True
                        If blnFirstRow = True Then
                            blnFound = False
                            ' aBetween holds the IDs already merged into some group. Its slot 0
                            ' holds 0, which no record ID uses, and the scan is skipped until an
                            ' ID has been added.
                            If UBound(aBetween) > 0 Then
                                For iRecStart = 0 To UBound(aBetween)
                                    If rowJoinHead(0) = aBetween(iRecStart) Then blnFound = True
                                Next iRecStart
                            End If
                            If blnFound = False Then

                                ' aDocGroup collects, from index 1 in table order, the IDs of
                                ' every header that shares this doc_nbr, including this header.
                                ' Index 1 is the first ID and UBound the last.
                                ReDim aDocGroup(0)
                                ReDim aDocGroup(0)

                                If blnFirstRow = True Then
                                    For Each rowJoinHeadMatch In tblJoinHeadMatch.Rows
                                        If rowJoinHead("doc_nbr") = rowJoinHeadMatch("doc_nbr") Then
                                            ReDim Preserve aDocGroup(UBound(aDocGroup) + 1)
                                            aDocGroup(UBound(aDocGroup)) = rowJoinHeadMatch(0)

                                        End If
                                    Next rowJoinHeadMatch
                                End If

                                ' Example: headers 1, 2 and 3 with doc_nbr A, B and A give the
                                ' group {1, 3} for header 1. Header 1 is copied, the details of 1
                                ' and 3 are written with ID 1, and only header 3's footer is
                                ' written, also with ID 1. Header 3 is then in aBetween and is
                                ' skipped, and header 2 forms its own group.
                                For Each rowJoinHeadMatch In tblJoinHeadMatch.Rows
                                    If rowJoinHead("doc_nbr") = rowJoinHeadMatch("doc_nbr") Then
                                        ReDim Preserve aBetween(UBound(aBetween) + 1)
                                        aBetween(UBound(aBetween)) = rowJoinHeadMatch(0)

                                        Dim drJoinDetail As DataRow
                                        Dim tblNewJoinDetail As DataTable
                                        tblNewJoinDetail = dsNewDataSet.Tables("DetailTable")
                                        drJoinDetail = tblNewJoinDetail.NewRow

                                        Dim drJoinHead2 As DataRow
                                        Dim tblNewJoinHead2 As DataTable
                                        tblNewJoinHead2 = dsNewDataSet.Tables("HeaderTable")
                                        drJoinHead2 = tblNewJoinHead2.NewRow

                                        Dim drJoinFoot As DataRow
                                        Dim tblNewJoinFoot As DataTable
                                        tblNewJoinFoot = dsNewDataSet.Tables("FooterTable")
                                        drJoinFoot = tblNewJoinFoot.NewRow

                                        ' Only the group's first header row is copied, column by
                                        ' column in the same order.
                                        If rowJoinHeadMatch(0) = aDocGroup(1) Then
                                            drJoinHead2 = tblNewJoinHead2.NewRow
                                            For iList2 = 0 To tblNewJoinHead2.Columns.Count - 1

                                                drJoinHead2(iList2) = rowJoinHeadMatch(iList2)

                                            Next iList2
                                            tblNewJoinHead2.Rows.Add(drJoinHead2)
                                        End If

                                        For Each rowJoinDetail In tblJoinDetail.Rows
                                            If rowJoinHeadMatch(0) = rowJoinDetail(0) Then
                                                drJoinDetail = tblNewJoinDetail.NewRow
                                                For iList2 = 0 To tblNewJoinDetail.Columns.Count - 1
                                                    drJoinDetail(iList2) = rowJoinDetail(iList2)
                                                Next iList2
                                                ' Re-keying to the group's first ID attaches every
                                                ' detail line of the group to the single header
                                                ' kept.
                                                drJoinDetail(0) = aDocGroup(1)
                                                tblNewJoinDetail.Rows.Add(drJoinDetail)
                                            End If
                                        Next rowJoinDetail

                                        For Each rowJoinFoot In tblJoinFoot.Rows
                                            If rowJoinHeadMatch(0) = rowJoinFoot(0) Then
                                                ' Only the footer of the group's last header is
                                                ' kept, and it is re-keyed to the first ID.
                                                If rowJoinFoot(0) = aDocGroup(UBound(aDocGroup)) Then
                                                    drJoinFoot = tblNewJoinFoot.NewRow
                                                    For iList2 = 0 To tblNewJoinFoot.Columns.Count - 1
                                                        drJoinFoot(iList2) = rowJoinFoot(iList2)
                                                    Next iList2
                                                    drJoinFoot(0) = aDocGroup(1)
                                                    tblNewJoinFoot.Rows.Add(drJoinFoot)
                                                End If
                                            End If
                                        Next rowJoinFoot

                                        dsNewDataSet.AcceptChanges()

                                    End If
                                Next rowJoinHeadMatch

                            End If
                        End If

                    Next

                    dsJoin.Dispose()

                    ' The output file is rewritten only when some header started merging.
                    ' Otherwise the unmerged file stays.
                    If blnFirstRow = True Then
                        dsNewDataSet.WriteXml(DatasetFileOutput, XmlWriteMode.IgnoreSchema)
                        dsNewDataSet.Dispose()
                    End If
                Catch ex As Exception

                End Try
            End If

            ' When an Encoding setting exists, the file is read back whole and the setting's value
            ' is inserted before "standalone" in the XML declaration that WriteXml produced. For
            ' example, ISO-8859-1 gives encoding="ISO-8859-1" standalone="yes". Replace changes
            ' only the first occurrence of the word, the one in the declaration.
            If GetFSISetting("Encoding") <> "" Then
                Dim readBackS As String = ""
                Dim sInput As String

                ' Reading line by line rejoins the lines with CR LF, so the rewritten file uses CR
                ' LF line ends whatever it had before.
                FileOpen(3, DatasetFileOutput, OpenMode.Input)
                Do
                    sInput = LineInput(3)
                    readBackS = readBackS & sInput & Chr(13) & Chr(10)
                Loop Until EOF(3)
                FileClose(3)

                readBackS = Replace(readBackS, "standalone", ("encoding=" & Chr(34) & GetFSISetting("Encoding") & Chr(34) & " " & "standalone"), 1, 1)

                FileOpen(4, DatasetFileOutput, OpenMode.Output)

                ' PrintLine adds one more line end after text that already ends in CR LF, so the
                ' file ends with an extra blank line.
                PrintLine(4, readBackS)
                FileClose(4)
            End If

        Catch excep As System.Exception
            ' Any error in the three passes or in the encoding step lands here. GoodPDF is set to
            ' False and the full exception text is shown.
            GoodPDF = False
            MsgBox(excep.ToString)
        Finally
            ' This closes whichever reader is still open, normally the one from the third pass.
            If Not xmlTxtReader Is Nothing Then xmlTxtReader.Close()
        End Try
    End Sub

    Private Function ToColumnValue(ByVal Column As DataColumn, ByVal Value As String) As Object
        If Value Is Nothing OrElse Not IsNumeric(Value) Then Return Value
        If Column.DataType Is GetType(System.Int64) Then Return CLng(Value)
        If Column.DataType Is GetType(System.Double) Then Return CDbl(Value)
        Return Value
    End Function
End Module
