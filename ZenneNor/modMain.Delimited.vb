Option Strict Off
Option Explicit On

Partial Module modMain

    ''' <summary>
    ''' Writes one CSV row per data line of filex, placing each field in the column the selRef map
    ''' assigns to it, with a header row built the same way from the labels.
    ''' </summary>
    Public Sub CreateCSV()
        'This excel file option does not use the data dictionary at all.
        'It simply prints the column header row and the data rows with no additional formatting

        'Please see the other comments in the screen report section

        Dim DLbln() As Integer
        Dim linex As Integer
        Dim lsystem As String
        Dim i As Integer
        Dim RowData() As String
        Dim HeaderRow As String
        Dim NewDelimiter As String
        Dim lzero As String
        Dim n As Integer

        lzero = GetFSISetting("LeadingZeroes")
        'Defines the Delimiter
        If STV(1).ListName = "T" Then STV(1).ListName = vbTab
        lsystem = Mid(STV(1).SelText, 32)
        NewDelimiter = STV(1).selRef

        'Defines the Labels
        Delim_Lbl(NewDelimiter, ";")

        ' DLbln keeps the map as integers because the next Delim_Lbl call overwrites DLbl. With
        ' the example, field 1 goes to column 2, field 2 to column 1, field 3 is dropped, and
        ' field 4 goes to column 3.
        ReDim DLbln(UBound(DLbl))

        For i = 1 To UBound(DLbl)
            DLbln(i) = CInt(DLbl(i))
        Next i

        ' Splits the header row with the report's own delimiter, so DLbl now holds the column
        ' labels in source order.
        Delim_Lbl(lsystem, STV(1).ListName)
        linex = 0

        ' linex becomes the highest target column, 3 in the example, and sets the width of every
        ' output row.
        For i = 1 To UBound(DLbln)
            If DLbln(i) > linex Then linex = DLbln(i)
        Next i

        ReDim Preserve RowData(linex)
        For i = 1 To UBound(DLbln)
            If DLbln(i) > 0 Then
                ' A map entry of 0 or less discards that field.
                RowData(DLbln(i)) = DLbl(i)
            End If
        Next i

        HeaderRow = RowData(1)
        For i = 2 To linex
            ' Column 1 is taken as is, and each later label is prefixed with a comma.
            HeaderRow = HeaderRow & "," & BlankOff(RowData(i))
        Next i

        FileOpen(3, filex, OpenMode.Input)
        Try

        ExcelFileOutput = RootDirectory & "\ExcelOutput\" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & ".csv"
        CsvFile = Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & ".csv"
        FileOpen(4, ExcelFileOutput, OpenMode.Output)

        PrintLine(4, HeaderRow)

        n = 0

        Do
            TextLine = LineInput(3)
            ' Only the first 20 lines read are checked for a repeated header line, which is
            ' skipped by reading the next line in its place.
            If n < 20 Then
                n = n + 1
                'Eliminates column names that may occur at top of new page--needed since these have different positions.
                If InStr(TextLine, Trim(Mid(STV(1).SelText, 11, 20))) > 0 Then
                    TextLine = LineInput(3)
                End If
                If TextLine = Mid(STV(1).SelText, 32) Then
                    TextLine = LineInput(3)
                End If
            End If
            Delim_Lbl(TextLine, STV(1).ListName)

            ' Lines whose field count differs from the map length, such as totals or page text,
            ' produce no CSV row.
            If UBound(DLbl) = UBound(DLbln) Then
                'This sets the information into the correct column based on the configuration file.
                'Additional column header labels may be defined in the confg file to force in display of columns.
                For i = 1 To UBound(DLbln)
                    If DLbln(i) > 0 Then
                        RowData(DLbln(i)) = DLbl(i)
                    End If
                Next i

                ' With the LeadingZeroes setting "yes", a numeric non-date value starting with "0"
                ' gets an apostrophe. For example "007" becomes "'007", while "0.5", "0,5" and "0"
                ' stay unchanged.
                For i = 1 To linex
                    If Not IsDate(RowData(i)) And IsNumeric(RowData(i)) _
                    And Left(RowData(i), 1) = "0" And Mid(RowData(i), 2, 1) <> "," _
                    And Mid(RowData(i), 2, 1) <> "." And Trim(RowData(i)) <> "0" _
                    And lzero = "yes" Then
                        RowData(i) = "'" & RowData(i)
                    End If

                    'This is a microsoft interoperator bug.  Any " symbols in the data must be doubled to avoid data shift.
                    'Since the " pulls strings away from the CSV format and thus distorts the column positioning
                    'charging the single " into the double "" solves this problem.  This is a known bug confirmed by M$
                    If InStr(1, RowData(i), Chr(34)) > 0 Then
                        ' Quotes are doubled before the comma check, so a value such as ab"c,d
                        ' becomes "ab""c,d" after the next step.
                        RowData(i) = Replace(RowData(i), Chr(34), Chr(34) & Chr(34))
                    End If
                    'This is also to avoid an interoperator bug that allows strings with commas in them to corrupt the output
                    'Essentially the file is shown to have more commas than it should when it sees a comma inside strings.
                    'Attempting to fix this with updating the oem.dll in fractalnt.dll produced no result.
                    'Microsoft had confirmed the reasons behind this bug in VB6 and C++.
                    'The only solution is to place any cell that has commas or quotes inside quotes "".
                    If InStr(1, RowData(i), ",") > 0 Or InStr(1, RowData(i), Chr(34)) > 0 Then
                        RowData(i) = Chr(34) & RowData(i) & Chr(34)
                    End If
                Next i

                ' HeaderRow is reused here as the buffer for the current data row.
                HeaderRow = RowData(1)
                For i = 2 To linex
                    HeaderRow = HeaderRow & "," & RowData(i)
                Next i

                PrintLine(4, HeaderRow)
            End If
        Loop Until EOF(3)
        Finally
        FileClose(4)
        FileClose(3)
        End Try

    End Sub
    ''' <summary>
    ''' Writes the labels once and then one detail_values block per data line that matches the
    ''' column map, using each column label (with BlankOff applied) as the element name. While doing
    ''' so, it records each column's alignment and widest value in DAlign and DSize.
    ''' </summary>
    Public Sub CreateCSV_XML()
        'This command creates the Xml file for delimited input.  It also will create dtd files (grammar file)
        'Replace() should any file be changed by hand.  Otherwise, it provides more an abstraction function
        'providing an overview of the data.
        '***Since XSLT uses the column header names in it for sorting, you will need to specify the page name to be a 1 column
        'file.  Otherwise, column headers will be needed on every page since XSLT does not have the
        'column labels as global constants for the other pages in the report!***

        Dim DHead() As String
        Dim DLbln() As Integer
        Dim DLblt() As String
        Dim linex As Integer
        Dim lsystem As String
        Dim lcounter As Integer
        Dim i As Integer

        Dim NewDelimiter As String

        Dim Xslt_dir As String
        Dim img_dir As String

        Xslt_dir = RootDirectory & "\XMLOutput\XSLT"
        img_dir = RootDirectory & "\XMLOutput\Images"

        lsystem = Mid(STV(1).SelText, 32)
        NewDelimiter = STV(1).selRef

        'Defines the Delimiter

        If STV(1).ListName = "T" Then STV(1).ListName = vbTab

        'Defines the Labels

        Delim_Lbl(NewDelimiter, ";")

        ReDim DLbln(UBound(DLbl))
        For i = 1 To UBound(DLbl)
            DLbln(i) = CInt(DLbl(i))
        Next i

        Delim_Lbl(lsystem, STV(1).ListName)
        linex = 0
        For i = 1 To UBound(DLbln)
            If DLbln(i) > linex Then linex = DLbln(i)
        Next i

        ReDim DLblt(linex)
        ReDim DHead(linex)
        ' DAlign and DSize are resized here, so values left from an earlier call are discarded.
        ReDim DAlign(linex)
        ReDim DSize(linex)

        For i = 1 To linex
            ' Every column starts as right aligned with width 0, and only the data rows below
            ' change that.
            DAlign(i) = "right"
            DSize(i) = 0
        Next i

        'This addresses issues like Summary at the bottom
        For i = 1 To UBound(DLbln)
            If DLbln(i) > 0 Then
                DHead(DLbln(i)) = DLbl(i)
            End If
        Next i

        'The created output file for parsing
        XMLFileOutput = RootDirectory & "\XMLOutput\" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & ".xml"
        ' XML is written through file number 5, while the source is read through number 3.
        FileOpen(5, XMLFileOutput, OpenMode.Output)
        Try

        HTMLFileOutput = RootDirectory & "\HTMLOutput\" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & ".html"

        PrintLine(5, "<?xml version=" & Chr(34) & "1.0" & Chr(34) & "?>")

        'Creation of dtd--with a link from XML to dtd
        If GetFSISetting("CreateDTD") = "yes" Then
            ' The DOCTYPE names the DTD by file name only. CreateCSV_DTD writes that file to the
            ' same XMLOutput folder, so the reference resolves only after that routine has run.
            PrintLine(5, "<!DOCTYPE report SYSTEM " & Chr(34) & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & ".dtd" & Chr(34) & ">")
        End If

        'Linking from XML to XSLT file--for parsing on screen or in a browser that supports XSLT
        If XSLTExist = True Then
            ' The stylesheet href uses the full local path built from Xslt_dir.
            PrintLine(5, "<?xml-stylesheet type=" & Chr(34) & "text/xsl" & Chr(34) & " href=" & Chr(34) & Xslt_dir & "\" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & ".xslt" & Chr(34) & "?>")
        End If

        'Start of XML output
        PrintLine(5, "<report>")
        PrintLine(5, Space(5) & "<subreport>")
        PrintLine(5, Space(10) & "<detail_labels>")

        'The labels with IDs
        For i = 1 To linex
            'The insertion of BlankOff() allows _ instead of " " blank characters to be used converting label names into XML tags
            'Otherwise, label names with spaces in them would be invalid XML tags
            PrintLine(5, Space(15) _
            & "<" & BlankOff(DHead(i)) & "_Lbl>" _
            & CleanChar(DHead(i)) & "</" & BlankOff(DHead(i)) & "_Lbl>")
        Next i

        PrintLine(5, Space(10) & "</detail_labels>")
        ' lcounter plays the same 20-line header-skip role as n in CreateCSV.
        lcounter = 0
        'Subsection may be set in Record Selection and Filtering Criteria
        FileOpen(3, filex, OpenMode.Input)
        'Determine labels--may be one section only

        'Print out detail_values
        'Each new page will have the labels in this application
        Do
            TextLine = LineInput(3)
            If lcounter < 20 Then
                lcounter = lcounter + 1
                If InStr(TextLine, Trim(Mid(STV(1).SelText, 11, 20))) > 0 Then
                    TextLine = LineInput(3)
                End If
                If TextLine = Mid(STV(1).SelText, 32) Then
                    TextLine = LineInput(3)
                End If
            End If
            Delim_Lbl(TextLine, STV(1).ListName)
            If UBound(DLbl) = UBound(DLbln) Then
                'This sets the information into the correct column based on the configuration file.
                'Additional column header labels may be defined in the confg file to force in display of columns.
                For i = 1 To UBound(DLbln)
                    If DLbln(i) > 0 Then
                        ' DLblt is never cleared between lines, so a column the map never fills
                        ' keeps its empty initial value.
                        DLblt(DLbln(i)) = DLbl(i)
                    End If
                Next i
                For i = 1 To linex
                    ' A single non-numeric value turns the column to "left" for good, because
                    ' nothing sets it back to "right".
                    If Not IsNumeric(DLblt(i)) Then
                        DAlign(i) = "left"
                    End If
                    ' DSize ends as the longest value seen in each column. For example, values
                    ' "7", "123" and "45" give 3.
                    If Len(DLblt(i)) > DSize(i) Then DSize(i) = Len(DLblt(i))
                Next i
                ' One detail_values element is written per accepted data line, matching
                ' detail_values+ in the DTD.
                PrintLine(5, Space(10) & "<detail_values>")
                For i = 1 To linex
                    'Blank characters are converted to _ allowing XML compatibility
                    PrintLine(5, Space(15) _
                    & "<" & BlankOff(DHead(i)) & ">" _
                    & CleanChar(DLblt(i)) & "</" & BlankOff(DHead(i)) & ">")
                Next i
                PrintLine(5, Space(10) & "</detail_values>")
            End If
        Loop Until EOF(3)
        PrintLine(5, Space(5) & "</subreport>")
        PrintLine(5, "</report>")
        Finally
        FileClose(3)
        FileClose(5)
        End Try

    End Sub
    ''' <summary>
    ''' Writes the DTD that the XML from CreateCSV_XML refers to, built from the same column map and
    ''' header labels, so both routines must see the same STV(1) settings.
    ''' </summary>
    Public Sub CreateCSV_DTD()
        'Creates the DTD that can be used on subsequent reports
        'This is a more functional approach--each file has its own grammar unless the report was not
        'modified--then it could use the same grammar, using "replace" DOS command if the column headers
        'were changed by hand.
        'Theoretically this could be integrated if a process used a standard format or file names.
        'This also can be used to verify the automated conversion of the file since is show the
        'assumed hierarchical structure of the file.

        Dim DHead() As String
        Dim DLbln() As Integer
        Dim DLblt() As String
        Dim NewDelimiter As String
        Dim lsystem As String
        Dim dtd_file As String
        Dim dlabel As String
        Dim x As Short
        Dim dlinex As Integer

        lsystem = Mid(STV(1).SelText, 32)
        NewDelimiter = STV(1).selRef

        'Defines the Delimiter

        If STV(1).ListName = "T" Then STV(1).ListName = vbTab

        'Defines the Labels

        Delim_Lbl(NewDelimiter, ";")

        ReDim DLbln(UBound(DLbl))
        For x = 1 To UBound(DLbl)
            DLbln(x) = CInt(DLbl(x))
        Next x

        Delim_Lbl(lsystem, STV(1).ListName)
        dlinex = 0
        For x = 1 To UBound(DLbln)
            If DLbln(x) > dlinex Then dlinex = DLbln(x)
        Next x

        ReDim DLblt(dlinex)
        ReDim DHead(dlinex)

        'This addresses issues like Summary at the bottom
        For x = 1 To UBound(DLbln)
            If DLbln(x) > 0 Then
                DHead(DLbln(x)) = DLbl(x)
            End If
        Next x

        ' The DTD goes to the XMLOutput folder under the same base name as the XML file, which the
        ' DOCTYPE line relies on.
        dtd_file = RootDirectory & "\XMLOutput\" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & ".dtd"

        'This is the correct syntax
        FileOpen(10, dtd_file, OpenMode.Output)
        Try
        'Generic Standard DTD
        PrintLine(10, "<!ELEMENT report (subreport+)>")
        ' detail_labels is declared optional and detail_values as one or more, matching one label
        ' block followed by repeated value blocks.
        PrintLine(10, Space(3) & "<!ELEMENT subreport (detail_labels?,detail_values+)>")
        ' Print leaves the line open so the child list and closing ")>" are written on the same
        ' line below.
        Print(10, Space(6) & "<!ELEMENT detail_labels (")

        dlabel = ""
        For x = 1 To UBound(DHead)
            dlabel = dlabel & BlankOff(DHead(x)) & "_Lbl,"
        Next x

        ' Removes the trailing comma. For example "A_Lbl,B_Lbl," becomes "A_Lbl,B_Lbl" followed by
        ' ")>".
        PrintLine(10, Mid(dlabel, 1, Len(dlabel) - 1) & ")>")
        For x = 1 To UBound(DHead)
            PrintLine(10, Space(9) & "<!ELEMENT " & BlankOff(DHead(x)) & "_Lbl (#PCDATA)>")
            ' The ID attribute is declared as implied, so the XML from CreateCSV_XML, which writes
            ' no id, still conforms.
            PrintLine(10, Space(9) & "<!ATTLIST " & BlankOff(DHead(x)) & "_Lbl id ID #IMPLIED>")
        Next x
        Print(10, Space(6) & "<!ELEMENT detail_values (")
        dlabel = ""
        For x = 1 To UBound(DHead)
            ' The value elements use the bare label names, in column order, as CreateCSV_XML
            ' writes them.
            dlabel = dlabel & BlankOff(DHead(x)) & ","
        Next x
        PrintLine(10, Mid(dlabel, 1, Len(dlabel) - 1) & ")>")
        For x = 1 To UBound(DHead)
            'Attach id for database connection
            PrintLine(10, Space(9) & "<!ELEMENT " & BlankOff(DHead(x)) & " (#PCDATA)>")
            PrintLine(10, Space(9) & "<!ATTLIST " & BlankOff(DHead(x)) & " id ID #IMPLIED>")
        Next x
        Finally
        FileClose(10)
        End Try

    End Sub
End Module
