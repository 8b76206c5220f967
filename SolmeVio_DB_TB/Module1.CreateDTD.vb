Imports System.Data       ' Imports the ADO .NET database functions
Imports System.Data.OleDb ' Imports the ADO .NET OleDb Extentions 
Imports System.Math 'Imports the System Math Namespace
Imports Microsoft.Win32

Partial Module Module1

    Public Sub Create_DTD()

        Dim LocProg As String, DetailExist As Boolean, MappingExist As Boolean, FooterExist As Boolean
        Dim HeaderExist As Boolean
        Dim SRec As Short
        Dim TitleRec As SelSt

        'Create Data Structure - DTD

        Try
            HeaderExist = False
            DetailExist = False
            MappingExist = False
            FooterExist = False
            ' First pass: it sets the presence flags, remembers the last Title entry and
            ' overwrites SelText of every header, detail and footer entry with "XXX" in the shared
            ' ST array, so callers see that change.
            For SRec = 1 To UBound(ST)
                If ST(SRec).SelType = "HeaderRef" Or ST(SRec).SelType = "DetailColumn" Or ST(SRec).SelType = "DetailRowRef" Or ST(SRec).SelType = "FooterRef" Then
                    ST(SRec).SelText = "XXX"
                End If
                If ST(SRec).SelType = "Title" Then
                    TitleRec = ST(SRec)
                End If
                If ST(SRec).SelType = "HeaderRef" Then HeaderExist = True
                If ST(SRec).SelType = "DetailColumn" Then DetailExist = True
                If ST(SRec).SelType = "DetailRowRef" Then MappingExist = True : DetailExist = True
                If ST(SRec).SelType = "FooterRef" Then FooterExist = True
            Next

            ' The file name is built from the title's SelText and selLabel, cleaned, with RndVal
            ' appended for the temporary copy; the final name omits RndVal.
            DTDFileOutput = RootDirectory + "\InputFiles\" & CleanFileName(TitleRec.SelText & " " & TitleRec.selLabel) & RndVal & ".dtd"
            DTDFileOutput_Fin = FSOutput + "\" & CleanFileName(TitleRec.SelText & " " & TitleRec.selLabel) & ".dtd"
            FileOpen(15, DTDFileOutput, OpenMode.Output)

            PrintLine(15, "<!ELEMENT report (subreport+)>")
            ' The subreport content model depends on which sections exist. For example, a header
            ' and details with no footer give "(heading?,detail_labels?,detail_values+)".
            Print(15, Space(3) & "<!ELEMENT subreport (")

            If HeaderExist = True Then
                If DetailExist = True Or FooterExist = True Then
                    Print(15, "heading?,")
                Else
                    Print(15, "heading?")
                End If
            End If
            If DetailExist = True Then
                If FooterExist = True Then
                    Print(15, "detail_labels?,detail_values+,footer?")
                Else
                    Print(15, "detail_labels?,detail_values+")
                End If
            ElseIf FooterExist = True Then
                Print(15, "footer?")
            End If
            PrintLine(15, ")>")

            '                       Heading Structure
            If HeaderExist = True Then
                Print(15, Space(6) & "<!ELEMENT heading (")
                LocProg = ""
                ' Each HeaderRef adds a label element and a value element. For example, label
                ' "Region" adds "Region_Lbl,Region,", and the trailing comma is cut off before
                ' ")>".
                For SRec = 1 To UBound(ST)
                    If ST(SRec).SelType = "HeaderRef" Then
                        LocProg = LocProg + BlankOff(ST(SRec).selLabel) + "_Lbl," + BlankOff(ST(SRec).selLabel) + ","
                    End If
                Next
                ' HeaderExist guarantees at least one entry, so LocProg is non-empty and Len - 1
                ' is not negative here.
                PrintLine(15, Mid(LocProg, 1, Len(LocProg) - 1) + ")>")
                For SRec = 1 To UBound(ST)
                    If ST(SRec).SelType = "HeaderRef" Then
                        PrintLine(15, Space(9) & "<!ELEMENT " & BlankOff(ST(SRec).selLabel) + "_Lbl (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " & BlankOff(ST(SRec).selLabel) + "_Lbl id ID #IMPLIED>")
                        PrintLine(15, Space(9) & "<!ELEMENT " & BlankOff(ST(SRec).selLabel) + " (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " & BlankOff(ST(SRec).selLabel) + " id ID #IMPLIED>")
                    End If
                Next
            End If

            'Detail Areas
            If DetailExist = True Then
                Print(15, Space(6) & "<!ELEMENT detail_labels (")
                LocProg = ""
                ' Detail labels take DetailColumn and DetailRowRef entries in their ST order, so
                ' the label and value lists keep the same column sequence.
                For SRec = 1 To UBound(ST)
                    If ST(SRec).SelType = "DetailColumn" Then
                        LocProg = LocProg + BlankOff(ST(SRec).selLabel) & "_Lbl,"
                    End If
                    If ST(SRec).SelType = "DetailRowRef" Then
                        LocProg = LocProg + BlankOff(ST(SRec).selLabel) & "_Lbl,"
                    End If
                Next
                PrintLine(15, Mid(LocProg, 1, Len(LocProg) - 1) + ")>")

                'Detail Columns
                For SRec = 1 To UBound(ST)
                    If ST(SRec).SelType = "DetailColumn" Then
                        PrintLine(15, Space(9) & "<!ELEMENT " + BlankOff(ST(SRec).selLabel) & "_Lbl (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " + BlankOff(ST(SRec).selLabel) & "_Lbl id ID #IMPLIED>")
                    End If
                    'Detail Row
                    If ST(SRec).SelType = "DetailRowRef" Then
                        PrintLine(15, Space(9) & "<!ELEMENT " + BlankOff(ST(SRec).selLabel) & "_Lbl (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " + BlankOff(ST(SRec).selLabel) & "_Lbl id ID #IMPLIED>")
                    End If
                Next

                Print(15, Space(6) & "<!ELEMENT detail_values (")
                LocProg = ""
                For SRec = 1 To UBound(ST)
                    If ST(SRec).SelType = "DetailColumn" Then
                        LocProg = LocProg + BlankOff(ST(SRec).selLabel) + ","
                    End If
                    If ST(SRec).SelType = "DetailRowRef" Then
                        LocProg = LocProg + BlankOff(ST(SRec).selLabel) + ","
                    End If
                Next
                PrintLine(15, Mid(LocProg, 1, Len(LocProg) - 1) + ")>")
                For SRec = 1 To UBound(ST)
                    If ST(SRec).SelType = "DetailColumn" Then
                        PrintLine(15, Space(9) & "<!ELEMENT " + BlankOff(ST(SRec).selLabel) & " (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " + BlankOff(ST(SRec).selLabel) & " id ID #IMPLIED>")
                    End If
                    'Detail Row
                    If ST(SRec).SelType = "DetailRowRef" Then
                        PrintLine(15, Space(9) & "<!ELEMENT " + BlankOff(ST(SRec).selLabel) & " (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " + BlankOff(ST(SRec).selLabel) & " id ID #IMPLIED>")
                    End If
                Next
            End If

            'Footer Structure
            If FooterExist = True Then
                Print(15, Space(6) & "<!ELEMENT footer (")
                LocProg = ""
                For SRec = 1 To UBound(ST)
                    If ST(SRec).SelType = "FooterRef" Then
                        LocProg = LocProg + BlankOff(ST(SRec).selLabel) & "_Lbl," + BlankOff(ST(SRec).selLabel) + ","
                    End If
                Next
                PrintLine(15, Mid(LocProg, 1, Len(LocProg) - 1) + ")>")
                For SRec = 1 To UBound(ST)
                    If ST(SRec).SelType = "FooterRef" Then
                        PrintLine(15, Space(9) & "<!ELEMENT " & BlankOff(ST(SRec).selLabel) & "_Lbl (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " & BlankOff(ST(SRec).selLabel) & "_Lbl id ID #IMPLIED>")
                        PrintLine(15, Space(9) & "<!ELEMENT " & BlankOff(ST(SRec).selLabel) & " (#PCDATA)>")
                        PrintLine(15, Space(9) & "<!ATTLIST " & BlankOff(ST(SRec).selLabel) & " id ID #IMPLIED>")
                    End If
                Next
            End If

            FileClose(15)


        Catch ex As Exception

            ' The log file is opened in append mode and closed again for each entry, so earlier
            ' entries are kept.
            If GenerateLog = True Then

                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Create DTD 1 - " & Now)
                PrintLine(12, ex.Message)
                FileClose(12)

            End If

        End Try

        ' This runs even if writing failed above, and any copy or delete error is logged under its
        ' own caption, "Create DTD 2".
        Try

            FileCopy(DTDFileOutput, DTDFileOutput_Fin)

            Kill(DTDFileOutput)

        Catch ex As Exception

            If GenerateLog = True Then

                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Create DTD 2 - " & Now)
                PrintLine(12, ex.Message)
                FileClose(12)

            End If

        End Try


    End Sub

    Public Sub CreateListOfValues(ByRef ListNamex As String)

        Dim dsRow_LOV As DataRow
        Dim ds_LOV As DataTable
        Dim ds_temp_LOV As DataTable

        ' The shared ds must already exist. ReadXml and the table lookups sit outside the Try, so
        ' their failures reach the caller rather than the log.
        ds.ReadXml(XML_ListOfValues)

        ds_temp_LOV = ds_temp.Tables("Tmp_LV")
        ds_LOV = ds.Tables("ListOfValues")

        dsRow_LOV = ds_LOV.NewRow

        ReDim ListOfValues(0)

        Try

            ' Column 0 holds the list name and column 1 the value. Every row whose name equals
            ' ListNamex adds its value, growing the array one slot at a time.
            For Each dsRow_LOV In ds_LOV.Rows
                If dsRow_LOV(0) = ListNamex Then
                    ReDim Preserve ListOfValues(UBound(ListOfValues) + 1)
                    ListOfValues(UBound(ListOfValues)) = dsRow_LOV(1)

                End If
            Next

        Catch ex As Exception

            If GenerateLog = True Then

                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Create List of Values - " & Now)
                PrintLine(12, ex.Message)
                FileClose(12)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Keeps spaces, digits and ASCII letters and turns any other character into "_", so the length
    ''' is unchanged. For example, "Sales/Q1 (East)" becomes "Sales_Q1 _East_".
    ''' </summary>
    Public Function CleanFileName(ByVal TextfileN As String)
        Dim CleanFileNamex As String
        Dim Jx As Integer

        CleanFileNamex = ""
        For Jx = 1 To Len(TextfileN)
            If InStr(" 0123456789qwertyuiopasdfghjklzxcvbnmQWERTYUIOPASDFGHJKLZXCVBNM", Mid(TextfileN, Jx, 1)) = 0 Then
                CleanFileNamex = CleanFileNamex + "_"
            Else
                CleanFileNamex = CleanFileNamex + Mid(TextfileN, Jx, 1)
            End If
        Next
        Return CleanFileNamex
    End Function

    Public Function ArrayRowStatus(ByRef StartRowx As Short, ByRef StopRowx As Short, ByRef MainStatus As String) As Boolean
        Dim ArrayRowStatusx As Boolean
        Dim RowStatus As Short

        'This function checks a row is made out only of cells that either are empty or have the same status
        'Empty rows do not change the outcome of the test
        ArrayRowStatusx = True
        ' If StartRowx is greater than StopRowx, the loop does not run and the result is True.
        For RowStatus = StartRowx To StopRowx
            ' For example, with MainStatus "Done", the statuses "Done", "" and "Blank Row" give
            ' True, while a single "Open" makes the result False.
            If Pro(1, RowStatus) <> "" And Pro(1, RowStatus) <> MainStatus And Pro(1, RowStatus) <> "Blank Row" Then
                ArrayRowStatusx = False
            End If
        Next
        Return ArrayRowStatusx
    End Function

    Public Function BlankOff(ByRef LblString As String) As String
        'Remove blanks and special Charaters from label
        Dim NewLbl As String
        Dim Jx As Short

        NewLbl = ""
        ' LblString is ByRef, so the caller's variable is trimmed as well.
        LblString = Trim(LblString)
        ' XML names may not start with a digit, so such labels get an "XX_" prefix. InStr returns
        ' 1 for an empty search string, so an empty or all-blank label yields just "XX_".
        If InStr(1, "0123456789", Mid(LblString, 1, 1)) > 0 Then
            NewLbl += "XX_"
        End If
        If Len(LblString) >= 1 Then

            For Jx = 1 To Len(LblString)
                ' For example, "2nd Qtr %" becomes "XX_2nd_Qtr__": the spaces and the percent sign
                ' each become an underscore.
                If Mid(LblString, Jx, 1) = " " Or InStr(1, "0123456789qwertyuiopasdfghjklzxcvbnmQWERTYUIOPASDFGHJKLZXCVBNM", Mid(LblString, Jx, 1)) = 0 Then
                    NewLbl += "_"
                Else
                    NewLbl += Mid(LblString, Jx, 1)
                End If
            Next
        End If
        Return NewLbl
    End Function

    Public Function CleanChar(ByRef LblString As String) As String
        'Remove Special Charaters
        Dim NewLbl As String
        Dim NewString As String
        Dim Jx As Short

        NewLbl = ""
        ' LblString is ByRef here too, so the caller's text is trimmed.
        LblString = Trim(LblString)
        If Len(LblString) >= 1 Then

            For Jx = 1 To Len(LblString)
                NewString = Mid(LblString, Jx, 1)
                ' It escapes the XML markup characters one at a time. For example, Cost's <"A&B">
                ' becomes "Cost s &lt;&quot;A&amp;B&quot;&gt;".
                If Mid(LblString, Jx, 1) = "&" Then NewString = "&amp;"
                If Mid(LblString, Jx, 1) = ">" Then NewString = "&gt;"
                If Mid(LblString, Jx, 1) = "<" Then NewString = "&lt;"
                If Mid(LblString, Jx, 1) = Chr(34) Then NewString = "&quot;"

                ' An apostrophe is replaced by a space rather than an entity.
                If Mid(LblString, Jx, 1) = "'" Then NewString = " "
                NewLbl += NewString
            Next
        End If
        Return NewLbl
    End Function

End Module
