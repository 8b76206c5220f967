Imports System.Data.OleDb
Imports System.Xml
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared


Partial Module Module1

    ''' <summary>
    ''' Splits the whole line into DLbl, with fields from index 1 and index 0 left empty, so
    ''' UBound(DLbl) equals the field count. DLinex is ByRef and ends as an empty string, so the
    ''' caller's copy is consumed. For "a,b" with "," DLbl becomes ("", "a", "b"); an empty line
    ''' leaves UBound 0.
    ''' </summary>
    Public Sub Delim_Lbl(ByRef DLinex As String, ByVal Delimiter As String)
        Dim DField As String
        ReDim DLbl(0)
        Do While DLinex <> ""
            Call Delim_Get_Field(DLinex, DField, Delimiter)
            ReDim Preserve DLbl(UBound(DLbl) + 1)
            DLbl(UBound(DLbl)) = DField
        Loop

    End Sub

    ''' <summary>
    ''' Splits the line the same way as Delim_Lbl but into DDet, so DLbl is left untouched.
    ''' </summary>
    Public Sub Delim_Det(ByRef DLinex As String, ByVal Delimiter As String)
        Dim DField As String
        ReDim DDet(0)
        Do While DLinex <> ""
            Call Delim_Get_Field(DLinex, DField, Delimiter)
            ReDim Preserve DDet(UBound(DDet) + 1)
            DDet(UBound(DDet)) = DField
        Loop

    End Sub

    ''' <summary>
    ''' Cuts the first field off DLine into DField and leaves the rest in DLine; the loops in
    ''' Delim_Lbl and Delim_Det rely on DLine shrinking on every call until it is empty.
    ''' </summary>
    Public Sub Delim_Get_Field(ByRef DLine As String, ByRef DField As String, ByVal Dx As String)
        Dim TQ As String
        TQ = Chr(34)
        ' A trailing delimiter is padded with two spaces so the final empty field is still
        ' produced: "a,b," yields a, b and then an empty field from the trimmed spaces. With a
        ' space delimiter the line is trimmed instead, so trailing blanks add no field.
        If InStr(DLine, Dx) > 0 And Len(DLine) > 1 Then
            If Mid(DLine, Len(DLine)) = Dx Then
                If Dx <> " " Then
                    DLine = DLine + "  "
                Else
                    DLine = Trim(DLine)

                End If
            End If
        End If
        ' A quoted field ends at a quote followed by the delimiter, so delimiters inside the
        ' quotes are kept: "x,y" followed by ,z gives x,y and leaves z. Without a quote followed
        ' by the delimiter, the text up to the next quote is the field and the rest of the line is
        ' dropped.
        If Mid(DLine, 1, 1) = TQ Then
            If InStr(DLine, TQ & Dx) > 0 Then
                If InStr(DLine, TQ & Dx) > 1 Then
                    DField = Mid(DLine, 2, (InStr(DLine, TQ & Dx)) - 2)
                    DLine = Mid(DLine, (InStr(DLine, TQ & Dx)) + 2)
                Else
                    DField = ""
                    DLine = Mid(DLine, (InStr(DLine, TQ & Dx)) + 2)
                End If
            Else
                If InStr(2, DLine, TQ) > 1 Then
                    DField = Mid(DLine, 2, (InStr(2, DLine, TQ)) - 2)
                    DLine = ""
                Else
                    DField = ""
                    DLine = ""
                End If
            End If
        Else
            ' For an unquoted field the value is the text before the first delimiter, or empty
            ' when the line starts with it; exactly one delimiter character is skipped.
            If InStr(DLine, Dx) >= 1 Then
                If InStr(DLine, Dx) > 1 Then
                    DField = Mid(DLine, 1, (InStr(DLine, Dx) - 1))
                    DLine = Mid(DLine, (InStr(DLine, Dx) + 1))
                Else
                    DField = ""
                    DLine = Mid(DLine, (InStr(DLine, Dx) + 1))
                End If
            Else
                ' Only the last unquoted field is trimmed; earlier ones keep their spaces.
                DField = Trim(DLine)
                DLine = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes one CSV line per matching data row, reordering and dropping columns by the positions
    ''' in selRef, then copies the result from the InputFiles work folder to FSOutput.
    ''' </summary>
    Public Sub CreateCSV()
        Dim LblPos() As Integer
        Dim CLbl() As String
        Dim MaxL As Integer
        Dim DBQ As String
        Dim DCurLine As String
        Dim DOutLine As String
        Dim I As Integer
        Dim IChk As Integer

        Dim DCON As String
        Dim tempk As Integer

        ' Leading zeroes are protected only when this setting is exactly yes.
        DCON = GetFSISetting("LeadingZeroes")

        ' Replaces the T code with a real tab in STV(1) itself, so any later call sees the tab.
        If STV(1).ListName = "T" Then
            STV(1).ListName = Chr(9)
        End If

        Dim TQ As String

        TQ = Chr(34)

        DBQ = Mid(STV(1).SelText, 32)

        Dim DBQ_Sub As String
        DBQ_Sub = STV(1).selRef

        ' DLbl is reused by every split, so the positions are copied into LblPos before the label
        ' line overwrites it. For selRef "2;0;1" LblPos holds 2, 0, 1 from index 1: source field 1
        ' goes to column 2, field 3 goes to column 1 and field 2 is dropped.
        Call Delim_Lbl(DBQ_Sub, ";")

        ReDim LblPos(UBound(DLbl))

        For tempk = 1 To UBound(DLbl)
            LblPos(tempk) = CInt(DLbl(tempk))
        Next

        Call Delim_Lbl(DBQ, STV(1).ListName)

        MaxL = 0

        For I = 1 To UBound(LblPos)
            If LblPos(I) > MaxL Then
                MaxL = LblPos(I)
            End If
        Next I

        ' MaxL is the highest target position, 2 in that example; a target position that no source
        ' field maps to stays Nothing.
        ReDim Preserve CLbl(MaxL)

        For I = 1 To UBound(LblPos)
            If LblPos(I) > 0 Then
                CLbl(LblPos(I)) = DLbl(I)
            End If
        Next I

        ' The header joins target columns 1 to MaxL with commas; only columns 2 onward pass
        ' through BlankOff.
        DOutLine = CLbl(1)

        For I = 2 To MaxL
            DOutLine = DOutLine & "," & BlankOff((CLbl(I)))
        Next I

        FileOpen(3, filex, OpenMode.Input)
        Try
        ' Rows go to a work file named with RndVal, which is later copied to the final name
        ' carrying FileExtend.
        CSVFileOutput = CStr(RootDirectory & "\InputFiles\" & CleanFileName("Delimited_" & STV(1).selLabel) & RndVal & ".csv")
        CSVFileOutput_Fin = CStr(FSOutput & "\" & CleanFileName("Delimited_" & STV(1).selLabel) & FileExtend & ".csv")
        FileOpen(4, CSVFileOutput, OpenMode.Output)
        PrintLine(4, DOutLine)
        IChk = 0

        Do
            DCurLine = LineInput(3)

            ' check if line is first line of report
            If IChk < 20 Then
                IChk = IChk + 1
                If InStr(DCurLine, Trim(Mid(STV(1).SelText, 11, 20))) > 0 Then
                    DCurLine = LineInput(3)
                End If
                If DCurLine = Mid(STV(1).SelText, 32) Then
                    DCurLine = LineInput(3)
                End If

            End If

            Call Delim_Lbl(DCurLine, STV(1).ListName)

            ' A row is written only when its field count equals the number of positions in selRef;
            ' rows of any other shape are skipped entirely.
            If UBound(DLbl) = UBound(LblPos) Then
                For I = 1 To UBound(LblPos)
                    If LblPos(I) > 0 Then
                        CLbl(LblPos(I)) = DLbl(I)
                    End If
                Next I

                For I = 1 To MaxL
                    ' With LeadingZeroes set to yes, a numeric, non-date value starting with 0
                    ' gets an apostrophe prefix: 00123 becomes '00123, while 0, 0.5 and 0,5 are
                    ' left unchanged.
                    If IsDate(CLbl(I)) = False And IsNumeric(CLbl(I)) = True And Left(CLbl(I), 1) = "0" And Mid(CLbl(I), 2, 1) <> "," And Mid(CLbl(I), 2, 1) <> "." And Trim(CLbl(I)) <> "0" And DCON = "yes" Then
                        CLbl(I) = "'" & CLbl(I)
                    End If

                    ' Values containing a comma are wrapped in double quotes so the comma is not
                    ' read as a separator.
                    If InStr(1, CLbl(I), ",") > 0 Then
                        CLbl(I) = TQ & If(STV(1).ListName = ",", CLbl(I), Replace(CLbl(I), TQ, TQ & TQ)) & TQ
                    End If

                Next I

                DOutLine = CLbl(1)

                For I = 2 To MaxL
                    DOutLine = DOutLine & "," & CLbl(I)
                Next I
                PrintLine(4, DOutLine)
            End If
        Loop Until EOF(3)

        Finally
        FileClose(4)
        FileClose(3)
        End Try

        ' The work file is deleted only after a successful copy. If the copy fails, the file stays
        ' in the work folder, and when GenerateLog is set the method name, time and error message
        ' are appended to LogRuntime, and the error is passed on to the caller.
        Try
            FileCopy(CSVFileOutput, CSVFileOutput_Fin)
            Kill(CSVFileOutput)

        Catch EX As Exception

            If GenerateLog = True Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.Write)
                PrintLine(12, "CreateCSV")
                PrintLine(12, Now)
                PrintLine(12, EX.Message)
                FileClose(12)
            End If
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Builds an XML report with one block of label elements, then one detail_values block per
    ''' matching row, and records each column's alignment and widest value in DAlign and DSize.
    ''' </summary>
    Public Sub CreateCSV_XML()
        Dim LblPos() As Integer
        Dim CData(), CBlank() As String
        Dim MaxL As Integer
        Dim DBQ As String
        Dim DCurLine As String
        Dim I As Integer
        Dim IChk As Integer
        Dim XSLTPath As String
        Dim TQ As String

        TQ = Chr(34)

        ' check for xslt path
        XSLTPath = GetFSISetting("XSLT_Path")
        ' An empty XSLT_Path setting falls back to the XSLT folder under XMLOutput in
        ' RootDirectory.
        If XSLTPath = "" Then
            XSLTPath = RootDirectory & "\XMLOutput\XSLT"
        End If
        Dim DBQ_Sub As String

        DBQ = Mid(STV(1).SelText, 32)
        DBQ_Sub = STV(1).selRef

        If STV(1).ListName = "T" Then
            STV(1).ListName = Chr(9)
        End If

        Call Delim_Lbl(DBQ_Sub, ";")

        ReDim LblPos(UBound(DLbl))

        For I = 1 To UBound(DLbl)
            LblPos(I) = CInt(DLbl(I))
        Next

        Call Delim_Lbl(DBQ, STV(1).ListName)

        MaxL = 0

        For I = 1 To UBound(LblPos)
            If LblPos(I) > MaxL Then
                MaxL = LblPos(I)
            End If
        Next I

        ' These arrays run from 0 to MaxL with index 0 unused; every column starts as
        ' right-aligned with a width of 0.
        ReDim CData(MaxL), CBlank(MaxL), DAlign(MaxL), DSize(MaxL)

        For I = 1 To MaxL
            DAlign(I) = "right"
            DSize(I) = 0
        Next


        For I = 1 To UBound(LblPos)
            If LblPos(I) > 0 Then
                CBlank(LblPos(I)) = DLbl(I)
            End If
        Next I

        XMLFileOutput = RootDirectory & "\InputFiles\" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & RndVal & ".xml"
        XMLFileOutput_Fin = FSOutput & "\" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & FileExtend & ".xml"
        DataSetOutput_Fin = FSOutput & "\" & "DataSet_" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & FileExtend & ".xml"

        FileOpen(5, XMLFileOutput, OpenMode.Output)
        Try
        PrintLine(5, "<?xml version=" & TQ & "1.0" & TQ & "?>")
        ' A filetype of XMLDTD adds a DOCTYPE naming a .dtd after the report, and XMLXSL adds a
        ' stylesheet reference under XSLTPath; any other value adds neither.
        If filetype = "XMLDTD" Then
            PrintLine(5, "<!DOCTYPE report " & "SYSTEM " & TQ & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & ".dtd" & TQ & ">")
        End If
        If filetype = "XMLXSL" Then
            PrintLine(5, "<?xml-stylesheet type=" & TQ & "text/xsl" & TQ & " href=" & TQ & XSLTPath & "\" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & ".xslt" & TQ & "?>")
        End If

        PrintLine(5, "<report>")
        PrintLine(5, Space(5) & "<subreport>")

        PrintLine(5, Space(10) & "<detail_labels>")

        For I = 1 To MaxL
            ' Each label passed through BlankOff becomes an element name, and the _Lbl suffix
            ' keeps label elements apart from the value elements of the same column. CleanChar is
            ' applied to the label when it is written as element text.
            PrintLine(5, Space(15) & "<" & BlankOff(CBlank(I)) & "_Lbl" & ">" & CleanChar(CBlank(I)) & "</" & BlankOff(CBlank(I)) & "_Lbl" & ">")

        Next

        PrintLine(5, Space(10) & "</detail_labels>")
        IChk = 0
        ' Uses file number 3 as CreateCSV does, so neither method can run while the other holds
        ' that number open.
        FileOpen(3, filex, OpenMode.Input)
        Do
            DCurLine = LineInput(3)

            ' check if line is first line of report
            If IChk < 20 Then
                IChk = IChk + 1
                If InStr(DCurLine, Trim(Mid(STV(1).SelText, 11, 20))) > 0 Then
                    DCurLine = LineInput(3)
                End If
                If DCurLine = Mid(STV(1).SelText, 32) Then
                    DCurLine = LineInput(3)
                End If

            End If

            Call Delim_Lbl(DCurLine, STV(1).ListName)

            If UBound(DLbl) = UBound(LblPos) Then
                For I = 1 To UBound(LblPos)
                    If LblPos(I) > 0 Then
                        CData(LblPos(I)) = DLbl(I)
                    End If
                Next I

                ' A column turns left-aligned for good once any row has a non-numeric value in it,
                ' and DSize keeps the longest length seen: values 12, 7 and abc give left and 3.
                For I = 1 To MaxL
                    If IsNumeric(CData(I)) = False Then
                        DAlign(I) = "left"
                    End If

                    If (Len(CData(I)) > DSize(I)) Then
                        DSize(I) = Len(CData(I))
                    End If
                Next

                PrintLine(5, Space(10) & "<detail_values>")
                For I = 1 To MaxL
                    ' Values are written in target-column order, using the same element names as
                    ' the labels without the _Lbl suffix.
                    PrintLine(5, Space(15) & "<" & BlankOff(CBlank(I)) & ">" & CleanChar(CData(I)) & "</" & BlankOff(CBlank(I)) & ">")
                Next I
                PrintLine(5, Space(10) & "</detail_values>")

            End If
        Loop Until EOF(3)

        PrintLine(5, Space(5) & "</subreport>")
        PrintLine(5, "</report>")
        Finally
        FileClose(3)
        FileClose(5)
        End Try


        ' The copy and cleanup work as in CreateCSV; a failed copy leaves the work XML in place
        ' and is logged under CreateCSV_XML.
        Try
            FileCopy(XMLFileOutput, XMLFileOutput_Fin)
            Kill(XMLFileOutput)

        Catch EX As Exception

            If GenerateLog = True Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.Write)
                PrintLine(12, "CreateCSV_XML")
                PrintLine(12, Now)
                PrintLine(12, EX.Message)
                FileClose(12)
            End If
            Throw
        End Try

    End Sub

End Module
