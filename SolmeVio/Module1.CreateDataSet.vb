Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data
Imports System.Xml
Imports System.IO
Imports System.Math
Partial Module Module1

    Public Sub Create_DataSet()
        ' The output dataset is built in three reads of the same XML copy. The first read collects
        ' the field names of each section, the second infers a type for each field from its
        ' values, and the third fills typed rows. The result is written to DataSetOutput_Fin with
        ' its schema, then rewritten with empty strings for missing text cells and, when
        ' configured, an encoding attribute. Every array here keeps slot 0 as an unused
        ' placeholder, so the per-field loops run from 1.
        Dim Selected_Labels(0) As String
        Dim Selected_Types(0) As String
        ' The label, type and value arrays of a section run in parallel: index i of a Types or
        ' Values array refers to the field named at index i of the matching Labels array.
        Dim Detail_Labels(0) As String
        Dim Detail_Types(0) As String
        Dim Detail_Values(0) As String
        Dim Footer_Labels(0) As String
        Dim Footer_Types(0) As String
        Dim Selected_Values(0) As String
        Dim Footer_Values(0) As String

        Dim Ds As New DataSet()

        ' These become the dataset's three tables. Each one gets a leading ID column that ties a
        ' heading's row to its detail and footer rows.
        Dim Header_Table As New DataTable("HeaderTable")
        Dim Detail_Table As New DataTable("DetailTable")
        Dim Footer_Table As New DataTable("FooterTable")

        Dim Type_file As String = "ffff"
        Dim Xml_file As New FileInfo(Type_file)
        Dim DataSet_Type_file As String
        'changed to get type of dataset depending on name of dataset and not only NewDataSet
        Try
            Dim Nome_file As String
            ' Mid from Len-3 returns the last four characters, so an override file name is derived
            ' only when the output path ends in ".xml". For example, a path ending in
            ' "\Invoice.xml" gives "Invoice.xml" and the override path
            ' RootDirectory\DataType\DatasetType\DataSet_Invoice.xml.
            If Mid(DataSetOutput_Fin, Len(DataSetOutput_Fin) - 3) = ".xml" Then
                Nome_file = Mid(DataSetOutput_Fin, InStrRev(DataSetOutput_Fin, "\") + 1)
            End If
            ' Any failure while building the path is swallowed, and the run continues without type
            ' overrides.
            DataSet_Type_file = RootDirectory & "\DataType\DatasetType\" & "DataSet_" & Nome_file
        Catch e As Exception
        End Try
        ' ds_type holds the optional per-field type overrides. It stays empty when the file is
        ' absent or cannot be read, because the read error is swallowed as well.
        Dim ds_type As New DataSet("DataSet_Type")
        Try
            ' Xml_file is reassigned here because its Exists test later decides whether the
            ' overrides are applied at all.
            Xml_file = New FileInfo(DataSet_Type_file)
            If Xml_file.Exists Then
                ds_type.ReadXml(DataSet_Type_file)
            End If
        Catch e As Exception
        End Try
        Dim Drw_file As DataRow
        Dim Dts_file As New DataTable("DataSetFile")

        ' Id_Tabella counts heading elements during the final read and is stamped on every header,
        ' detail and footer row written after that heading.
        Dim i As Integer, Id_Tabella As Integer = 0
        Dim Found As Boolean
        Dim Simple_Field As Boolean, Footer_Field As Boolean
        ' Li_s records which section the reader is inside: "heading", "detail_labels",
        ' "detail_values", "footer" or "none". It is set on a section's start tag, reset on its
        ' end tag, and decides how each text node is handled.
        Dim Li_s As String
        Dim Label_Heading As String
        Dim Label_Detail As String
        Dim Label_Footer As String
        ' rx starts as Nothing so the Finally block can tell whether a reader was ever opened.
        Dim rx As XmlTextReader = Nothing
        Try
            ' All three reads use XMLFileOutput, a copy of XMLFileOutput_Fin made here, rather
            ' than the source file itself.
            FileSystem.FileCopy(XMLFileOutput_Fin, XMLFileOutput)
            rx = New XmlTextReader(XMLFileOutput)
            rx.WhitespaceHandling = WhitespaceHandling.All
            ' First read: collect the distinct field names of each section in document order. No
            ' values or types are examined yet.
            While rx.Read
                Select Case rx.NodeType
                    Case XmlNodeType.Element

                        If rx.Name = "heading" Then
                            Li_s = "heading"
                        End If
                        ' Inside the heading, an element whose name contains "_Lbl" carries a
                        ' field name as its text. The flag is recomputed on every start tag, so it
                        ' always describes the most recent element.
                        If Li_s = "heading" And InStr(rx.Name.ToString, "_Lbl") > 0 Then
                            Simple_Field = True
                        Else
                            Simple_Field = False
                        End If

                        ' Every text inside detail_labels is taken as a field name, with no "_Lbl"
                        ' test for this section.
                        If rx.Name = "detail_labels" Then
                            Li_s = "detail_labels"
                        End If

                        If rx.Name = "footer" Then
                            Li_s = "footer"
                        End If

                        ' The footer uses the same "_Lbl" rule as the heading to tell name
                        ' elements from value elements.
                        If Li_s = "footer" And InStr(rx.Name.ToString, "_Lbl") > 0 Then
                            Footer_Field = True
                        Else
                            Footer_Field = False
                        End If
                    Case XmlNodeType.Text
                        ' Header names pass through BlankOff before they are compared and stored.
                        ' The stored form is what later value reads match against element names.
                        If Li_s = "heading" And Simple_Field Then
                            Found = False
                            ' A linear duplicate scan runs over the whole array, slot 0 included.
                            ' A name already seen in any earlier heading is not added again, so
                            ' repeated documents add one column per distinct name.
                            For i = 0 To UBound(Selected_Labels)
                                If Selected_Labels(i) = BlankOff(rx.Value) Then Found = True
                            Next
                            If Not Found Then
                                ' ReDim Preserve grows the array by one slot per new name and
                                ' keeps the existing entries. The new name goes into the last
                                ' slot.
                                ReDim Preserve Selected_Labels(UBound(Selected_Labels) + 1)
                                Selected_Labels(UBound(Selected_Labels)) = BlankOff(rx.Value)
                            End If
                        End If
                        ' Detail names are deduplicated the same way, so repeated detail_labels
                        ' blocks produce one column per distinct name.
                        If Li_s = "detail_labels" Then
                            Found = False
                            For i = 0 To UBound(Detail_Labels)
                                If Detail_Labels(i) = BlankOff(rx.Value) Then Found = True
                            Next
                            If Not Found Then
                                ReDim Preserve Detail_Labels(UBound(Detail_Labels) + 1)
                                Detail_Labels(UBound(Detail_Labels)) = BlankOff(rx.Value)
                            End If
                        End If
                        If Li_s = "footer" And Footer_Field Then
                            Found = False
                            For i = 0 To UBound(Footer_Labels)
                                If Footer_Labels(i) = BlankOff(rx.Value) Then Found = True
                            Next
                            If Not Found Then
                                ReDim Preserve Footer_Labels(UBound(Footer_Labels) + 1)
                                Footer_Labels(UBound(Footer_Labels)) = BlankOff(rx.Value)
                            End If
                        End If
                    Case XmlNodeType.XmlDeclaration
                    Case XmlNodeType.Document
                    Case XmlNodeType.EndElement
                        ' Leaving a section resets the state, so text between sections is ignored.
                        If rx.Name = "heading" Then
                            Li_s = "none"
                        End If

                        If rx.Name = "detail_labels" Then
                            Li_s = "none"
                        End If

                        If rx.Name = "footer" Then
                            Li_s = "none"
                        End If
                End Select
            End While
            ' Second read: reopen the copy and infer one type per field from the values of every
            ' heading, detail row and footer.
            rx.Close()
            rx = New XmlTextReader(XMLFileOutput)
            rx.WhitespaceHandling = WhitespaceHandling.Significant
            ' The type arrays are sized to match the label arrays and set to "", which marks a
            ' type not yet decided. Inference only moves a field from "" toward a concrete type or
            ' to "String".
            ReDim Selected_Types(UBound(Selected_Labels))
            ReDim Detail_Types(UBound(Detail_Labels))
            ReDim Footer_Types(UBound(Footer_Labels))
            For i = 1 To UBound(Selected_Labels)
                Selected_Types(i) = ""
            Next
            For i = 1 To UBound(Detail_Labels)
                Detail_Types(i) = ""
            Next
            For i = 1 To UBound(Footer_Labels)
                Footer_Types(i) = ""
            Next

            While rx.Read
                Select Case rx.NodeType
                    Case XmlNodeType.Element
                        If rx.Name = "heading" Then
                            Li_s = "heading"
                            ' Values are reset at each heading start, so a field missing from this
                            ' heading stays empty instead of keeping the previous heading's value.
                            ReDim Selected_Values(UBound(Selected_Labels))
                        End If
                        ' In the heading, elements without "_Lbl" are value elements. Their name
                        ' is remembered, and the following text is stored under the label equal to
                        ' that name.
                        If Li_s = "heading" And InStr(rx.Name.ToString, "_Lbl") > 0 Then
                            Simple_Field = True
                        Else
                            Simple_Field = False
                            Label_Heading = rx.Name
                        End If

                        If rx.Name = "detail_values" Then
                            Li_s = "detail_values"
                            ReDim Detail_Values(UBound(Detail_Labels))
                        End If

                        ' Every element inside detail_values becomes the current name, including
                        ' detail_values itself. Its text is stored only when that name equals a
                        ' collected detail label.
                        If Li_s = "detail_values" Then
                            Label_Detail = rx.Name
                        End If

                        If rx.Name = "footer" Then
                            Li_s = "footer"
                            ' The footer values are cleared on each footer start, just as the
                            ' heading values are.
                            ReDim Footer_Values(UBound(Footer_Labels))
                        End If

                        If Li_s = "footer" And InStr(rx.Name.ToString, "_Lbl") > 0 Then
                            Footer_Field = True
                        Else
                            Footer_Field = False
                            Label_Footer = rx.Name
                        End If
                    Case XmlNodeType.Text
                        ' A value is stored only when the element name matches a collected label
                        ' exactly. Text of elements with no matching label is dropped.
                        If Li_s = "heading" And Not Simple_Field Then
                            For i = 1 To UBound(Selected_Labels)
                                If Label_Heading = Selected_Labels(i) Then
                                    Selected_Values(i) = rx.Value
                                End If
                            Next
                        End If
                        If Li_s = "detail_values" Then
                            For i = 1 To UBound(Detail_Labels)
                                If Label_Detail = Detail_Labels(i) Then
                                    Detail_Values(i) = rx.Value
                                End If
                            Next
                        End If
                        If Li_s = "footer" And Not Footer_Field Then
                            For i = 1 To UBound(Footer_Labels)
                                If Label_Footer = Footer_Labels(i) Then
                                    Footer_Values(i) = rx.Value
                                End If
                            Next
                        End If
                    Case XmlNodeType.XmlDeclaration
                    Case XmlNodeType.Document
                    Case XmlNodeType.EndElement
                        ' At the end of each heading, the values just collected update the heading
                        ' field types. The types persist across headings, so a field's final type
                        ' must fit the value it had in every heading.
                        If rx.Name = "heading" Then
                            Li_s = "none"
                            For i = 1 To UBound(Selected_Values)
                                ' Text that is neither numeric nor a date makes the field String,
                                ' and String is final. The numeric step below is skipped for it,
                                ' and the date step can only set String again.
                                If Not IsNumeric(Selected_Values(i)) And Not IsDate(Selected_Values(i)) Then
                                    Selected_Types(i) = "String"
                                End If
                                If Len(Trim(Selected_Values(i))) > 0 Then
                                    ' A value whose last non-blank character is not a digit
                                    ' becomes String, even when IsNumeric accepts it.
                                    If InStr("0123456789", Mid(Trim(Selected_Values(i)), Len(Trim(Selected_Values(i))))) = 0 Then
                                        Selected_Types(i) = "String"
                                    End If
                                    ' Values longer than 18 characters become String. As a result,
                                    ' digit strings that reach the CLng calls below have at most
                                    ' 18 digits, which fits in a Long.
                                    If Len(Selected_Values(i)) > 18 Then
                                        Selected_Types(i) = "String"
                                        If InStr(Selected_Values(i), ".") = 0 And InStr(Selected_Values(i), ",") = 0 Then
                                            If Len(Selected_Values(i)) > 11 Then
                                                Selected_Types(i) = "String"
                                            End If
                                        End If
                                    End If
                                End If
                                ' A numeric value starts as Double and becomes Integer only when
                                ' CLng and CDbl agree and it has no comma or point. For example,
                                ' "1250" gives Integer, while "12.50" gives Double.
                                If IsNumeric(Selected_Values(i)) And Selected_Types(i) <> "String" Then
                                    Dim value As String
                                    value = "Double"
                                    If CLng(Selected_Values(i)) = CDbl(Selected_Values(i)) And InStr(Selected_Values(i), ",") = 0 And InStr(Selected_Values(i), ".") = 0 Then
                                        ' The check keeps Integer within the signed 32-bit range.
                                        ' "3000000000" is integral but falls outside it, so it
                                        ' stays Double.
                                        If CLng(Selected_Values(i)) < +2147483648 And CLng(Selected_Values(i)) > -2147483648 Then
                                            value = "Integer"
                                        End If
                                    End If
                                    ' The new value's type is merged with the types of earlier
                                    ' values of the same field. A field at "" or Integer takes the
                                    ' new type, and Double stays Double. Any other type, such as
                                    ' Date, becomes String. So Integer then Double gives Double,
                                    ' Double then Integer stays Double, and Date then a number
                                    ' gives String.
                                    If Selected_Types(i) = "" Or Selected_Types(i) = "Integer" Then
                                        Selected_Types(i) = value
                                    Else
                                        If Selected_Types(i) <> "Double" Then
                                            Selected_Types(i) = "String"
                                        End If
                                    End If
                                    ' A leading zero not followed by a point or comma makes the
                                    ' field String. So "007" becomes String, while "0.5" stays
                                    ' Double and a lone "0" stays Integer.
                                    If Len(Trim(Selected_Values(i))) >= 2 Then
                                        If Mid(Trim(Selected_Values(i)), 1, 1) = "0" And Mid(Trim(Selected_Values(i)), 2, 1) <> "." And Mid(Trim(Selected_Values(i)), 2, 1) <> "," Then
                                            Selected_Types(i) = "String"
                                        End If
                                    End If
                                End If
                                ' Only values containing "/" can make a field Date, and a Date
                                ' following any other type gives String. A date-like value without
                                ' a slash, such as a time "12:30", leaves the type at "" and is
                                ' turned into String later.
                                If InStr(Selected_Values(i), "/") <> 0 Then
                                    If IsDate(Selected_Values(i)) Then
                                        If Selected_Types(i) = "" Then
                                            Selected_Types(i) = "Date"
                                        Else
                                            If Selected_Types(i) <> "Date" Then
                                                Selected_Types(i) = "String"
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        ' The heading inference runs again at the end of each detail_values row,
                        ' so a detail field's type must fit every row.
                        If rx.Name = "detail_values" Then
                            Li_s = "none"
                            For i = 1 To UBound(Detail_Values)
                                If Not IsNumeric(Detail_Values(i)) And Not IsDate(Detail_Values(i)) Then
                                    Detail_Types(i) = "String"
                                End If
                                If Len(Trim(Detail_Values(i))) > 0 Then
                                    If InStr("0123456789", Mid(Trim(Detail_Values(i)), Len(Trim(Detail_Values(i))))) = 0 Then
                                        Detail_Types(i) = "String"
                                    End If
                                    If Len(Detail_Values(i)) > 18 Then
                                        Detail_Types(i) = "String"
                                        If InStr(Detail_Values(i), ".") = 0 And InStr(Detail_Values(i), ",") = 0 Then
                                            If Len(Detail_Values(i)) > 11 Then
                                                Detail_Types(i) = "String"
                                            End If
                                        End If
                                    End If
                                End If
                                If IsNumeric(Detail_Values(i)) And Detail_Types(i) <> "String" Then
                                    Dim value As String
                                    value = "Double"
                                    If CLng(Detail_Values(i)) = CDbl(Detail_Values(i)) And InStr(Detail_Values(i), ",") = 0 And InStr(Detail_Values(i), ".") = 0 Then
                                        If CLng(Detail_Values(i)) < +2147483648 And CLng(Detail_Values(i)) > -2147483648 Then
                                            value = "Integer"
                                        End If
                                    End If
                                    If Detail_Types(i) = "" Or Detail_Types(i) = "Integer" Then
                                        Detail_Types(i) = value
                                    Else
                                        If Detail_Types(i) <> "Double" Then
                                            Detail_Types(i) = "String"
                                        End If
                                    End If
                                    If Len(Trim(Detail_Values(i))) >= 2 Then
                                        If Mid(Trim(Detail_Values(i)), 1, 1) = "0" And Mid(Trim(Detail_Values(i)), 2, 1) <> "." And Mid(Trim(Detail_Values(i)), 2, 1) <> "," Then
                                            Detail_Types(i) = "String"
                                        End If
                                    End If
                                End If
                                If InStr(Detail_Values(i), "/") <> 0 Then
                                    If IsDate(Detail_Values(i)) Then
                                        If Detail_Types(i) = "" Then
                                            Detail_Types(i) = "Date"
                                        Else
                                            If Detail_Types(i) <> "Date" Then
                                                Detail_Types(i) = "String"
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        ' The footer uses the same inference, with a final check that forces String
                        ' for any value that is neither numeric nor a date.
                        If rx.Name = "footer" Then
                            Li_s = "none"
                            For i = 1 To UBound(Footer_Labels)
                                If Not IsNumeric(Footer_Values(i)) And Not IsDate(Footer_Values(i)) Then
                                    Footer_Types(i) = "String"
                                End If
                                If Len(Trim(Footer_Values(i))) > 0 Then
                                    If InStr("0123456789", Mid(Trim(Footer_Values(i)), Len(Trim(Footer_Values(i))))) = 0 Then
                                        Footer_Types(i) = "String"
                                    End If
                                    If Len(Footer_Values(i)) > 18 Then
                                        Footer_Types(i) = "String"
                                        If InStr(Footer_Values(i), ".") = 0 And InStr(Footer_Values(i), ",") = 0 Then
                                            If Len(Footer_Values(i)) > 11 Then
                                                Footer_Types(i) = "String"
                                            End If
                                        End If
                                    End If
                                End If
                                If IsNumeric(Footer_Values(i)) And Footer_Types(i) <> "String" Then
                                    Dim value As String
                                    value = "Double"
                                    If CLng(Footer_Values(i)) = CDbl(Footer_Values(i)) And InStr(Footer_Values(i), ",") = 0 And (InStr(Footer_Values(i), ".") = 0) Then
                                        If CLng(Footer_Values(i)) < +2147483648 And CLng(Footer_Values(i)) > -2147483648 Then
                                            value = "Integer"
                                        End If
                                    End If
                                    If Footer_Types(i) = "" Or Footer_Types(i) = "Integer" Then
                                        Footer_Types(i) = value
                                    Else
                                        If Footer_Types(i) <> "Double" Then
                                            Footer_Types(i) = "String"
                                        End If
                                    End If
                                    If Len(Trim(Footer_Values(i))) >= 2 Then
                                        If Mid(Trim(Footer_Values(i)), 1, 1) = "0" And Mid(Trim(Footer_Values(i)), 2, 1) <> "." And Mid(Trim(Footer_Values(i)), 2, 1) <> "," Then
                                            Footer_Types(i) = "String"
                                        End If
                                    End If
                                End If
                                    If InStr(Footer_Values(i), "/") <> 0 Then
                                        If IsDate(Footer_Values(i)) Then
                                            If Footer_Types(i) = "" Then
                                                Footer_Types(i) = "Date"
                                            Else
                                                If Footer_Types(i) <> "Date" Then
                                                    Footer_Types(i) = "String"
                                                End If
                                            End If
                                        End If
                                    End If
                                If Not IsNumeric(Footer_Values(i)) And Not IsDate(Footer_Values(i)) Then
                                    Footer_Types(i) = "String"
                                End If
                            Next
                        End If

                End Select
            End While

            For i = 1 To UBound(Footer_Labels)
            Next
            ' Overrides in the type file take precedence over inferred types. For each label,
            ' every row of every ds_type table whose first column equals the label sets the type
            ' from its second column. Later matching rows win, and a name other than the four
            ' known types leaves the inferred type unchanged.
            If Xml_file.Exists Then
                For Each Dts_file In ds_type.Tables
                    For Each Drw_file In Dts_file.Rows
                    Next
                Next
                ' The overrides are applied to header, detail and footer labels alike, so one
                ' override row can retype a name in all three sections.
                For i = 1 To UBound(Selected_Labels)
                    For Each Dts_file In ds_type.Tables
                        For Each Drw_file In Dts_file.Rows
                            If Selected_Labels(i) = Drw_file.Item(0) Then
                                If Drw_file.Item(1) = "String" Then
                                    Selected_Types(i) = "String"
                                End If
                                If Drw_file.Item(1) = "Double" Then
                                    Selected_Types(i) = "Double"
                                End If
                                If Drw_file.Item(1) = "Integer" Then
                                    Selected_Types(i) = "Integer"
                                End If
                                If Drw_file.Item(1) = "Date" Then
                                    Selected_Types(i) = "Date"
                                End If
                            End If
                        Next
                    Next
                Next
                For i = 1 To UBound(Detail_Labels)
                    For Each Dts_file In ds_type.Tables
                        For Each Drw_file In Dts_file.Rows
                            If Detail_Labels(i) = Drw_file.Item(0) Then
                                If Drw_file.Item(1) = "String" Then
                                    Detail_Types(i) = "String"
                                End If
                                If Drw_file.Item(1) = "Double" Then
                                    Detail_Types(i) = "Double"
                                End If
                                If Drw_file.Item(1) = "Integer" Then
                                    Detail_Types(i) = "Integer"
                                End If
                                If Drw_file.Item(1) = "Date" Then
                                    Detail_Types(i) = "Date"
                                End If
                            End If
                        Next
                    Next
                Next
                For i = 1 To UBound(Footer_Labels)
                    For Each Dts_file In ds_type.Tables
                        For Each Drw_file In Dts_file.Rows
                            If Footer_Labels(i) = Drw_file.Item(0) Then
                                If Drw_file.Item(1) = "String" Then
                                    Footer_Types(i) = "String"
                                End If
                                If Drw_file.Item(1) = "Double" Then
                                    Footer_Types(i) = "Double"
                                End If
                                If Drw_file.Item(1) = "Integer" Then
                                    Footer_Types(i) = "Integer"
                                End If
                                If Drw_file.Item(1) = "Date" Then
                                    Footer_Types(i) = "Date"
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Any field still at "", because no value ever decided its type, becomes String. Each
            ' column built below therefore gets exactly one of the four types.
            For i = 1 To UBound(Selected_Labels)
                If Selected_Types(i) <> "String" And Selected_Types(i) <> "Double" And Selected_Types(i) <> "Integer" And Selected_Types(i) <> "Date" Then
                    Selected_Types(i) = "String"
                End If
            Next
            For i = 1 To UBound(Detail_Labels)
                If Detail_Types(i) <> "String" And Detail_Types(i) <> "Double" And Detail_Types(i) <> "Integer" And Detail_Types(i) <> "Date" Then
                    Detail_Types(i) = "String"
                End If
            Next

            For i = 1 To UBound(Footer_Labels)
                If Footer_Types(i) <> "String" And Footer_Types(i) <> "Double" And Footer_Types(i) <> "Integer" And Footer_Types(i) <> "Date" Then
                    Footer_Types(i) = "String"
                End If
            Next
            ' Each table starts with an Int32 ID column, followed by one column per label in
            ' collection order. Fields typed "Integer" become Int64 columns.
            Header_Table.Columns.Add("Header_ID", GetType(Integer))
            For i = 1 To UBound(Selected_Labels)
                If Selected_Types(i) = "" Or Selected_Types(i) = "String" Then Header_Table.Columns.Add(Selected_Labels(i), GetType(String))
                If Selected_Types(i) = "Double" Then Header_Table.Columns.Add(Selected_Labels(i), GetType(Double))
                If Selected_Types(i) = "Integer" Then Header_Table.Columns.Add(Selected_Labels(i), GetType(Int64))
                If Selected_Types(i) = "Date" Then Header_Table.Columns.Add(Selected_Labels(i), GetType(Date))
            Next
            ' Tables are added in header, detail, footer order, and that is the order in which
            ' they are written.
            Ds.Tables.Add(Header_Table)
            Detail_Table.Columns.Add("Detail_ID", GetType(Integer))
            For i = 1 To UBound(Detail_Labels)
                If Detail_Types(i) = "" Or Detail_Types(i) = "String" Then Detail_Table.Columns.Add(Detail_Labels(i), GetType(String))
                If Detail_Types(i) = "Double" Then Detail_Table.Columns.Add(Detail_Labels(i), GetType(Double))
                If Detail_Types(i) = "Integer" Then Detail_Table.Columns.Add(Detail_Labels(i), GetType(Int64))
                If Detail_Types(i) = "Date" Then Detail_Table.Columns.Add(Detail_Labels(i), GetType(Date))
            Next
            Ds.Tables.Add(Detail_Table)
            Footer_Table.Columns.Add("Footer_ID", GetType(Integer))
            For i = 1 To UBound(Footer_Labels)
                If Footer_Types(i) = "" Or Footer_Types(i) = "String" Then Footer_Table.Columns.Add(Footer_Labels(i), GetType(String))
                If Footer_Types(i) = "Double" Then Footer_Table.Columns.Add(Footer_Labels(i), GetType(Double))
                If Footer_Types(i) = "Integer" Then Footer_Table.Columns.Add(Footer_Labels(i), GetType(Int64))
                If Footer_Types(i) = "Date" Then Footer_Table.Columns.Add(Footer_Labels(i), GetType(Date))
            Next
            Ds.Tables.Add(Footer_Table)

            Dim Hdr_Row As DataRow
            Dim Det_Row As DataRow
            Dim Fot_Row As DataRow
            Dim dT1 As DataTable
            Dim dC1 As DataColumn
            Dim dR1 As DataRow

            ' Third read: parse exactly as in the second read, but turn each completed section
            ' into a row.
            rx.Close()
            rx = New XmlTextReader(XMLFileOutput)
            rx.WhitespaceHandling = WhitespaceHandling.Significant
            While rx.Read
                Select Case rx.NodeType
                    Case XmlNodeType.Element
                        If rx.Name = "heading" Then
                            Li_s = "heading"
                            ReDim Selected_Values(UBound(Selected_Labels))
                            ' Each heading starts a new document number, and the detail and footer
                            ' rows that follow share it until the next heading. For example, two
                            ' headings with three detail rows each give detail IDs 1,1,1,2,2,2.
                            Id_Tabella = Id_Tabella + 1
                        End If
                        If Li_s = "heading" And InStr(rx.Name.ToString, "_Lbl") > 0 Then
                            Simple_Field = True
                        Else
                            Simple_Field = False
                            Label_Heading = rx.Name
                        End If

                        If rx.Name = "detail_values" Then
                            Li_s = "detail_values"
                            ReDim Detail_Values(UBound(Detail_Labels))
                        End If

                        If Li_s = "detail_values" Then
                            Label_Detail = rx.Name
                        End If

                        If rx.Name = "footer" Then
                            Li_s = "footer"
                            ReDim Footer_Values(UBound(Footer_Labels))
                        End If

                        If Li_s = "footer" And InStr(rx.Name.ToString, "_Lbl") > 0 Then
                            Footer_Field = True
                        Else
                            Footer_Field = False
                            Label_Footer = rx.Name
                        End If
                    Case XmlNodeType.Text
                        If Li_s = "heading" And Not Simple_Field Then
                            ' Values are matched to labels by element name, as in the type read,
                            ' so they land in the columns whose types were inferred from them.
                            For i = 1 To UBound(Selected_Labels)
                                If Label_Heading = Selected_Labels(i) Then
                                    Selected_Values(i) = rx.Value
                                End If
                            Next
                        End If
                        If Li_s = "detail_values" Then
                            For i = 1 To UBound(Detail_Labels)
                                If Label_Detail = Detail_Labels(i) Then
                                    Detail_Values(i) = rx.Value
                                End If
                            Next
                        End If
                        If Li_s = "footer" And Not Footer_Field Then
                            For i = 1 To UBound(Footer_Labels)
                                If Label_Footer = Footer_Labels(i) Then
                                    Footer_Values(i) = rx.Value
                                End If
                            Next
                        End If
                    Case XmlNodeType.XmlDeclaration
                    Case XmlNodeType.Document
                    Case XmlNodeType.EndElement
                        If rx.Name = "heading" Then
                            Li_s = "none"
                            ' Numeric values are converted to the column's numeric type first, and the
                            ' typed column converts the rest. A value that cannot be converted raises
                            ' an error, which ends the whole run through the outer Catch.
                            Hdr_Row = Header_Table.NewRow
                            Hdr_Row.Item("Header_ID") = Id_Tabella
                            For i = 1 To UBound(Selected_Values)
                                Hdr_Row.Item(Selected_Labels(i)) = ToColumnValue(Header_Table.Columns(Selected_Labels(i)), Selected_Values(i))
                            Next
                            Header_Table.Rows.Add(Hdr_Row)
                        End If

                        ' Each detail_values element becomes one detail row carrying the current
                        ' heading's number.
                        If rx.Name = "detail_values" Then
                            Li_s = "none"
                            Det_Row = Detail_Table.NewRow
                            Det_Row.Item("Detail_ID") = Id_Tabella
                            For i = 1 To UBound(Detail_Values)
                                Det_Row.Item(Detail_Labels(i)) = ToColumnValue(Detail_Table.Columns(Detail_Labels(i)), Detail_Values(i))
                            Next
                            Detail_Table.Rows.Add(Det_Row)
                        End If

                        ' The footer row closes the document and takes the same number as its
                        ' heading and details.
                        If rx.Name = "footer" Then
                            Li_s = "none"
                            Fot_Row = Footer_Table.NewRow
                            Fot_Row.Item("Footer_ID") = Id_Tabella
                            For i = 1 To UBound(Footer_Labels)
                                Fot_Row.Item(Footer_Labels(i)) = ToColumnValue(Footer_Table.Columns(Footer_Labels(i)), Footer_Values(i))
                            Next
                            Footer_Table.Rows.Add(Fot_Row)
                        End If

                End Select
            End While

            '************************ DataSet Writing *************************
            Ds.WriteXml(DataSetOutput_Fin, XmlWriteMode.WriteSchema)
            ' The type-override dataset is disposed only after the main dataset has been written.
            Ds.Dispose()
            ds_type.Dispose()

            '*****************************************************************************************************************
            '* Permette di sostituire il vuoto per i campi stringa cosi' da evitare elementi vuoti nei file XML              *
            '*****************************************************************************************************************
            Dim dS1 As DataSet
            ' The file is read back through its inline schema, which restores the typed columns.
            ' DataSet.WriteXml omits elements for null values, so null text cells are set to ""
            ' before rewriting.
            dS1 = New DataSet("NewDataSet")
            dS1.ReadXml(DataSetOutput_Fin)
            dT1 = dS1.Tables("DetailTable")
            dR1 = dT1.NewRow
            For Each dT1 In dS1.Tables
                For Each dR1 In dT1.Rows
                    For Each dC1 In dT1.Columns
                        ' Only String columns are filled, so null numeric and date cells stay null
                        ' and their elements remain absent.
                        If IsDBNull(dR1(dC1)) Then
                            If dC1.DataType.ToString = "System.String" Then
                                dR1(dC1) = ""
                            End If
                        End If
                    Next
                Next
            Next
            ' The output is overwritten in place, again with the inline schema, so the column
            ' types survive the rewrite.
            dS1.WriteXml(DataSetOutput_Fin, XmlWriteMode.WriteSchema)
            dS1.Dispose()

            '***************************** Write Encoding Into File Xml **********************************

            If GetFSISetting("Encoding") <> "" Then
                Dim File_Srt As String
                Dim Line_Str As String

                File_Srt = ""
                ' The encoding step treats the file as plain text. Line by line, it is read into
                ' one string, and the encoding attribute is inserted before the word "standalone".
                FileOpen(3, DataSetOutput_Fin, OpenMode.Input)
                Do
                    Line_Str = LineInput(3)
                    ' LineInput strips line ends, so CR LF is appended back after each line.
                    File_Srt = File_Srt & Line_Str & vbCr & vbLf
                Loop Until EOF(3)
                FileClose(3)

                ' Only the first occurrence of "standalone", the one in the declaration, gets the
                ' attribute placed in front of it. Where the word does not occur, the file is left
                ' unchanged.
                File_Srt = Replace(File_Srt, "standalone", "encoding=" & Chr(34) & GetFSISetting("Encoding") & Chr(34) & " standalone", 1, 1)

                FileOpen(4, DataSetOutput_Fin, OpenMode.Output)
                ' PrintLine writes the whole string and then adds one more line end.
                PrintLine(4, File_Srt)
                FileClose(4)

            End If

            '***************************** End Write Encoding Into File Xml ******************************

        Catch ex As Exception
            ' An error in any step ends the run. It is written to LogRuntime only when GenerateLog
            ' is set and is otherwise dropped, and any file already written is left as it is.
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Create_DataSet")
                PrintLine(12, Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        Finally
            ' The current reader is closed on every path, including a failure in the middle of a
            ' read. Earlier readers were closed before each reopen.
            If Not rx Is Nothing Then rx.Close()
        End Try
    End Sub

    Private Function ToColumnValue(ByVal Column As DataColumn, ByVal Value As String) As Object
        If Value Is Nothing OrElse Not IsNumeric(Value) Then Return Value
        If Column.DataType Is GetType(System.Int64) Then Return CLng(Value)
        If Column.DataType Is GetType(System.Double) Then Return CDbl(Value)
        Return Value
    End Function

End Module
