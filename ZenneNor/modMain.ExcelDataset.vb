Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO
Imports Microsoft.Win32
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Partial Module modMain

    ''' <summary>
    ''' One entry of the report layout held in ST. SelType decides how the routines below treat the
    ''' entry: the last "Title" entry names the CSV file, "FooterPivot" and "ColumnsLabels" text
    ''' marks where blank lines are inserted, and selLabel (with blanks removed) is matched against
    ''' dataset column names.
    ''' </summary>
    Public Structure SelSt
        Dim SelType As String  'Type: Title/ColumnsLabels/Detail/FooterPivot/FooterLiteral/ReportFooter
        Dim SelText As String  'Literal 
        Dim SelCol As Short    'Starting Column
        Dim SelLen As Short    'Field Length
        Dim SelRow As Short    'Starting Row
        Dim ListName As String 'Recordset Field Name
        Dim selRef As String   'Kardex Field Reference
        Dim RefRows As Short   'Kardex Reference Row Value
        Dim selLabel As String 'Field Definition
        Dim NbrChar As Short
        ''' <summary>
        ''' Index into Headerlayout in Create_Excel_Dataset, so it gives the CSV position of this
        ''' field; only values from 1 to the total data column count are printed.
        ''' </summary>
        Dim OrdNbr As Long
    End Structure

    ''' <summary>
    ''' Detects the installed edition from Res_FSI.xml and, for FSIClient only, loads the
    ''' registration codes for this machine. Both parts swallow errors, so a missing or malformed
    ''' file leaves the globals unchanged.
    ''' </summary>
    Public Sub FSI_Version()
        Dim ADSet As New DataSet
        Dim ADSet_Crys As New DataSet
        Dim ValFSI As String
        Try
            ValFSI = RootDirectory + "\SetFiles\Res_FSI.xml"
            ADSet.ReadXml(ValFSI)
            Dim ADTable As DataTable = ADSet.Tables("Set_Row")
            Dim ADRow As DataRow = ADTable.NewRow
            For Each ADRow In ADTable.Rows
                ' Only the "Val_100" row counts, and the last character of its third column
                ' chooses the edition. If several rows match, the last one wins.
                If ADRow.Item(0) = "Val_100" Then
                    If Microsoft.VisualBasic.Right(ADRow.Item(2), 1) = "C" Then
                        VersionFSI = "FSIClient"
                    End If
                    If Microsoft.VisualBasic.Right(ADRow.Item(2), 1) = "D" Then
                        VersionFSI = "StdClient"
                    End If
                    If Microsoft.VisualBasic.Right(ADRow.Item(2), 1) = "E" Then
                        VersionFSI = "Server"
                    End If
                End If
            Next
        Catch Exb As Exception  ' Manage Error.
        End Try
        Try
            ' The registration lookup runs only after the edition check above, so FSI_Version must
            ' complete its first Try before this point means anything.
            If VersionFSI = "FSIClient" Then
                Dim DirCrys As String
                DirCrys = GetFSISetting("Crystal_Folder")
                ' With no Crystal_Folder setting there is nothing to search, so the registration
                ' globals keep their previous values.
                If DirCrys = "" Then
                    Exit Try
                End If

                Dim FinfoFS As New System.IO.FileInfo("ffff")
                Dim FCheckFS As String
                FCheckFS = DirCrys + "\Settings\UsersSetup.xml"
                FinfoFS = New System.IO.FileInfo(FCheckFS)
                If FinfoFS.Exists = True Then
                    Dim MName As String
                    Dim a1, a2, a3 As String
                    Dim hh As String
                    ADSet_Crys.ReadXml(FCheckFS)
                    Dim ADTable_Crys As DataTable = ADSet_Crys.Tables("Set_Fields")
                    Dim ADRow_Crys As DataRow = ADTable_Crys.NewRow
                    MName = System.Environment.MachineName.ToString
                    ' Takes the last three characters of the machine name. A name shorter than
                    ' three characters makes Mid fail, and the empty Catch then skips the lookup.
                    a1 = Mid(MName, Len(MName), 1)
                    a2 = Mid(MName, Len(MName) - 1, 1)
                    a3 = Mid(MName, Len(MName) - 2, 1)
                    ' Worked example: a name ending "ABC" gives a1="C" (67), a2="B" (66), a3="A"
                    ' (65). So hh becomes "676665676665", and the next line turns it into
                    ' "8796653796645".
                    hh = CStr(Asc(a1)) + CStr(Asc(a2)) + CStr(Asc(a3)) + CStr(Asc(a1)) + CStr(Asc(a2)) + CStr(Asc(a3))
                    hh = CStr(CDbl(hh) * 13)
                    ' Only SvrProductID is cleared before the search. The two registration codes
                    ' keep earlier values when no row matches.
                    SvrProductID = ""
                    For Each ADRow_Crys In ADTable_Crys.Rows
                        ' A row belongs to this machine when its decrypted column 1 equals hh. The
                        ' last matching row supplies the main code, the secondary code and the
                        ' product ID.
                        If Decript(ADRow_Crys.Item(1)) = hh Then
                            SvrRegCodeMain = Decript(ADRow_Crys.Item(2))
                            SvrRegCodeSec = Decript(ADRow_Crys.Item(3))
                            SvrProductID = Decript(ADRow_Crys.Item(4))
                        End If
                    Next
                End If
            End If
        Catch Exb As Exception  ' Manage Error.
        End Try
    End Sub
    ''' <summary>
    ''' Writes the dataset XML at DatasetFileOutput as a CSV file under RootDirectory\ExcelOutput.
    ''' First comes a header line of column names, then one line per detail row. Each value is
    ''' placed in the slot given by the OrdNbr of the ST entry whose label matches the column name.
    ''' </summary>
    Public Sub Create_Excel_Dataset()
        Try
            Dim sspafile, FilePath As String
            Dim CsvSep As String
            Dim ActiveStForm As New SelSt
            Dim i As Integer
            Dim j As Integer
            Dim dsi As New DataSet("NewDataSet")
            CsvSep = ","
            ' The separator defaults to a comma. A non-empty CsvSep parameter replaces it.
            FilePath = GetFSISetting("CsvSep")
            If FilePath <> "" Then
                CsvSep = FilePath
            End If
            Dim dtih, dtid, dtif, dtf As DataTable
            Dim drh, drd, drf As DataRow
            sspafile = DatasetFileOutput
            dsi.ReadXml(sspafile)
            Dim nbrcol As Integer = 0
            For Each dtf In dsi.Tables
                ' One column per table is left out of the count because column 0 is the key that
                ' joins header, detail and footer rows. For example, tables with 4, 6 and 3
                ' columns give nbrcol = 3 + 5 + 2 = 10.
                nbrcol = nbrcol + (dtf.Columns.Count - 1)
            Next
            ' The array is sized nbrcol + 1 so that slots 1 to nbrcol can be indexed directly by
            ' OrdNbr. Slot 0 is never printed.
            Dim Headerlayout(nbrcol) As String
            dtih = dsi.Tables("HeaderTable")
            drh = dtih.NewRow
            dtid = dsi.Tables("DetailTable")
            drd = dtid.NewRow
            dtif = dsi.Tables("FooterTable")
            drf = dtif.NewRow
            ' When several Title entries exist, the last one supplies the file name.
            For i = 1 To UBound(ST)
                If ST(i).SelType = "Title" Then
                    ActiveStForm = ST(i)
                End If
            Next
            ExcelFileOutput = RootDirectory + "\ExcelOutput\" + Trim(CleanFileName(ActiveStForm.SelText + " " + ActiveStForm.selLabel)) + ".csv"
            CsvFile = Trim(CleanFileName(ActiveStForm.SelText + " " + ActiveStForm.selLabel)) + ".csv"
            ' File number 1 is reused here, so no other code may hold number 1 open while this
            ' runs.
            FileOpen(1, ExcelFileOutput, OpenMode.Output)
            ' Header rows present: each output line combines one header row, one detail row with
            ' the same key, and any footer rows with that key. Otherwise only the detail table is
            ' exported.
            If dtih.Rows.Count > 0 Then
                'first list column headers
                For Each drc As DataColumn In dtih.Columns
                    For i = 0 To UBound(ST)
                        If drc.ColumnName = BlankOff(ST(i).selLabel) Then
                            Headerlayout(ST(i).OrdNbr) = drc.ColumnName
                        End If
                    Next
                Next
                For Each drc As DataColumn In dtid.Columns
                    For i = 0 To UBound(ST)
                        If drc.ColumnName = BlankOff(ST(i).selLabel) Then
                            Headerlayout(ST(i).OrdNbr) = drc.ColumnName
                        End If
                    Next
                Next
                For Each drc As DataColumn In dtif.Columns
                    For i = 0 To UBound(ST)
                        If drc.ColumnName = BlankOff(ST(i).selLabel) Then
                            Headerlayout(ST(i).OrdNbr) = drc.ColumnName
                        End If
                    Next
                Next
                For j = 1 To nbrcol
                    ' Every field, including the last, is followed by the separator. With nbrcol =
                    ' 3 the line reads "a,b,c,".
                    Print(1, Headerlayout(j) + CsvSep)
                    ' The header-name slots are cleared after printing so column names do not
                    ' carry into the data lines.
                    Headerlayout(j) = ""
                Next
                PrintLine(1)
                For Each drh In dtih.Rows
                    Array.Clear(Headerlayout, 0, Headerlayout.Length)
                    For Each drc As DataColumn In dtih.Columns
                        For i = 0 To UBound(ST)
                            If drc.ColumnName = BlankOff(ST(i).selLabel) Then
                                Headerlayout(ST(i).OrdNbr) = CsvFormat(drh.Item(drc).ToString, CsvSep)
                            End If
                        Next
                    Next
                    For Each drd In dtid.Rows
                        ' Detail rows are matched to the current header row by the value in column
                        ' 0. Header values therefore repeat on every detail line of that header.
                        If drd.Item(0) = drh.Item(0) Then
                            For Each drc As DataColumn In dtid.Columns
                                For i = 0 To UBound(ST)
                                    If drc.ColumnName = BlankOff(ST(i).selLabel) Then
                                        Headerlayout(ST(i).OrdNbr) = CsvFormat(drd.Item(drc).ToString, CsvSep)
                                    End If
                                Next
                            Next
                            For Each drf In dtif.Rows
                                ' Footer rows with the same key fill their slots before each
                                ' detail line is printed. If several footer rows match, the last
                                ' one's values are used.
                                If drf.Item(0) = drh.Item(0) Then
                                    For Each drc As DataColumn In dtif.Columns
                                        For i = 0 To UBound(ST)
                                            If drc.ColumnName = BlankOff(ST(i).selLabel) Then
                                                Headerlayout(ST(i).OrdNbr) = CsvFormat(drf.Item(drc).ToString, CsvSep)
                                            End If
                                        Next
                                    Next
                                End If
                            Next
                            For j = 1 To nbrcol
                                Print(1, Headerlayout(j) + CsvSep)
                            Next
                            PrintLine(1)
                        End If
                    Next
                Next
            Else
                'first list column headers
                For Each drd In dtid.Rows
                    For Each drc As DataColumn In dtid.Columns
                        For i = 0 To UBound(ST)
                            If drc.ColumnName = BlankOff(ST(i).selLabel) Then
                                Headerlayout(ST(i).OrdNbr) = drc.ColumnName
                            End If
                        Next
                    Next
                    For j = 1 To nbrcol
                        Print(1, Headerlayout(j) + CsvSep)
                    Next
                    PrintLine(1)
                    Exit For
                Next
                For Each drd In dtid.Rows
                    For Each drc As DataColumn In dtid.Columns
                        For i = 0 To UBound(ST)
                            If drc.ColumnName = BlankOff(ST(i).selLabel) Then
                                Headerlayout(ST(i).OrdNbr) = CsvFormat(drd.Item(drc).ToString, CsvSep)
                            End If
                        Next
                    Next
                    For j = 1 To nbrcol
                        Print(1, Headerlayout(j) + CsvSep)
                    Next
                    PrintLine(1)
                Next
            End If
            FileClose(1)
            dsi.Dispose()
        Catch Excp As Exception
            FileClose(1)
            MsgBox(Excp.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Prepares one value for CSV in three steps. Leading-zero protection comes first, then double
    ''' quotes are doubled, then the value is wrapped in quotes if it holds a comma, sepstr (the
    ''' separator Create_Excel_Dataset uses) or a double quote. GetFSISetting("LeadingZeroes") is
    ''' called on every use, so the parameter file is re-read for each value.
    ''' </summary>
    Public Function CsvFormat(ByVal vectstr As String, ByVal sepstr As String) As String
        Dim dtstr, leadstr As String
        leadstr = GetFSISetting("LeadingZeroes")
        ' Only runs when LeadingZeroes is "yes". An apostrophe is added in front of numeric,
        ' non-date text that starts with "0" but is not a decimal like "0.5" or "0,5" and is not
        ' "0" itself. For example, "00123" becomes "'00123".
        If (Not IsDate(vectstr)) And IsNumeric(vectstr) And Left(vectstr, 1) = "0" And (Not Mid(vectstr, 2, 1) = ",") And (Not Mid(vectstr, 2, 1) = ".") And (Not Trim(vectstr) = "0") And leadstr = "yes" Then
            'check leadings 0
            vectstr = "'" + vectstr
        End If
        If InStr(1, vectstr, Chr(34), CompareMethod.Binary) > 0 Then 'check Strings with double quotes
            ' An embedded quote is doubled, so He said "hi" becomes He said ""hi"".
            vectstr = Replace(vectstr, Chr(34), Chr(34) + Chr(34), 1, -1, CompareMethod.Binary)
        End If
        ' The check is for a literal comma, the separator, or a double quote, so a value with quotes
        ' is both doubled and wrapped.
        If InStr(1, vectstr, ",", CompareMethod.Binary) > 0 Or InStr(1, vectstr, sepstr, CompareMethod.Binary) > 0 Or InStr(1, vectstr, Chr(34), CompareMethod.Binary) > 0 Then 'check Strings with commas
            vectstr = Chr(34) + vectstr + Chr(34)
        End If
        dtstr = vectstr
        CsvFormat = dtstr
    End Function
    ''' <summary>
    ''' Returns the named column from the rows of the Parameters table whose Parameters_Use is
    ''' "Runtime"; if several qualify, the last one wins. For a missing file or unknown name,
    ''' par_val stays Nothing, which VB compares equal to "", so callers' empty checks cover both
    ''' cases.
    ''' </summary>
    Public Function GetFSISetting(ByVal par_name As String) As String
        Dim par_val As String
        Dim n As Integer
        Dim ADTable As DataTable
        Dim ADRow As DataRow
        Dim ADSet As DataSet
        Dim FSI_ParamsInfo As Object
        Try
            FSI_ParamsInfo = New System.IO.FileInfo(FSI_Parameters)
            If FSI_ParamsInfo.Exists = True Then
                ADSet = New DataSet
                ADSet.ReadXml(FSI_Parameters)
                ADTable = ADSet.Tables("Parameters")
                ADRow = ADTable.NewRow
                For Each ADRow In ADTable.Rows
                    If ADRow.Item("Parameters_Use") = "Runtime" Then
                        For n = 0 To ADTable.Columns.Count - 1
                            If ADTable.Columns(n).ColumnName = par_name Then
                                par_val = CStr(ADRow.Item(n))
                            End If
                        Next
                    End If
                Next
            End If
        Catch exb As Exception
            MsgBox(exb.ToString)
        End Try
        GetFSISetting = par_val
    End Function
    ''' <summary>
    ''' Writes par_val into the named column of every "Runtime" row, then rewrites the whole file.
    ''' An unknown name changes nothing, but the file is still rewritten. A missing file is never
    ''' created.
    ''' </summary>
    Public Sub SaveFSISetting(ByVal par_name As String, ByVal par_val As String)
        Dim n As Integer
        Dim ADTable As DataTable
        Dim ADRow As DataRow
        Dim ADSet As DataSet
        Dim FSI_ParamsInfo As Object
        Try
            FSI_ParamsInfo = New System.IO.FileInfo(FSI_Parameters)
            If FSI_ParamsInfo.Exists = True Then
                ADSet = New DataSet
                ADSet.ReadXml(FSI_Parameters)
                ADTable = ADSet.Tables("Parameters")
                ADRow = ADTable.NewRow
                For Each ADRow In ADTable.Rows
                    If ADRow.Item("Parameters_Use") = "Runtime" Then
                        For n = 0 To ADTable.Columns.Count - 1
                            If ADTable.Columns(n).ColumnName = par_name Then
                                ADRow.Item(n) = par_val
                            End If
                        Next
                    End If
                Next
                ADSet.WriteXml(FSI_Parameters)
            End If
        Catch exb As Exception
            MsgBox(exb.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Inserts 15 blank lines before each line that holds the title, footer-pivot or column-label
    ''' text. It works through tmpdoc.txt and then copies that file back over filex1. Nothing
    ''' happens unless some ST entry has the label "doc_nbr".
    ''' </summary>
    Public Sub AddBlankLines(ByRef filex1 As String)
        Dim reportfooter, collabels, filex2 As String
        Dim filelinex, freports As String
        Dim y As Integer
        Const how_many_lines As Integer = 15
        Dim is_doc_nbr As Boolean
        is_doc_nbr = False
        For y = 1 To UBound(ST)
            If ST(y).selLabel = "doc_nbr" Then
                is_doc_nbr = True
            End If
            ' For each of the three marker texts, the last matching ST entry wins.
            If ST(y).SelType = "Title" Then freports = ST(y).SelText
            If ST(y).SelType = "FooterPivot" Then reportfooter = ST(y).SelText
            If ST(y).SelType = "ColumnsLabels" Then collabels = ST(y).SelText
        Next
        If is_doc_nbr = True Then
            Try
                filex2 = RootDirectory + "\InputFiles\tmpdoc.txt"
                FileOpen(5, filex1, OpenMode.Input)
                FileOpen(6, filex2, OpenMode.Output)
                ' The first five lines are copied unchanged and never get blank lines. An input
                ' file with fewer than five lines makes LineInput fail, and the error is shown in
                ' a message box.
                For y = 1 To 5
                    filelinex = LineInput(5)
                    PrintLine(6, filelinex)
                Next
                Do While Not EOF(5)
                    filelinex = LineInput(5)
                    If InStr(filelinex, freports) > 0 And Len(freports) > 0 Then
                        For y = 1 To how_many_lines
                            PrintLine(6, "")
                        Next y
                    End If
                    ' The length checks matter because InStr with an empty search string returns a
                    ' non-zero position, which would put blank lines before every line. A line
                    ' matching several markers gets 15 blank lines for each one.
                    If InStr(filelinex, reportfooter) > 0 And Len(reportfooter) > 0 Then
                        For y = 1 To how_many_lines
                            PrintLine(6, "")
                        Next y
                    End If
                    If InStr(filelinex, collabels) > 0 And Len(collabels) > 0 Then
                        For y = 1 To how_many_lines
                            PrintLine(6, "")
                        Next y
                    End If
                    PrintLine(6, filelinex)
                Loop
                FileClose(5)
                FileClose(6)
                ' The temporary file replaces the original only after both files are closed. The
                ' caller's path is left unchanged.
                FileCopy(filex2, filex1)
            Catch exm As Exception
                FileClose(5, 6)
                MessageBox.Show(exm.ToString)

            End Try
        End If
    End Sub
End Module
