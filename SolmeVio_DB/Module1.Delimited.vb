Option Strict Off
Option Explicit On
Imports System.Xml
Imports Microsoft.Win32
Imports VB = Microsoft.VisualBasic
Partial Module Module1


    ''' <summary>
    ''' DLinex is taken ByRef and consumed field by field, so the caller's string is empty
    ''' afterwards; that is why callers pass working copies such as i0, DLbllimitx and DGet.
    ''' </summary>
    Sub Delim_Lbl(ByRef DLinex As String, ByVal Delimiter As String)
        Dim ItemX As String
        ReDim DLbl(0)

        Do Until DLinex = ""
            Call Delim_Get_Field(DLinex, ItemX, Delimiter)
            ReDim Preserve DLbl(UBound(DLbl) + 1)
            DLbl(UBound(DLbl)) = ItemX
        Loop
    End Sub
    ''' <summary>
    ''' Splits a line in the same way as Delim_Lbl, but into DDet.
    ''' </summary>
    Sub Delim_Det(ByRef DLinex As String, ByVal Delimiter As String)
        Dim ItemX As String
        ReDim DDet(0)

        Do Until DLinex = ""
            Call Delim_Get_Field(DLinex, ItemX, Delimiter)
            ReDim Preserve DDet(UBound(DDet) + 1)
            DDet(UBound(DDet)) = ItemX
        Loop
    End Sub

    ''' <summary>
    ''' Removes the first field from DLine and returns it in DField; the +1 and +2 offsets assume a
    ''' one-character delimiter.
    ''' </summary>
    Sub Delim_Get_Field(ByRef DLine As String, ByRef DField As String, ByVal Dx As String)
        Dim DQuotex As String
        Dim DLen As Integer

        DQuotex = Chr(34)
        ' A trailing delimiter gets two spaces appended: "a,b," gives "a", "b", then "  " trims to
        ' "", so the final empty field is still produced. With a space delimiter the line is
        ' trimmed instead, so trailing blanks add no fields.
        If InStr(DLine, Dx) > 0 And Len(DLine) > 1 Then
            If Mid(DLine, Len(DLine)) = Dx Then
                If Dx <> " " Then
                    DLine = DLine & "  "
                Else
                    DLine = Trim(DLine)
                End If
            End If
        End If

        ' Quoted field: in "a,b",c the quote-delimiter pair is at 5, so DField is Mid(2,3) = "a,b"
        ' and "c" remains. Doubled quotes inside the field are not unescaped.
        If Mid(DLine, 1, 1) = DQuotex Then
            If (InStr(DLine, DQuotex & Dx) > 0) Then

                If (InStr(DLine, DQuotex & Dx) > 1) Then
                    DField = Mid(DLine, 2, InStr(DLine, DQuotex & Dx) - 2)
                    DLine = Mid(DLine, InStr(DLine, DQuotex & Dx) + 2)
                Else
                    DField = ""
                    DLine = Mid(DLine, InStr(DLine, DQuotex & Dx) + 2)
                End If
            Else
                ' For a quoted last field, the text up to the next quote is kept and anything
                ' after it is dropped; with no closing quote the field is empty.
                If InStr(2, DLine, DQuotex) > 1 Then
                    DField = Mid(DLine, 2, InStr(2, DLine, DQuotex) - 2)
                    DLine = ""
                Else
                    DField = ""
                    DLine = ""
                End If
            End If
        Else
            ' An unquoted last field is trimmed, but unquoted fields ahead of a delimiter keep
            ' their spaces.
            If InStr(DLine, Dx) < 1 Then
                DField = Trim(DLine)
                DLine = ""
            Else

                If InStr(DLine, Dx) > 1 Then
                    DField = Mid(DLine, 1, InStr(DLine, Dx) - 1)
                    DLine = Mid(DLine, InStr(DLine, Dx) + 1)
                Else
                    DField = ""
                    DLine = Mid(DLine, InStr(DLine, Dx) + 1)
                End If
            End If
        End If
    End Sub
    Sub CreateCSV()
        Dim DTHR, DLbla() As String, DLbllimit() As Integer, DLbllimitq(), DCURMX, DCURMX2, DCNT2, DZ, retval, CNTRX, DX, limitx, ci, DMX As Integer
        Dim DCSV, DGet, DKillx, LcSymb, LeadZ As String
        Dim i1, ub, i0 As String
        Dim DLbllimitx As String

        ' Leading zeroes are kept only when this setting is exactly "yes".
        LeadZ = GetFSISetting("LeadingZeroes")
        If STV(1).ListName = "T" Then STV(1).ListName = vbTab

        i0 = Mid(STV(1).SelText, 32)
        DLbllimitx = STV(1).selRef
        ' filex is the input textfile - in list-fixed format


        Call Delim_Lbl(DLbllimitx, ";")
        ' DLbllimitq(n) is the output position of source column n, and 0 drops the column. With
        ' selRef "2;0;1", DMX becomes 2: source 3 is output first, source 1 second, and source 2
        ' is dropped.
        ReDim DLbllimitq(0 To UBound(DLbl))

        For CNTRX = 1 To UBound(DLbl)
            DLbllimitq(CNTRX) = DLbl(CNTRX)
        Next
        ' The header labels are split with the data delimiter, so label n belongs to source column
        ' n.
        Call Delim_Lbl(i0, STV(1).ListName)

        DMX = 0
        For CNTRX = 1 To UBound(DLbllimitq)
            If DLbllimitq(CNTRX) > DMX Then DMX = DLbllimitq(CNTRX)
        Next

        ' DLbla is sized to the highest output position; index 0 is unused.
        ReDim Preserve DLbla(0 To DMX)

        For CNTRX = 1 To UBound(DLbllimitq)
            If DLbllimitq(CNTRX) > 0 Then
                DLbla(DLbllimitq(CNTRX)) = DLbl(CNTRX)
            End If
        Next
        'DCSV - holds the column headings
        DCSV = DLbla(1)
        For CNTRX = 2 To DMX
            DCSV = DCSV & "," & BlankOff(DLbla(CNTRX))
        Next
        'filex the is textfile to be converted
        'CSVFileOutput - the working file - initially held in the inputfiles directory
        'CSVFileOutput_FIN - the final output file - held in FSOutputdirectory
        FileOpen(3, filex, OpenMode.Input, OpenAccess.Default, OpenShare.Default)
        Try
        ' The working file name carries RndVal and sits under InputFiles until the copy at the
        ' end.
        CSVFileOutput = RootDirectory & "\InputFiles\" & CleanFileName("Delimited_" & STV(1).selLabel) & RndVal & ".csv"
        CSVFileOutput_Fin = FSOutput & "\" & CleanFileName("Delimited_" & STV(1).selLabel) & FileExtend & ".csv"
        FileOpen(4, CSVFileOutput, OpenMode.Output)
        PrintLine(4, DCSV)

        DCNT2 = 0
        Do
            DGet = LineInput(3)
            ' Only during the first 20 reads, a line that contains the trimmed 20 characters of
            ' SelText starting at 11 (the File Identifier) is replaced by the next line, then a line
            ' that equals the header text by the one after it.
            If DCNT2 < 20 Then
                DCNT2 = DCNT2 + 1
                If InStr(DGet, Trim(Mid(STV(1).SelText, 11, 20))) > 0 Then DGet = LineInput(3)
                If DGet = Mid(STV(1).SelText, 32) Then
                    DGet = LineInput(3)
                End If
            End If


            Call Delim_Lbl(DGet, STV(1).ListName)

            ' A row whose field count differs from the number of mapping entries is dropped
            ' without notice; blank lines give a count of 0 and are dropped too.
            If UBound(DLbl) = UBound(DLbllimitq) Then

                For CNTRX = 1 To UBound(DLbllimitq)
                    If DLbllimitq(CNTRX) > 0 Then
                        DLbla(DLbllimitq(CNTRX)) = DLbl(CNTRX)
                    End If
                Next
                For CNTRX = 1 To DMX
                    ' With LeadZ "yes", "00123" becomes "'00123", while "0.5", "0,5" and "0" stay
                    ' as they are.
                    If IsDate(DLbla(CNTRX)) = False And _
                            IsNumeric(DLbla(CNTRX)) = True And _
                            Left(DLbla(CNTRX), 1) = "0" And _
                             Mid(DLbla(CNTRX), 2, 1) <> "," And _
                            Mid(DLbla(CNTRX), 2, 1) <> "." And _
                            Trim(DLbla(CNTRX)) <> "0" And _
                             LeadZ = "yes" Then
                        DLbla(CNTRX) = "'" & DLbla(CNTRX)
                    End If
                    ' Embedded quotes are doubled first, and a value that contains a comma or a
                    ' quote is then wrapped in quotes.
                    If InStr(1, DLbla(CNTRX), Chr(34)) > 0 Then
                        DLbla(CNTRX) = Replace(DLbla(CNTRX), Chr(34), Chr(34) & Chr(34))
                    End If
                    If InStr(1, DLbla(CNTRX), ",") > 0 Or InStr(1, DLbla(CNTRX), Chr(34)) > 0 Then
                        DLbla(CNTRX) = Chr(34) & DLbla(CNTRX) & Chr(34)
                    End If
                Next
                DCSV = DLbla(1)
                For CNTRX = 2 To DMX
                    DCSV = DCSV & "," & DLbla(CNTRX)
                Next
                PrintLine(4, DCSV)
            End If
        Loop Until EOF(3) = True
        Finally
        FileClose(4)
        FileClose(3)
        End Try

        ' Copy and delete new (final) output file
        Try
            ' If FileCopy throws, Kill is skipped, so the working file stays in InputFiles.
            Call FileCopy(CSVFileOutput, CSVFileOutput_Fin)
            Kill(CSVFileOutput)
        Catch ex As Exception
            ' The log entry is the routine name, the current time and the exception message,
            ' appended to LogRuntime.
            If GenerateLog = True Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "CreateCSV")
                PrintLine(12, Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Uses the same column mapping and header skipping as CreateCSV, but writes one detail_labels
    ''' block followed by one detail_values block per kept row. It also records each column's
    ''' alignment and maximum width in DAlign and DSize.
    ''' </summary>
    Sub CreateCSV_XML()
        Dim DTHR, DLbla(), DLbldet() As String, DLbllimit() As Integer, DLbllimitq(), DCURMX, DCURMX2, DCNT2, DZ, retval, CNTRX, DX, limitx, ci, DMX As Integer
        Dim DCSV, DGet, DKillx As String
        Dim i1, ub, i0 As String
        Dim DLbllimitx As String

        i0 = Mid(STV(1).SelText, 32)
        DLbllimitx = STV(1).selRef
        If STV(1).ListName = "T" Then STV(1).ListName = vbTab


        Call Delim_Lbl(DLbllimitx, ";")
        ReDim DLbllimitq(0 To UBound(DLbl))
        For CNTRX = 1 To UBound(DLbl)
            DLbllimitq(CNTRX) = DLbl(CNTRX)
        Next
        Call Delim_Lbl(i0, STV(1).ListName)


        DMX = 0
        For CNTRX = 1 To UBound(DLbllimitq)
            If DLbllimitq(CNTRX) > DMX Then DMX = DLbllimitq(CNTRX)
        Next

        ' DLbldet holds the current row's values in output order, while DLbla keeps the labels
        ' used as element names.
        ReDim DLbldet(0 To DMX)
        ReDim DLbla(0 To DMX)
        ReDim DAlign(0 To DMX)
        ReDim DSize(0 To DMX)

        ' Every column starts as right-aligned with width 0; the row loop can only switch a column
        ' to left and widen it.
        For CNTRX = 1 To DMX
            DAlign(CNTRX) = "right"
            DSize(CNTRX) = 0
        Next
        For CNTRX = 1 To UBound(DLbllimitq)
            If DLbllimitq(CNTRX) > 0 Then
                DLbla(DLbllimitq(CNTRX)) = DLbl(CNTRX)
            End If
        Next

        XMLFileOutput = RootDirectory & "\InputFiles\" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & RndVal & ".xml"
        XMLFileOutput_Fin = FSOutput & "\" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & FileExtend & ".xml"
        DataSetOutput_Fin = FSOutput & "\DataSet_" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & FileExtend & ".xml"

        FileOpen(5, XMLFileOutput, OpenMode.Output, OpenAccess.Default, OpenShare.Default)
        Try

        PrintLine(5, "<?xml version=" & Chr(34) & "1.0" & Chr(34) & "?>")
        ' "XMLDTD" adds a DOCTYPE line and "XMLXSL" adds a stylesheet reference under .\XSLT; any
        ' other filetype adds neither.
        If filetype = "XMLDTD" Then
            PrintLine(5, "<!DOCTYPE report SYSTEM " & Chr(34) & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & ".dtd" & Chr(34) & ">")
        End If
        If filetype = "XMLXSL" Then
            PrintLine(5, "<?xml-stylesheet type=" & Chr(34) & "text/xsl" & Chr(34) & " href=" & Chr(34) & ".\XSLT\" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & ".xslt" & Chr(34) & "?>")
        End If
        PrintLine(5, "<report>")

        PrintLine(5, Space(5) & "<subreport>")
        PrintLine(5, Space(10) & "<detail_labels>")
        For CNTRX = 1 To DMX
            ' Label elements are named from BlankOff of the label plus "_Lbl", and their text
            ' passes through CleanChar.
            PrintLine(5, Space(15) & "<" & BlankOff(DLbla(CNTRX)) & "_Lbl>" & CleanChar(DLbla(CNTRX)) & "</" & BlankOff(DLbla(CNTRX)) & "_Lbl>")
        Next
        PrintLine(5, Space(10) & "</detail_labels>")
        DCNT2 = 0
        FileOpen(3, filex, OpenMode.Input, OpenAccess.Default, OpenShare.Default)


        Do
            DGet = LineInput(3)
            ' Same first-20-lines header skip as in CreateCSV.
            If DCNT2 < 20 Then
                DCNT2 = DCNT2 + 1
                If InStr(DGet, Trim(Mid(STV(1).SelText, 11, 20))) > 0 Then DGet = LineInput(3)
                If DGet = Mid(STV(1).SelText, 32) Then
                    DGet = LineInput(3)
                End If
            End If


            Call Delim_Lbl(DGet, STV(1).ListName)

            If UBound(DLbl) = UBound(DLbllimitq) Then
                For CNTRX = 1 To UBound(DLbllimitq)
                    If DLbllimitq(CNTRX) > 0 Then
                        DLbldet(DLbllimitq(CNTRX)) = DLbl(CNTRX)
                    End If
                Next
                For CNTRX = 1 To DMX
                    ' One non-numeric value makes the whole column left-aligned for good; an empty
                    ' value counts as non-numeric, so a single blank cell is enough.
                    If IsNumeric(DLbldet(CNTRX)) = False Then DAlign(CNTRX) = "left"
                    If Len(DLbldet(CNTRX)) > DSize(CNTRX) Then DSize(CNTRX) = Len(DLbldet(CNTRX))
                Next
                PrintLine(5, Space(10) & "<detail_values>")
                For CNTRX = 1 To DMX
                    ' Values are written as they were read: unlike CreateCSV, no apostrophe prefix
                    ' or quote doubling is applied, only CleanChar.
                    PrintLine(5, Space(15) & "<" & BlankOff(DLbla(CNTRX)) & ">" & CleanChar(DLbldet(CNTRX)) & "</" & BlankOff(DLbla(CNTRX)) & ">")
                Next
                PrintLine(5, Space(10) & "</detail_values>")
            End If
        Loop Until EOF(3) = True

        PrintLine(5, Space(5) & "</subreport>")
        PrintLine(5, "</report>")
        Finally
        FileClose(3)
        FileClose(5)
        End Try

        Try
            ' As in CreateCSV, a failed copy leaves the working XML file in place and is logged
            ' only when GenerateLog is set.
            Call FileCopy(XMLFileOutput, XMLFileOutput_Fin)
            Kill(XMLFileOutput)
        Catch ex As Exception
            If GenerateLog = True Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "CreateCSV_XML")
                PrintLine(12, Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
            Throw
        End Try

    End Sub
End Module
