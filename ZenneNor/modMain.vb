Option Strict Off
Option Explicit On 

Imports ZenneNor.modSet_Database
Imports ZenneNor.modCrystalReport
Imports System.Data
Imports System.IO
Imports System.Math
Imports CR = CrystalDecisions.CrystalReports.Engine
Imports System.Xml
Imports ZenneNor.modTestExcel
Imports ZenneNor.clsReadTxt_XML
Imports ZenneNor.modImport_Export


Partial Module modMain

    Public fMainForm As frmMain

    ''' <summary>
    ''' ST and TempST are declared with two slots and Main re-dimensions them to the same size;
    ''' STPosition starts at 1 there, so element 0 is not the first position used.
    ''' </summary>
    Public ST(1) As SelSt
    Public TempST(1) As SelSt
    Public VarST As SelSt
    Public STPosition As Short
    ''' <summary>
    ''' Shared result of BuildListOfValues, Copy_CreateListOfValues and CreateListOfValues; each of
    ''' them resets it with ReDim, so a caller must read it before the next build.
    ''' </summary>
    Public ListOfValues(0) As String
    Public ListOfValuesTypes() As String
    Public ListOfValuesFile As String
    Public filex, FileSettings As String
    Public NbrRows As Integer
    Public NbrCols As Integer
    Public XSLTExist As Boolean
    Public ExcelExist As Boolean
    Public XMLFileOutput, HTMLFileOutput As String
    Public XMLBrowser, HTMLBrowser As Boolean
    Public AppTitleY, MyTitleY As String
    Private TextLine As String
    Public VarSTY As SelSt
    Public STY() As SelSt
    Private MStr As String
    Public ExcelFileOutput, XSLTFileOutput As String
    Private result As String
    Public ExcelPath As String
    Public WordPath As String
    Public CsvFile As String
    Public STV() As SelSt
    Public NewSettingsVal As Boolean
    Public CSV_XMLBrowser, CSV_HTMLBrowser As Boolean
    Public DelimFile As Boolean
    Public SettingsTableAdd As Boolean = False
    Public Prog_folder, RootDirectory As String
    Public LogFilePath As String
    Public FS_Settings_XML As String
    Public XML_ListOfValues As String
    Public XML_BatchList As String
    ''' <summary>
    ''' Loaded from the list-of-values XML at startup and cleared and reloaded by CreateListOfValues
    ''' on every call.
    ''' </summary>
    Dim ds As New DataSet("FS_ListOfValues")
    Dim ds_temp As New DataSet
    Dim ds_set As New DataSet("Settings_XML")
    Public DDet(0) As String
    Public fDelChgOrd_Display As Boolean = False
    Public YearRepVar As Integer
    Public Certified_Reports As String
    Public Certif_List() As String
    Public Certif_val As Boolean
    Public DatasetFileOutput As String
    Public PDFFileOutput As String
    Public AdobePath As String
    Public AdobeExist As Boolean
    Public Consolidate_Settings As String

    Public ExcelCrFileOutput As String
    Public WordFileOutput As String
    Public OpenCrystalOutput As Boolean
    ' Def. Consolidate Var.
    Public TryConsolidated As Boolean = False
    Public FSI_Parameters As String
    Public VersionFSI As String
    Public NbrClients As Integer
    Public SvrRegCodeMain, SvrRegCodeSec As String
    Public SvrProductID As String
    Public DemoVersion, GoodPDF As Boolean
    Public DLbl(0) As String
    Public DAlign(0) As String
    Public DSize(0) As Integer
    Public Pro(,) As String = New String(1, 1) {}

    <STAThread()> _
    Public Sub Main() ' STAThread needed for DDE.

        ReDim ST(1)
        ReDim TempST(1)
        ReDim ListOfValues(0)
        STPosition = 1



        Dim Drivex, DirExcel As String

        ' The integer is converted implicitly to a special-folder value, and GetFolderPath
        ' replaces it in the same String variable with that folder's path.
        Prog_folder = 38
        Prog_folder = Environment.GetFolderPath(Prog_folder)

        ' Keeps the first two characters of the folder path, for example "C:", which are passed to
        ' the program searches below.
        Drivex = Mid(Prog_folder, 1, 2) ' Drive C: on PC
        RootDirectory = Prog_folder & "\Dorvitia Stream\ZenneNor"
        LogFilePath = RootDirectory & "\Log\ZenneNor.log"
        FS_Settings_XML = RootDirectory & "\SetFiles\Settings_XML.xml"
        XML_ListOfValues = RootDirectory & "\SetFiles\ListOfValues.xml"
        FileSettings = RootDirectory & "\SetFiles\DorvitiaSet.fss"
        Certified_Reports = RootDirectory & "\SetFiles\Certified_Reports.xml"
        FSI_Parameters = RootDirectory & "\SetFiles\FSI_Parameters.xml"
        XML_BatchList = RootDirectory & "\SetFiles\BatchList.xml"

        NbrRows = 150

        ' ReadXml throws if the file is missing or malformed, and nothing here catches it, so
        ' startup stops before the main window appears.
        ds.ReadXml(XML_ListOfValues)

        Dim Dircr, Dirresult As String
        Dircr = GetFSISetting("Crystal_Folder")
        If Dircr = "" Then Call SaveFSISetting("Crystal_Folder", "C:\")

        DirExcel = GetFSISetting("ExcelPath")
        ' Dir returns just the file name when the stored path exists, so a saved setting is reused
        ' only when it still names the expected program; otherwise the search under the Office
        ' folder runs.
        Dirresult = Dir(DirExcel)
        If Dirresult <> "EXCEL.EXE" Then
            result = FindExcel(Drivex, Prog_folder & "\Microsoft Office\") ' Or Microsoft Office 11 man.
        Else
            ExcelPath = DirExcel
        End If

        DirExcel = GetFSISetting("WordPath")
        Dirresult = Dir(DirExcel)
        If Dirresult <> "WINWORD.EXE" Then
            result = FindWord(Drivex, Prog_folder & "\Microsoft Office\")
        Else
            WordPath = DirExcel
        End If

        DirExcel = GetFSISetting("AdobePath")
        Dirresult = Dir(DirExcel)
        If Dirresult <> "AcroRd32.exe" Then
            result = FindAdobe(Drivex, Prog_folder & "\Adobe\")
        Else
            AdobePath = DirExcel
        End If

        ' Settings and program paths are all resolved before the main form is built, so the form
        ' can rely on them.
        Call cmdImportCrSettings()

        Call FSI_Version()

        fMainForm = New frmMain
        fDelChgOrd_Display = False
        ' Blocks until the main form closes; the module's shared state stays alive for the whole
        ' session.
        Application.Run(fMainForm)

    End Sub
    ''' <summary>
    ''' Paints Lengthx cells of one grid row, starting at column Colx; for example Colx=2 and
    ''' Lengthx=3 touch columns 2, 3 and 4, and Lengthx=0 touches none. ColorB must hold an integer
    ''' OLE colour, or CInt throws.
    ''' </summary>
    Public Sub MarkText(ByRef Gridx As AxMSHierarchicalFlexGridLib.AxMSHFlexGrid, ByRef Rowx As Short, ByRef Colx As Short, ByRef Lengthx As Short, ByRef ColorB As String)
        Dim iCol As Short
        Dim TxBgroundcolor As Color

        Gridx.Row = Rowx
        For iCol = Colx To Colx + Lengthx - 1
            Gridx.Col = iCol
            TxBgroundcolor = Gridx.CellBackColor
            ' A cell whose current colour name contains "Orange" keeps that colour, so existing
            ' orange marks are not overwritten.
            If InStr(TxBgroundcolor.ToString, "Orange") = 0 Then
                Gridx.CellBackColor = ColorTranslator.FromOle(CInt(ColorB))
            End If
        Next iCol

    End Sub
    ''' <summary>
    ''' Makes Ncol+1 columns and Nrow+1 rows so that row 0 and column 0 can act as headers. The
    ''' Short parameters mean callers' Integer and Double values are converted on the way in.
    ''' Used by frmCsvSettings and frmSettings.
    ''' </summary>
    Public Sub GridFormat(ByRef Gridx As AxMSHierarchicalFlexGridLib.AxMSHFlexGrid, ByRef Ncol As Short, ByRef Nrow As Short, ByRef GWidth As Short, ByRef GHeight As Short)
        '*******************************************************************************
        ' Set up properties for the grid
        '*******************************************************************************
        Dim j, i As Short
        Try
            'initialize the grid
            Gridx.set_Cols(0, Ncol + 1)
            Gridx.Rows = Nrow + 1
            With Gridx
                .Width = GWidth
                .Height = GHeight
                ' set column heading width 
                .set_ColWidth(0, 0, 1200)
                For i = 1 To Ncol
                    .set_ColWidth(i, 0, 200)
                    .Col = i
                    .Row = 0
                    .CellFontSize = 5
                    ' The header row shows the character position of each column.
                    .Text = CStr(i)
                Next
                For i = 1 To Nrow
                    .set_RowHeight(i, 200)
                    .Col = 0
                    .Row = i
                    .CellAlignment = 1
                    .CellFontSize = 7
                    .Text = CStr(i)
                Next
            End With
        Catch excep As Exception
            MessageBox.Show(excep.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds a piece of an original line by joining cell texts in row Rowx from FromCol to ToCol
    ''' inclusive. It moves the grid's current Row and Col as it goes, so callers read Col and
    ''' ColSel before calling it.
    ''' </summary>
    Public Function BuildString(ByRef Gridx As AxMSHierarchicalFlexGridLib.AxMSHFlexGrid, ByRef Rowx As Short, ByRef FromCol As Short, ByRef ToCol As Short) As String
        Dim J As Short
        Try
            BuildString = ""
            With Gridx
                .Row = Rowx
                For J = FromCol To ToCol
                    .Col = J
                    BuildString = BuildString & .Text
                Next J
            End With
        Catch excep As Exception
            MessageBox.Show(excep.ToString())
        End Try
    End Function
    ' Purpose: Build an array of List Of Values
    Public Sub BuildListOfValues(ByRef TextList As String)

        ' A trailing comma is appended, so every item, including the last, ends at a comma; for
        ' example "a" becomes "a," and yields the single entry "a".
        If Right(TextList, 1) <> "," Then TextList = TextList & ","

        ReDim ListOfValues(0)

        If Len(TextList) <= 0 Then Exit Sub

        If InStr(1, TextList, ",") > 0 Then
            ListOfValues(0) = Trim(Left(TextList, InStr(1, TextList, ",") - 1))
        Else
            ListOfValues(0) = Trim(TextList)
            Exit Sub
        End If


        ' Stops once the first comma is the last character, so nothing is left to split.
        If Len(TextList) <= InStr(1, TextList, ",") Then Exit Sub
        TextList = Trim(Mid(TextList, InStr(1, TextList, ",") + 1))

        Do

            ReDim Preserve ListOfValues(UBound(ListOfValues) + 1)
            ListOfValues(UBound(ListOfValues)) = Trim(Left(TextList, InStr(1, TextList, ",") - 1))

            If Len(TextList) <= InStr(1, TextList, ",") Then Exit Do
            TextList = Trim(Mid(TextList, InStr(1, TextList, ",") + 1))

        Loop Until InStr(1, TextList, ",") = 0

        ' Any text still left after the loop becomes one last entry.
        If Len(Trim(TextList)) > 0 Then
            ReDim Preserve ListOfValues(UBound(ListOfValues) + 1)
            ListOfValues(UBound(ListOfValues)) = Trim(TextList)
        End If

    End Sub

    ''' <summary>
    ''' Pads the row number so that the type labels line up: row 7 with "Text" gives "7   Text" and
    ''' row 12 gives "12  Text".
    ''' </summary>
    Public Sub RowStatus(ByRef Rowx As Short, ByRef SelTypex As String)
        With frmSettings.DefInstance.Grid1
            .Row = Rowx
            .Col = 0
            If Rowx < 10 Then
                .Text = CStr(Rowx) & "   " & SelTypex
            Else
                .Text = CStr(Rowx) & "  " & SelTypex
            End If

        End With
    End Sub

    ''' <summary>
    ''' Reads ListOfValuesFile line by line. A line matches when the text before its first comma
    ''' equals ListNamex exactly (untrimmed). Element 0 receives that name and the following comma
    ''' fields become entries.
    ''' </summary>
    Public Sub Copy_CreateListOfValues(ByRef ListNamex As String)
        Dim CopyLine As String
        FileOpen(9, ListOfValuesFile, OpenMode.Input)
        ' The list is reset only once, so several matching lines add to one list, and each match
        ' overwrites element 0.
        ReDim ListOfValues(0)
        Do Until EOF(9)
            CopyLine = LineInput(9)
            If Len(CopyLine) > 0 And InStr(1, CopyLine, ",") > 0 Then
                If Mid(CopyLine, 1, InStr(1, CopyLine, ",") - 1) = ListNamex Then
                    ListOfValues(0) = Trim(Mid(CopyLine, 1, InStr(1, CopyLine, ",") - 1))
                    CopyLine = Mid(CopyLine, InStr(1, CopyLine, ",") + 1)
                    ' Dropping one trailing comma stops it from leaving an empty final field. For
                    ' example, " red,,blue," becomes " red,,blue", which yields "red" and then
                    ' "blue", because the empty field between the two commas is skipped.
                    If Right(CopyLine, 1) = "," Then CopyLine = Left(CopyLine, Len(CopyLine) - 1)
                    Do While InStr(1, CopyLine, ",") > 0
                        If InStr(1, CopyLine, ",") > 1 AndAlso Trim(Mid(CopyLine, 1, InStr(1, CopyLine, ",") - 1)) <> "" Then
                            ReDim Preserve ListOfValues(UBound(ListOfValues) + 1)
                            ListOfValues(UBound(ListOfValues)) = Trim(Mid(CopyLine, 1, InStr(1, CopyLine, ",") - 1))
                        End If
                        CopyLine = Mid(CopyLine, InStr(1, CopyLine, ",") + 1)
                    Loop
                    If Trim(CopyLine) <> "" Then
                        ReDim Preserve ListOfValues(UBound(ListOfValues) + 1)
                        ListOfValues(UBound(ListOfValues)) = Trim(CopyLine)
                    End If
                End If
            End If
        Loop
        FileClose(9)
    End Sub
    Public Sub CreateListOfValues(ByRef ListNamex As String)

        ' Clearing first stops ReadXml from adding the file's rows a second time to the rows
        ' already loaded.
        ds.Clear()
        ds.ReadXml(XML_ListOfValues)
        Dim tblTable As DataTable
        Dim tblTable_temp As DataTable
        Dim dr As DataRow
        tblTable_temp = ds_temp.Tables("Tmp_LV")
        tblTable = ds.Tables("ListOfValues")
        dr = tblTable.NewRow

        ' Unlike Copy_CreateListOfValues, element 0 is left unset here and the values start at
        ' index 1: column 1 of every row whose column 0 equals ListNamex.
        ReDim ListOfValues(0)

        Try

            For Each dr In tblTable.Rows
                If dr.Item(0) = ListNamex Then
                    ReDim Preserve ListOfValues(UBound(ListOfValues) + 1)
                    ListOfValues(UBound(ListOfValues)) = CStr(dr.Item(1))
                End If
            Next

        Catch ex As Exception

            ' On any error the message is shown and the list keeps the entries added before the
            ' failure.
            MsgBox(ex.ToString)

        End Try

    End Sub

    ' BlankOff subrountine: replace blank and other character by underscore _
    Public Function BlankOff(ByRef LblString As String) As String
        ' Builds an identifier-like label in which every character other than an ASCII letter or
        ' digit becomes "_". Because LblString is ByRef, the trimmed text is written back to the
        ' caller.
        Dim ind, Strlen As Short

        BlankOff = ""
        LblString = Trim(LblString)
        ' A label that starts with a digit gets the prefix "XX_", so "1st Qtr %" becomes
        ' "XX_1st_Qtr__".
        If InStr(1, "0123456789", Mid(LblString, 1, 1)) > 0 Then BlankOff = BlankOff & "XX_"
        If Len(LblString) < 1 Then Exit Function
        Strlen = Len(LblString)
        For ind = 1 To Strlen
            If Mid(LblString, ind, 1) = " " Or InStr(1, "0123456789qwertyuiopasdfghjklzxcvbnmQWERTYUIOPASDFGHJKLZXCVBNM", Mid(LblString, ind, 1)) = 0 Then
                BlankOff = BlankOff & "_"
            Else
                BlankOff = BlankOff & Mid(LblString, ind, 1)
            End If
        Next ind
    End Function

End Module
