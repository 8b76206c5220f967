Imports System.Data.OleDb
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Math

Partial Module Module1

#Region "Declarations"

#End Region

#Region "Create DataSet"

    ''' <summary>
    ''' Reads the copied report three times. The first pass collects column labels for the three
    ''' tables. The second infers a type for each column from every value. The third fills the rows.
    ''' The data set is then written to DataSetOutput_Fin, with an optional encoding edit. Any
    ''' exception ends the run in the Catch, and then nothing more is written.
    ''' </summary>
    Public Sub Create_DataSet()

        ' Declared outside the Try so the Finally can close whichever reader was open when an
        ' exception struck.
        Dim XMLout As XmlTextReader = Nothing

        Dim CurrentDataContainer As String
        Dim i As Integer
        ' Label, type and value arrays all start with one unused slot 0, so real columns live at
        ' 1..UBound and every loop starts at 1; with no labels UBound stays 0 and the loops do not
        ' run.
        Dim HeadersArrayLabel(0) As String
        Dim DetailsArrayLabel(0) As String
        Dim FootersArrayLabel(0) As String

        Dim HeadersDataType(0) As String
        Dim DetailsDataType(0) As String
        Dim FootersDataType(0) As String

        ' Recomputed on every element: FrozenField marks a label element inside a heading,
        ' SuppressField a label element inside a footer; their text is a column name in the first
        ' pass and is skipped as a value in the later passes.
        Dim SuppressField As Boolean
        Dim FrozenField As Boolean

        Dim HeadersFieldValue(0) As String
        Dim DetailsFieldValue(0) As String
        Dim FootersFieldValue(0) As String

        Dim HeadersNodeName As String
        Dim DetailsNodeName As String
        Dim FootersNodeName As String

        Dim TempDataType As String

        Dim TempStr As String
        Dim TempStr2 As String

        Dim DS As DataSet = New DataSet

        Dim headerTable As DataTable = New DataTable("HeaderTable")
        Dim TItems As DataTable = New DataTable("DetailTable")
        Dim footerTable As DataTable = New DataTable("FooterTable")

        Dim dRow As DataRow, dRowHeader As DataRow, dRowFooter As DataRow

        ' Counts heading elements met in the third pass and becomes the ID of each header, detail
        ' and footer row, so rows that follow the same heading share one number.
        Dim TRec_ctr As Integer
        TRec_ctr = 0

        Try

            ' The passes read the copy, not the source; any failure here or later jumps to the
            ' Catch before anything is written to DataSetOutput_Fin.
            FileCopy(XMLFileOutput_Fin, XMLFileOutput)
            XMLout = New XmlTextReader(XMLFileOutput)
            XMLout.WhitespaceHandling = WhitespaceHandling.All
            XMLout.XmlResolver = Nothing

            ' First pass: labels only, no values.
            While XMLout.Read()
                Select Case XMLout.NodeType

                    Case XmlNodeType.Element

                        ' The container is set before the label test below, so the heading element
                        ' itself is tested too; its name has no "_Lbl", so the flag starts False.
                        If XMLout.Name = "heading" Then
                            CurrentDataContainer = "heading"
                        End If

                        ' Only text inside elements whose name contains "_Lbl" becomes a header
                        ' label, e.g. the text of Total_Lbl, not the text of Total.
                        If CurrentDataContainer = "heading" And InStr(XMLout.Name.ToString, "_Lbl") > 0 Then
                            FrozenField = True
                        Else
                            FrozenField = False
                        End If

                        ' Unlike heading and footer, every text node inside detail_labels becomes
                        ' a detail label, with no "_Lbl" filter.
                        If XMLout.Name = "detail_labels" Then
                            CurrentDataContainer = "detail_labels"
                        End If

                        If XMLout.Name = "footer" Then
                            CurrentDataContainer = "footer"
                        End If

                        If CurrentDataContainer = "footer" And InStr(XMLout.Name.ToString, "_Lbl") > 0 Then
                            SuppressField = True
                        Else
                            SuppressField = False
                        End If

                    Case XmlNodeType.Text

                        ' The label kept is BlankOff's result for the text; later passes only
                        ' match values whose element name equals this stored label exactly.
                        If CurrentDataContainer = "heading" And FrozenField = True Then
                            ReDim Preserve HeadersArrayLabel(0 To UBound(HeadersArrayLabel) + 1)
                            HeadersArrayLabel(UBound(HeadersArrayLabel)) = BlankOff(XMLout.Value)
                        End If

                        ' Labels are appended for every labels section met before the pass stops,
                        ' so a second heading or footer before that point adds the same label
                        ' texts again, and Columns.Add then throws DuplicateNameException on the
                        ' repeated name.
                        If CurrentDataContainer = "detail_labels" Then
                            ReDim Preserve DetailsArrayLabel(0 To UBound(DetailsArrayLabel) + 1)
                            DetailsArrayLabel(UBound(DetailsArrayLabel)) = BlankOff(XMLout.Value)
                        End If

                        If CurrentDataContainer = "footer" And SuppressField = True Then
                            ReDim Preserve FootersArrayLabel(0 To UBound(FootersArrayLabel) + 1)
                            FootersArrayLabel(UBound(FootersArrayLabel)) = BlankOff(XMLout.Value)
                        End If

                    Case XmlNodeType.XmlDeclaration

                    Case XmlNodeType.Document

                    Case XmlNodeType.EndElement

                        ' Ends the first pass at the first closing subreport tag, so only labels
                        ' met before it count; without such a tag the whole file is read.
                        If XMLout.Name = "subreport" Then
                            Exit While
                        End If

                        ' Resetting the container stops text that follows a section from being
                        ' taken as labels.
                        If XMLout.Name = "heading" Then
                            CurrentDataContainer = "none"
                        End If
                        If XMLout.Name = "detail_labels" Then
                            CurrentDataContainer = "none"
                        End If
                        If XMLout.Name = "footer" Then
                            CurrentDataContainer = "none"
                        End If

                End Select
            End While

            XMLout.Close()

            ' Second pass reopens the copy from the start and reads to the end without the
            ' subreport stop, so types are judged over every heading, detail row and footer in the
            ' file.
            XMLout = New XmlTextReader(XMLFileOutput)
            XMLout.WhitespaceHandling = WhitespaceHandling.Significant
            XMLout.XmlResolver = Nothing

            ' One type slot per label; an empty string means no value has classified the column
            ' yet.
            ReDim HeadersDataType(0 To UBound(HeadersArrayLabel))
            ReDim DetailsDataType(0 To UBound(DetailsArrayLabel))
            ReDim FootersDataType(0 To UBound(FootersArrayLabel))
            For i = 1 To UBound(HeadersArrayLabel)
                HeadersDataType(i) = ""
            Next
            For i = 1 To UBound(DetailsArrayLabel)
                DetailsDataType(i) = ""
            Next
            For i = 1 To UBound(FootersArrayLabel)

                FootersDataType(i) = ""

            Next

            While XMLout.Read()
                Select Case XMLout.NodeType

                    Case XmlNodeType.Element

                        If XMLout.Name = "heading" Then
                            CurrentDataContainer = "heading"
                            ' A fresh value array for each heading, so a field absent from this
                            ' heading stays Nothing instead of keeping the previous heading's
                            ' value.
                            ReDim HeadersFieldValue(0 To UBound(HeadersArrayLabel))
                        End If

                        If CurrentDataContainer = "heading" And InStr(XMLout.Name.ToString, "_Lbl") > 0 Then
                            FrozenField = True
                        Else
                            FrozenField = False
                            ' Remembers the last non-label element name; the following text node
                            ' is stored in every slot whose label equals this name, and text whose
                            ' element matches no label is dropped.
                            HeadersNodeName = XMLout.Name
                        End If

                        If XMLout.Name = "detail_values" Then
                            CurrentDataContainer = "detail_values"
                            ReDim DetailsFieldValue(0 To UBound(DetailsArrayLabel))
                        End If

                        ' Inside detail_values every element name is recorded, including
                        ' detail_values itself, because no label filter applies to detail rows.
                        If CurrentDataContainer = "detail_values" Then
                            DetailsNodeName = XMLout.Name
                        End If

                        If XMLout.Name = "footer" Then
                            CurrentDataContainer = "footer"
                            ReDim FootersFieldValue(0 To UBound(FootersArrayLabel))
                        End If

                        If CurrentDataContainer = "footer" And InStr(XMLout.Name.ToString, "_Lbl") > 0 Then
                            SuppressField = True
                        Else
                            SuppressField = False
                            FootersNodeName = XMLout.Name
                        End If

                    Case XmlNodeType.Text

                        ' Values are matched to columns by name, not by position, so field order
                        ' in a row does not matter.
                        If CurrentDataContainer = "heading" And FrozenField = False Then
                            For i = 1 To UBound(HeadersArrayLabel)
                                If HeadersNodeName = HeadersArrayLabel(i) Then
                                    HeadersFieldValue(i) = XMLout.Value
                                End If
                            Next

                        End If

                        If CurrentDataContainer = "detail_values" Then
                            For i = 1 To UBound(DetailsArrayLabel)
                                If DetailsNodeName = DetailsArrayLabel(i) Then
                                    DetailsFieldValue(i) = XMLout.Value
                                End If
                            Next
                        End If

                        If CurrentDataContainer = "footer" And SuppressField = False Then
                            For i = 1 To UBound(FootersArrayLabel)
                                If FootersNodeName = FootersArrayLabel(i) Then
                                    FootersFieldValue(i) = XMLout.Value
                                End If
                            Next
                        End If

                    Case XmlNodeType.XmlDeclaration

                    Case XmlNodeType.Document

                    Case XmlNodeType.EndElement

                        ' Types are combined at each closing heading, so the result holds for all
                        ' headings seen. String is final once reached: later numbers or dates also
                        ' yield String.
                        If XMLout.Name = "heading" Then
                            CurrentDataContainer = "none"

                            'creating columns
                            For i = 1 To UBound(HeadersFieldValue)
                                ' A value that is neither numeric nor a date, including an empty
                                ' or missing one, makes the column String, e.g. "N/A".
                                If Not IsNumeric(HeadersFieldValue(i)) And Not IsDate(HeadersFieldValue(i)) Then
                                    HeadersDataType(i) = "String"
                                End If

                                ' IsNumeric, CLng and CDbl follow the current culture, so
                                ' separators such as "," are read as that culture reads them.
                                If IsNumeric(HeadersFieldValue(i)) = True Then

                                    TempDataType = "Double"
                                    ' CLng rounds, so "12.5" gives 12 against 12.5 and stays
                                    ' Double, while "12" passes every test and becomes Integer. A
                                    ' value too large for a Long is not passed to CLng and makes
                                    ' the column String below, so a long number keeps its digits.
                                    If Abs(CDbl(HeadersFieldValue(i))) < Long.MaxValue AndAlso CLng(HeadersFieldValue(i)) = CDbl(HeadersFieldValue(i)) Then
                                        ' A separator keeps Double even for a whole value, e.g.
                                        ' "12.0" or "12,000" under a culture where "," groups
                                        ' digits.
                                        If InStr(HeadersFieldValue(i), ",") = 0 Then
                                            If InStr(HeadersFieldValue(i), ".") = 0 Then
                                                TempDataType = "Integer"
                                            End If
                                        End If
                                    End If

                                    ' Integer widens to Double when a later value is Double; an
                                    ' existing Double stays Double whatever whole number follows;
                                    ' a Date or String column turns String.
                                    If HeadersDataType(i) = "" Or HeadersDataType(i) = "Integer" Then
                                        HeadersDataType(i) = TempDataType
                                    Else
                                        If HeadersDataType(i) <> "Double" Then
                                            HeadersDataType(i) = "String"
                                        End If
                                    End If
                                    If Abs(CDbl(HeadersFieldValue(i))) >= Long.MaxValue Then HeadersDataType(i) = "String"

                                    ' A leading zero not followed by a separator forces String, so
                                    ' "007" or "0123" keeps its zeros as text; "0.5" and the
                                    ' single character "0" are left numeric.
                                    If Len(Trim(HeadersFieldValue(i))) >= 2 Then
                                        If (Mid(Trim(HeadersFieldValue(i)), 1, 1) = "0") And _
                                        (Mid(Trim(HeadersFieldValue(i)), 2, 1) <> ".") And _
                                        (Mid(Trim(HeadersFieldValue(i)), 2, 1) <> ",") Then

                                            HeadersDataType(i) = "String"
                                        End If
                                    End If
                                End If

                                ' Only values containing "/" can make a column Date, so
                                ' "03/04/2020" qualifies. A date such as "2020-03-04" is not
                                ' numeric but passes IsDate, so it changes nothing; if no other
                                ' value classifies the column, it stays empty and later gets a
                                ' String column.
                                If InStr(HeadersFieldValue(i), "/") <> 0 Then
                                    If IsDate(HeadersFieldValue(i)) = True Then

                                        If HeadersDataType(i) = "" Then
                                            HeadersDataType(i) = "Date"
                                        Else
                                            ' A date after numbers, or a number after a date
                                            ' (through the branch above), makes the column String,
                                            ' so a column holds one kind only.
                                            If HeadersDataType(i) <> "Date" Then
                                                HeadersDataType(i) = "String"
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        ' Same rules as for headings, applied to each detail_values row; one text
                        ' row among numbers turns the whole detail column String.
                        If XMLout.Name = "detail_values" Then
                            CurrentDataContainer = "none"

                            ' creating columns - details table
                            For i = 1 To UBound(DetailsFieldValue)
                                If Not IsNumeric(DetailsFieldValue(i)) And Not IsDate(DetailsFieldValue(i)) Then
                                    DetailsDataType(i) = "String"
                                End If

                                If IsNumeric(DetailsFieldValue(i)) = True Then

                                    TempDataType = "Double"
                                    If Abs(CDbl(DetailsFieldValue(i))) < Long.MaxValue AndAlso CLng(DetailsFieldValue(i)) = CDbl(DetailsFieldValue(i)) Then
                                        If InStr(DetailsFieldValue(i), ",") = 0 Then
                                            If InStr(DetailsFieldValue(i), ".") = 0 Then
                                                TempDataType = "Integer"
                                            End If
                                        End If
                                    End If

                                    If DetailsDataType(i) = "" Or DetailsDataType(i) = "Integer" Then
                                        DetailsDataType(i) = TempDataType
                                    Else
                                        If DetailsDataType(i) <> "Double" Then
                                            DetailsDataType(i) = "String"
                                        End If
                                    End If
                                    If Abs(CDbl(DetailsFieldValue(i))) >= Long.MaxValue Then DetailsDataType(i) = "String"

                                    If Len(Trim(DetailsFieldValue(i))) >= 2 Then
                                        If (Mid(Trim(DetailsFieldValue(i)), 1, 1) = "0") And _
                                        (Mid(Trim(DetailsFieldValue(i)), 2, 1) <> ".") And _
                                        (Mid(Trim(DetailsFieldValue(i)), 2, 1) <> ",") Then

                                            DetailsDataType(i) = "String"
                                        End If
                                    End If
                                End If

                                If InStr(DetailsFieldValue(i), "/") <> 0 Then
                                    If IsDate(DetailsFieldValue(i)) = True Then

                                        If DetailsDataType(i) = "" Then
                                            DetailsDataType(i) = "Date"
                                        Else
                                            If DetailsDataType(i) <> "Date" Then
                                                DetailsDataType(i) = "String"
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        ' Same rules again for footer values; footer label elements were skipped
                        ' above, so only value text is judged.
                        If XMLout.Name = "footer" Then
                            CurrentDataContainer = "none"

                            ' creating columns - footers table
                            For i = 1 To UBound(FootersArrayLabel)
                                If Not IsNumeric(FootersFieldValue(i)) And Not IsDate(FootersFieldValue(i)) Then
                                    FootersDataType(i) = "String"
                                End If

                                If IsNumeric(FootersFieldValue(i)) = True Then

                                    TempDataType = "Double"
                                    If Abs(CDbl(FootersFieldValue(i))) < Long.MaxValue AndAlso CLng(FootersFieldValue(i)) = CDbl(FootersFieldValue(i)) Then
                                        If InStr(FootersFieldValue(i), ",") = 0 Then
                                            If InStr(FootersFieldValue(i), ".") = 0 Then
                                                TempDataType = "Integer"
                                            End If
                                        End If
                                    End If

                                    If FootersDataType(i) = "" Or FootersDataType(i) = "Integer" Then
                                        FootersDataType(i) = TempDataType
                                    Else
                                        If FootersDataType(i) <> "Double" Then
                                            FootersDataType(i) = "String"
                                        End If
                                    End If
                                    If Abs(CDbl(FootersFieldValue(i))) >= Long.MaxValue Then FootersDataType(i) = "String"

                                    If Len(Trim(FootersFieldValue(i))) >= 2 Then
                                        If (Mid(Trim(FootersFieldValue(i)), 1, 1) = "0") And _
                                        (Mid(Trim(FootersFieldValue(i)), 2, 1) <> ".") And _
                                        (Mid(Trim(FootersFieldValue(i)), 2, 1) <> ",") Then

                                            FootersDataType(i) = "String"
                                        End If
                                    End If
                                End If

                                If InStr(FootersFieldValue(i), "/") <> 0 Then
                                    If IsDate(FootersFieldValue(i)) = True Then

                                        If FootersDataType(i) = "" Then
                                            FootersDataType(i) = "Date"
                                        Else
                                            If FootersDataType(i) <> "Date" Then
                                                FootersDataType(i) = "String"
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If

                End Select
            End While

            For i = 1 To UBound(FootersArrayLabel)
            Next

            ' The ID column comes first and holds the shared heading counter, not a unique key.
            headerTable.Columns.Add("Header_ID", GetType(System.Int32))

            For i = 1 To UBound(HeadersArrayLabel)
                ' A column whose type is still empty, because no value classified it, becomes
                ' String.
                If HeadersDataType(i) = "" Or HeadersDataType(i) = "String" Then
                    headerTable.Columns.Add(HeadersArrayLabel(i), GetType(System.String))
                End If
                If HeadersDataType(i) = "Double" Then
                    headerTable.Columns.Add(HeadersArrayLabel(i), GetType(System.Double))
                End If
                If HeadersDataType(i) = "Integer" Then
                    ' Integer maps to Int64, matching the Long range that CLng accepted in the
                    ' second pass.
                    headerTable.Columns.Add(HeadersArrayLabel(i), GetType(System.Int64))
                End If
                If HeadersDataType(i) = "Date" Then
                    headerTable.Columns.Add(HeadersArrayLabel(i), GetType(DateTime))
                End If
            Next
            DS.Tables.Add(headerTable)

            TItems.Columns.Add("Detail_ID", GetType(System.Int32))

            For i = 1 To UBound(DetailsArrayLabel)

                If DetailsDataType(i) = "" Or DetailsDataType(i) = "String" Then
                    TItems.Columns.Add(DetailsArrayLabel(i), GetType(System.String))
                End If
                If DetailsDataType(i) = "Double" Then
                    TItems.Columns.Add(DetailsArrayLabel(i), GetType(System.Double))
                End If
                If DetailsDataType(i) = "Integer" Then
                    TItems.Columns.Add(DetailsArrayLabel(i), GetType(System.Int64))
                End If
                If DetailsDataType(i) = "Date" Then
                    TItems.Columns.Add(DetailsArrayLabel(i), GetType(DateTime))
                End If
            Next
            DS.Tables.Add(TItems)

            footerTable.Columns.Add("Footer_ID", GetType(System.Int32))

            For i = 1 To UBound(FootersArrayLabel)

                If FootersDataType(i) = "" Or FootersDataType(i) = "String" Then
                    footerTable.Columns.Add(FootersArrayLabel(i), GetType(System.String))
                End If
                If FootersDataType(i) = "Double" Then
                    footerTable.Columns.Add(FootersArrayLabel(i), GetType(System.Double))
                End If
                If FootersDataType(i) = "Integer" Then
                    footerTable.Columns.Add(FootersArrayLabel(i), GetType(System.Int64))
                End If
                If FootersDataType(i) = "Date" Then
                    footerTable.Columns.Add(FootersArrayLabel(i), GetType(DateTime))
                End If
            Next
            DS.Tables.Add(footerTable)

            ' The second reader is closed before the third pass opens a new one on the same file.
            XMLout.Close()

            'add values
            XMLout = New XmlTextReader(XMLFileOutput)
            XMLout.WhitespaceHandling = WhitespaceHandling.Significant
            XMLout.XmlResolver = Nothing

            ' Third pass repeats the second pass's tracking of containers and names, but builds
            ' rows instead of types.
            While XMLout.Read()

                Select Case XMLout.NodeType

                    Case XmlNodeType.Element

                        If XMLout.Name = "heading" Then
                            CurrentDataContainer = "heading"
                            ReDim HeadersFieldValue(0 To UBound(HeadersArrayLabel))

                            ' Incremented before any detail or footer of this heading is read, so
                            ' they all get its number; rows that come before the first heading get
                            ' 0.
                            TRec_ctr = TRec_ctr + 1 'variable used to generate repeating IDs

                        End If

                        If CurrentDataContainer = "heading" And InStr(XMLout.Name.ToString, "_Lbl") > 0 Then
                            FrozenField = True
                        Else
                            FrozenField = False
                            HeadersNodeName = XMLout.Name
                        End If

                        If XMLout.Name = "detail_values" Then
                            CurrentDataContainer = "detail_values"
                            ' A fresh array per detail row, so a field missing from this row is
                            ' not carried over from the one before.
                            ReDim DetailsFieldValue(0 To UBound(DetailsArrayLabel))

                        End If

                        If CurrentDataContainer = "detail_values" Then
                            DetailsNodeName = XMLout.Name
                        End If

                        If XMLout.Name = "footer" Then
                            CurrentDataContainer = "footer"
                            ReDim FootersFieldValue(0 To UBound(FootersArrayLabel))
                        End If

                        If CurrentDataContainer = "footer" And InStr(XMLout.Name.ToString, "_Lbl") > 0 Then
                            SuppressField = True
                        Else
                            SuppressField = False
                            FootersNodeName = XMLout.Name
                        End If

                    Case XmlNodeType.Text

                        If CurrentDataContainer = "heading" And FrozenField = False Then
                            For i = 1 To UBound(HeadersArrayLabel)
                                If HeadersNodeName = HeadersArrayLabel(i) Then
                                    HeadersFieldValue(i) = XMLout.Value
                                End If
                            Next

                        End If

                        If CurrentDataContainer = "detail_values" Then
                            For i = 1 To UBound(DetailsArrayLabel)
                                If DetailsNodeName = DetailsArrayLabel(i) Then
                                    DetailsFieldValue(i) = XMLout.Value
                                End If
                            Next

                        End If

                        If CurrentDataContainer = "footer" And SuppressField = False Then
                            For i = 1 To UBound(FootersArrayLabel)
                                If FootersNodeName = FootersArrayLabel(i) Then
                                    FootersFieldValue(i) = XMLout.Value
                                End If
                            Next
                        End If

                    Case XmlNodeType.XmlDeclaration

                    Case XmlNodeType.Document

                    Case XmlNodeType.EndElement

                        If XMLout.Name = "heading" Then
                            CurrentDataContainer = "none"
                            ' The header row is built only at the closing heading tag, once all of
                            ' its values are known.
                            dRowHeader = headerTable.NewRow
                            dRowHeader("Header_ID") = TRec_ctr
                            For i = 1 To UBound(HeadersFieldValue)
                                ' Numeric values are converted to the column's numeric type
                                ' first, and the DataRow converts the rest to the inferred type;
                                ' a value the type rejects throws and ends the run in the Catch,
                                ' before anything is written.
                                dRowHeader(HeadersArrayLabel(i)) = ToColumnValue(headerTable.Columns(HeadersArrayLabel(i)), HeadersFieldValue(i))
                            Next
                            headerTable.Rows.Add(dRowHeader)
                        End If

                        If XMLout.Name = "detail_values" Then
                            CurrentDataContainer = "none"
                            dRow = TItems.NewRow
                            ' Each detail row takes the counter of the last heading opened, which
                            ' ties it to that heading.
                            dRow("Detail_ID") = TRec_ctr
                            For i = 1 To UBound(DetailsFieldValue)
                                dRow(DetailsArrayLabel(i)) = ToColumnValue(TItems.Columns(DetailsArrayLabel(i)), DetailsFieldValue(i))
                            Next
                            TItems.Rows.Add(dRow)
                        End If

                        If XMLout.Name = "footer" Then
                            CurrentDataContainer = "none"
                            dRowFooter = footerTable.NewRow
                            dRowFooter("Footer_ID") = TRec_ctr
                            For i = 1 To UBound(FootersArrayLabel)
                                dRowFooter(FootersArrayLabel(i)) = ToColumnValue(footerTable.Columns(FootersArrayLabel(i)), FootersFieldValue(i))
                            Next
                            footerTable.Rows.Add(dRowFooter)
                        End If

                End Select
            End While

            ' Write the file to disk and use marshalbyvalue
            DS.WriteXml(DataSetOutput_Fin, XmlWriteMode.IgnoreSchema)
            ' The data set has been written with IgnoreSchema, so no schema travels with the file
            ' and the inferred column types are not recorded in it.
            DS.Dispose()

            ' The file is rewritten only when an encoding setting is present; otherwise WriteXml's
            ' output stays as it is.
            If GetFSISetting("Encoding") <> "" Then

                TempStr = ""

                FileOpen(3, DataSetOutput_Fin, OpenMode.Input)

                Do
                    TempStr2 = LineInput(3)
                    ' Lines are joined again with CR LF, whatever line endings the file had.
                    TempStr = TempStr & TempStr2 & Chr(13) & Chr(10)
                Loop Until EOF(3)

                FileClose(3)

                ' The data set's XML declaration carries a standalone attribute, so the encoding
                ' attribute is inserted just before it. The replacement is plain text and applies
                ' only to the first occurrence of the word, the one in the declaration.
                TempStr = Replace(TempStr, "standalone", "encoding=" & """" & GetFSISetting("Encoding") & """" & " standalone", 1, 1)

                FileOpen(4, DataSetOutput_Fin, OpenMode.Output)

                ' PrintLine adds its own line ending after the text, which already ends with CR
                ' LF.
                PrintLine(4, TempStr)

                FileClose(4)

            End If

            ''' added try/catch to improve exception handling
        Catch ex As Exception
            ' With logging off, the exception is absorbed and the caller gets no sign that the
            ' conversion stopped.
            If GenerateLog = True Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Create Dataset - " & Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        Finally

            ' Covers the reader left open by an exception; on the normal path the last reader is
            ' still open here, since only the first two are closed before this point.
            If Not XMLout Is Nothing Then
                XMLout.Close()
            End If

        End Try
    End Sub

    Private Function ToColumnValue(ByVal Column As DataColumn, ByVal Value As String) As Object
        If Value Is Nothing OrElse Not IsNumeric(Value) Then Return Value
        If Column.DataType Is GetType(System.Int64) Then Return CLng(Value)
        If Column.DataType Is GetType(System.Double) Then Return CDbl(Value)
        Return Value
    End Function

    ''' <summary>
    ''' Splits DLinex into fields with Delim_Get_Field and stores each one in DLbl from index 1 up,
    ''' discarding whatever DLbl held before.
    ''' </summary>
    Public Sub Delim_Lbl(ByRef DLinex As String, ByVal Delimiter As String)

        Dim Temp As String

        ReDim DLbl(0)

        ' The loop ends only once DLinex is empty, so it relies on each Delim_Get_Field call
        ' shortening it. Because DLinex is ByRef, the caller's string is empty afterwards. Empty
        ' input leaves DLbl with only slot 0.
        While DLinex <> ""

            Delim_Get_Field(DLinex, Temp, Delimiter)

            ' Every field is appended, even an empty one, so DLbl's upper bound equals the number
            ' of fields read.
            ReDim Preserve DLbl(0 To UBound(DLbl) + 1)

            DLbl(UBound(DLbl)) = Temp

        End While

    End Sub

#End Region

End Module
