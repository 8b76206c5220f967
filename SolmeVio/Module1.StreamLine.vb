Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Xml
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Math

Partial Module Module1

    ''' <summary>
    ''' Builds a DTD with one element per selected field, in a labels form (suffix _Lbl) and a
    ''' values form, each with an optional ID attribute, and publishes it to FSOutput.
    ''' </summary>
    Public Sub CreateCSV_DTD()
        Dim FilesInString As String
        Dim FldStructureInt() As Integer
        Dim FldArray(), SEle1(), SelF, DTDFileOutput As String
        Dim i As Short
        ' The field labels start at character 32 of SelText, and selRef holds their output
        ' positions separated by semicolons.
        Dim SelTex2 As String = Mid(STV(1).SelText, 32)
        Dim SelectedCriteria As String = STV(1).selRef
        ' The replacement tab is stored back into STV(1), so later readers of ListName see the tab
        ' too.
        If STV(1).ListName = "T" Then STV(1).ListName = vbTab
        Delim_Lbl(SelectedCriteria, ";")
        ReDim FldStructureInt(UBound(DLbl, 1))

        For i = 1 To UBound(DLbl, 1)
            FldStructureInt(i) = CInt(DLbl(i))
        Next
        ' After this call DLbl holds the labels, so DLbl(i) lines up with position
        ' FldStructureInt(i).
        Delim_Lbl(SelTex2, STV(1).ListName)

        Dim ArraySize As Integer = 0

        ' The highest position sets the array size, and labels with position 0 or less are left
        ' out.
        For i = 1 To UBound(FldStructureInt, 1)
            If FldStructureInt(i) > ArraySize Then ArraySize = FldStructureInt(i)
        Next i

        ReDim SEle1(ArraySize), FldArray(ArraySize)
        ' For example, selRef "2;0;1" with labels A,B,C gives FldArray(1)=C and FldArray(2)=A, and
        ' B is dropped.
        For i = 1 To UBound(FldStructureInt, 1)
            If FldStructureInt(i) > 0 Then FldArray(FldStructureInt(i)) = DLbl(i)
        Next i

        'Prepare the DTD file
        SelF = RootDirectory & "\InputFiles\" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & RndVal & ".dtd"
        DTDFileOutput_Fin = FSOutput & "\" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & ".dtd"

        ' The DTD is first written to a temporary file under RootDirectory, whose name also ends
        ' in RndVal, using file number 13.
        FileOpen(13, SelF, OpenMode.Output)
        Try
        PrintLine(13, "<!ELEMENT report (subreport+)>")
        PrintLine(13, Space(3) & "<!ELEMENT subreport (detail_labels?,detail_values+)>")
        Print(13, Space(6) & "<!ELEMENT detail_labels (")
        FilesInString = ""
        For i = 1 To UBound(FldArray, 1)
            FilesInString = FilesInString & BlankOff(FldArray(i)) & "_Lbl" & ","
        Next i
        ' Cuts off the trailing comma before closing the content model.
        PrintLine(13, Mid(FilesInString, 1, Len(FilesInString) - 1) & ")>")

        For i = 1 To UBound(FldArray, 1)
            PrintLine(13, Space(9) & "<!ELEMENT " & BlankOff(FldArray(i)) & "_Lbl (#PCDATA)>")
            PrintLine(13, Space(9) & "<!ATTLIST " & BlankOff(FldArray(i)) & "_Lbl id ID #IMPLIED>")
        Next
        Print(13, Space(6) & "<!ELEMENT detail_values (")
        FilesInString = ""
        For i = 1 To UBound(FldArray, 1)
            FilesInString = FilesInString & BlankOff(FldArray(i)) & ","
        Next i
        PrintLine(13, Mid(FilesInString, 1, Len(FilesInString) - 1) & ")>")
        For i = 1 To UBound(FldArray, 1)
            PrintLine(13, Space(9) & "<!ELEMENT " & BlankOff(FldArray(i)) & " (#PCDATA)>")
            PrintLine(13, Space(9) & "<!ATTLIST " & BlankOff(FldArray(i)) & " id ID #IMPLIED>")
        Next

        Finally
            FileClose(13)
        End Try

        Try
            ' Only the copy to FSOutput and the deletion of the temporary file are inside the Try,
            ' so only their failures are logged.
            FileCopy(SelF, DTDFileOutput_Fin)
            Kill(SelF)

        Catch ex As Exception
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "CreateCSV_DTD")
                PrintLine(12, Now())
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        End Try

    End Sub

    Public Function GetXML(ByRef TextStr As String) As String
        Dim IPos, LastPos As Short
        GetXML = ""

        ' The result runs from after the first ">" up to just before the "<" of the last "/": for
        ' "<a>xyz</a>", IPos=3 and LastPos=8, so the length is 3 and the result is "xyz".
        IPos = InStr(1, TextStr, ">")
        LastPos = InStrRev(TextStr, "/")
        If IPos > 0 And LastPos > 0 Then
            If LastPos - IPos > 0 Then GetXML = Mid(TextStr, IPos + 1, LastPos - IPos - 2)
        End If
        Exit Function
    End Function

    Public Function Decript(ByVal ValueIn As String) As String
        Dim i, lenght As Integer
        Dim StrT As String
        Try

            Decript = "Conection file is corupted"
            ' The input must be longer than 18 characters, otherwise the "corupted" text set above
            ' is returned.
            If Len(ValueIn) <= 18 Then Exit Function

            ' Drops 9 characters from each end.
            ValueIn = Mid(ValueIn, 10, Len(ValueIn) - 18)
            lenght = Len(ValueIn)
            ' The middle part must split into 3-digit groups; a failed CInt in the loop also
            ' leaves the "corupted" text.
            If Int(lenght / 3) * 3 <> lenght Then Exit Function
            For i = 0 To lenght / 3 - 1
                ' Each group is halved, then the group count and 100 are subtracted to give the
                ' character code: with 2 groups, 470 gives 235-2-100=133.
                StrT = StrT & Chr((CInt(Mid(ValueIn, i * 3 + 1, 3)) / 2) - (lenght / 3) - 100)
            Next
            Decript = StrT
        Catch ex As Exception
        End Try

    End Function

    Public Sub StreamLine(ByVal File_In As String, ByVal SettingsSet As String)
        Dim ds As New System.Data.DataSet("FS_Streamline")
        Dim FileOut, Str_In, Str_Out As String
        Dim CallDll As Object
        Dim ErrorNumber As Integer
        Dim Sect As String
        Dim cmstr As String
        Try
            FileOut = File_In & CStr(111)
            ds.ReadXml(RootDirectory & ".\SetFiles\FS_Streamline.xml")

            Dim myTable As System.Data.DataTable = ds.Tables("Line")
            Dim drRow As System.Data.DataRow = myTable.NewRow

            For Each drRow In myTable.Rows
                ' Every settings row whose first column matches rewrites the file again, working
                ' on the previous row's output, and Sect carries over between rows.
                If drRow(0) = SettingsSet Then
                    FileOpen(1, File_In, OpenMode.Input)
                    FileOpen(2, FileOut, OpenMode.Output)
                    While Not EOF(1)
                        Str_In = LineInput(1)

                        ' Padding lets Mid positions beyond the end of the line compare against
                        ' spaces instead of a shorter string.
                        Str_Out = Str_In & Space(300)
                        ' Sect keeps the last section read, so it applies to every later line
                        ' until another header line matches.
                        If Mid(Str_Out, drRow(1), CInt(drRow(2))) = drRow(3) Then Sect = Mid(Str_Out, drRow(4), drRow(5))
                        If Mid(Str_Out, drRow(6), drRow(7)) = drRow(8) Then
                            cmstr = Mid(Str_Out, drRow(6), drRow(7))
                            ' Sect is appended starting at column drRow(9)+1: a 30-character line
                            ' with drRow(9)=40 gets 10 spaces before it.
                            If drRow(9) - Len(Str_In) >= 0 Then
                                Str_In = Str_In & Space(drRow(9) - Len(Str_In)) & Sect
                            End If
                        End If
                        PrintLine(2, Str_In)
                    End While
                    FileClose(2)
                    FileClose(1)

                    ' The rewritten copy, File_In with "111" appended, replaces the input and is
                    ' then deleted.
                    FileCopy(FileOut, File_In)

                    Kill(FileOut)
                End If
            Next
            ds.Clear()
        Catch ex As Exception
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "StreamLine")
                PrintLine(12, Now())
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        Finally
            FileClose(2)
            FileClose(1)
        End Try
    End Sub

End Module
