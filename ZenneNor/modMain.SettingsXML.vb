Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO

Imports System
Imports System.IO

Imports System.Data
Imports System.Data.OleDb

Imports System.XML

Imports Microsoft.Office.Core
Imports VB = Microsoft.VisualBasic
Imports System.Threading



Partial Module modMain


    '----------------------

    '-------------------

    Public Sub StyleTemplate()

        Dim File_Temp As String
        ' Holds the Dir$ result, which is empty when no file of that name exists.
        Dim objFile As Object

        ' These flags record which section types occur. Templates and apply-templates calls for
        ' heading, detail and footer are written only when needed.
        Dim HeadingBool As Boolean
        Dim DetailBool As Boolean
        Dim DetailBoolRows As Boolean
        Dim FooterBool As Boolean
        ' STX keeps the last Title entry found. If there is none, its fields stay at their
        ' defaults and the file name and title text are built from those.
        Dim STX As SelSt

        Dim intCount2 As Short
        Dim intCount3 As Short
        Dim intCount4 As Short
        Dim intCount5 As Short
        Dim intCount6 As Short


        HeadingBool = False
        DetailBool = False
        DetailBoolRows = False
        FooterBool = False


        'find data elements type
        'create xslt if Title found

        For intcount6 = 1 To UBound(ST)
            ' This writes the placeholder "XXX" into the shared ST array itself. Any later reader
            ' of ST sees XXX instead of the captured text for these four section types.
            If ST(intcount6).SelType = "HeaderRef" Or ST(intcount6).SelType = "DetailColumn" Or ST(intcount6).SelType = "DetailRowRef" Or ST(intcount6).SelType = "FooterRef" Then
                ST(intcount6).SelText = "XXX"
            End If
            ' No Exit For follows, so with several Title entries the last one wins.
            If ST(intcount6).SelType = "Title" Then
                STX = ST(intcount6)
            End If
            If ST(intcount6).SelType = "HeaderRef" Then
                HeadingBool = True
            End If
            If ST(intcount6).SelType = "DetailColumn" Then
                DetailBool = True
            End If
            If ST(intcount6).SelType = "DetalilRowRef" Then
                DetailBoolRows = True

            End If
            If ST(intcount6).SelType = "FooterRef" Then
                FooterBool = True
            End If
        Next intCount6


        'Create file here 
        XSLTFileOutput = RootDirectory & "\XMLOutput\XSLT\" & Trim(CStr(CleanFileName(STX.SelText & " " & STX.selLabel))) & ".xslt"

        ' The logo is referenced by an absolute file path under RootDirectory. The HTML finds it
        ' only where that folder exists.
        File_Temp = RootDirectory & "\XMLOutput\Images"

        ' An existing stylesheet is kept as is and never regenerated. Changed selections take
        ' effect only after the old .xslt file is deleted.
        objFile = Dir$(XSLTFileOutput)
        If CStr(objFile) = "" Then

            ' File number 17 must be free here. The FileClose at the end releases it.
            FileOpen(17, XSLTFileOutput, OpenMode.Output)

            PrintLine(17, "<?xml version=""1.0""?>")
            PrintLine(17, "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform"">")
            PrintLine(17, "")
            ' The root template wraps everything in an HTML page and passes the document's
            ' children to the report template below.
            PrintLine(17, "<xsl:template match=""/"">")
            PrintLine(17, "    <HTML>")
            PrintLine(17, "        <HEAD>")
            PrintLine(17, "             <TITLE>" & STX.SelText & "</TITLE>")
            PrintLine(17, "        </HEAD>")
            PrintLine(17, "        <BODY>")
            PrintLine(17, "             <xsl:apply-templates/>")
            PrintLine(17, "        </BODY>")
            PrintLine(17, "    </HTML>")
            PrintLine(17, "</xsl:template>")
            PrintLine(17, "")

            PrintLine(17, "<xsl:template match=""report"">")

            PrintLine(17, "<P><img src=""" & File_Temp & "\logo.gif""></img></P>")
            PrintLine(17, "<P><FONT style=""  font-size: 20px;"" color= ""#000080""> <B><I>" & STX.SelText & "</I></B></FONT></P>")
            ' Each subreport element yields an optional heading table, a bordered detail table of
            ' one label row plus value rows, and an optional footer table.
            PrintLine(17, "   <xsl:for-each select=""subreport"">")

            If HeadingBool = True Then
                PrintLine(17, "     <xsl:apply-templates select=""heading""/>")
            End If
            ' The detail table and its two apply-templates lines are always written. When no
            ' DetailColumn exists, no detail_labels or detail_values template is generated, so the
            ' XSLT built-in rules copy those elements' text.
            PrintLine(17, "     <table  border=""1"" cellpadding=""1"" cellspacing=""1"" style=""border-collapse: collapse;font-family:Arial;font-size:10px;color:#333399;""> ")
            PrintLine(17, "         <xsl:apply-templates select=""detail_labels""/>")
            PrintLine(17, "         <xsl:apply-templates select=""detail_values""/>")
            PrintLine(17, "     </table> ")

            If FooterBool = True Then
                PrintLine(17, "     <xsl:apply-templates select=""footer""/>")
            End If
            PrintLine(17, "   </xsl:for-each>")
            PrintLine(17, "</xsl:template>")
            PrintLine(17, "")

            '-------------
            'Heading
            If HeadingBool = True Then
                PrintLine(17, "<xsl:template match=""heading"">")
                PrintLine(17, "<P></P>")
                PrintLine(17, "  <table  border=""0"" cellpadding=""1"" cellspacing=""1"" style=""border-collapse: collapse;font-family:Arial;font-size:12px;color:#333399;""> ")
                For intCount2 = 1 To UBound(ST)
                    If ST(intCount2).SelType = "HeaderRef" Then
                        PrintLine(17, "    <tr> ")
                        ' Each header field becomes a label : value row. The label element is the
                        ' BlankOff form of selLabel plus "_Lbl", and the value element uses the
                        ' same name without the suffix. For a BlankOff result X, the selects are
                        ' X_Lbl and X, and the report XML must use those element names.
                        PrintLine(17, "        <td width=""200"" align=""right""><b><xsl:apply-templates select=""" & BlankOff(ST(intCount2).selLabel) & "_Lbl"" /></b></td>")
                        PrintLine(17, "        <td width=""10""> : </td>")
                        'need to link to detail
                        PrintLine(17, "        <td width=""200""><b><xsl:apply-templates select=""" & BlankOff(ST(intCount2).selLabel) & """/></b></td>")
                        PrintLine(17, "    </tr> ")
                    End If
                Next intCount2
                PrintLine(17, "  </table> ")
                PrintLine(17, "</xsl:template>")
            End If

            ' Labels and values are walked in the same ST order. Column N of the label row
            ' therefore lines up with column N of every value row.
            If DetailBool = True Then
                '------------------------------------------------------------------------------
                '     Detail labels
                '------------------------------------------------------------------------------
                PrintLine(17, "<xsl:template match=""detail_labels"">")
                PrintLine(17, "    <tr> ")
                For intCount3 = 1 To UBound(ST)
                    ' DetailColumn and DetailRowRef entries render identically and appear
                    ' interleaved in ST order.
                    If ST(intCount3).SelType = "DetailColumn" Then
                        PrintLine(17, "        <td width=""100"" align=""center""><b><xsl:apply-templates select=""" & BlankOff(ST(intCount3).selLabel) & "_Lbl""/></b></td>")
                    End If
                    If ST(intCount3).SelType = "DetailRowRef" Then
                        PrintLine(17, "        <td width=""100"" align=""center""><b><xsl:apply-templates select=""" & BlankOff(ST(intCount3).selLabel) & "_Lbl""/></b></td>")
                    End If
                Next intCount3
                PrintLine(17, "    </tr> ")

                PrintLine(17, "</xsl:template>")

                'detail values
                PrintLine(17, "<xsl:template match=""detail_values"">")
                PrintLine(17, "   <tr> ")
                ' This loop must stay in step with the label loop above, or values shift under the
                ' wrong headings.
                For intCount4 = 1 To UBound(ST)
                    If ST(intCount4).SelType = "DetailColumn" Then
                        PrintLine(17, "        <td width=""100""><xsl:apply-templates select=""" & BlankOff(ST(intCount4).selLabel) & """/></td>")
                    End If
                    If ST(intCount4).SelType = "DetailRowRef" Then
                        PrintLine(17, "        <td width=""100""><xsl:apply-templates select=""" & BlankOff(ST(intCount4).selLabel) & """/></td>")
                    End If
                Next intCount4
                PrintLine(17, "   </tr> ")
                PrintLine(17, "</xsl:template>")
            End If
            '-------------
            If FooterBool = True Then
                ' The footer follows the heading layout but uses a 10px font and no leading empty
                ' paragraph.
                PrintLine(17, "<xsl:template match=""footer"">")
                PrintLine(17, "  <table  border=""0"" cellpadding=""1"" cellspacing=""1"" style=""border-collapse: collapse;font-family:Arial;font-size:10px;color:#333399;""> ")
                ' Need to cycle for footer labels 
                For intCount5 = 1 To UBound(ST)
                    If ST(intCount5).SelType = "FooterRef" Then
                        PrintLine(17, "   <tr> ")
                        'need to link to detail
                        PrintLine(17, "        <td width=""200"" align=""right""><b><xsl:apply-templates select=""" & BlankOff(ST(intCount5).selLabel) & "_Lbl""/></b></td>")
                        PrintLine(17, "        <td width=""10""> : </td>")
                        PrintLine(17, "        <td width=""200""><b><xsl:apply-templates select=""" & BlankOff(ST(intCount5).selLabel) & """/></b></td>")
                        PrintLine(17, "   </tr> ")
                    End If
                Next intCount5
                PrintLine(17, "  </table> ")
                PrintLine(17, "</xsl:template>")
            End If
            '------------
            PrintLine(17, "</xsl:stylesheet>")

            ' This close also flushes the stylesheet to disk.
            FileClose(17)

        End If

    End Sub


    '*****************************************************************************


    Public Function FindFiles(ByVal sSearchDir As String, ByVal Path As String) As String


        Dim stuff As String
        Dim Multistuff As String

        Dim absolutestuff As String

        Dim directoryCount As Integer
        Dim directories() As String   'String array for the directories

        Dim p As Integer

        '' Make sure we end the search directory with the \ char, to start the getting of files. 
        If Right(Path, 1) <> "\" Then Path = Path & "\"

        ' With the Directory attribute, Dir returns both files and folders, including "." and
        ' "..". GetAttr separates them below.
        stuff = Dir(Path & "*.*", FileAttribute.Directory)

        Do While Len(stuff) <> 0

            If stuff <> ".." And stuff <> "." Then

                'Check the discovered item is a directory 
                If (GetAttr(Path & stuff) And FileAttribute.Directory) <> 0 Then


                    ' The array grows by one slot per folder, and directoryCount stays one past
                    ' the last filled index.
                    ReDim Preserve directories(directoryCount)
                    directories(directoryCount) = stuff
                    directoryCount = directoryCount + 1
                Else

                    '' FILE 
                    Multistuff = Multistuff & "," & stuff
                End If

            End If

            ' Dir keeps one shared enumeration. The whole listing is drained before any recursion,
            ' because a nested Dir(pattern) call would restart it.
            stuff = Dir()

        Loop


        ' Subfolders are searched only now, after this level's Dir loop has finished.
        For p = 0 To directoryCount - 1

            ' Each nested result arrives as "(name|files)" and is appended after a comma, so
            ' Multistuff mixes plain file names with parenthesised subtrees. Example: folder X
            ' holding a and b returns "(X|a,b)". Mid(...,2) below drops the leading comma.
            Multistuff = Multistuff & "," & FindFiles(directories(p), Path & directories(p) & "\")


            ' InStr here is case sensitive and scans all text gathered so far. The saved path
            ' joins this level's Path, the subfolder just searched and EXCEL.EXE. Exit For then
            ' skips the remaining subfolders.
            If InStr(1, Multistuff, "EXCEL.EXE") > 0 Then

                absolutestuff = Path & directories(p) & "\" & "EXCEL.EXE"

                SaveFSISetting("ExcelPath", Trim(absolutestuff))
                Exit For

            End If

        Next

        'Send back all files for all subdirectories

        FindFiles = "(" & sSearchDir & "|" & Mid(Multistuff, 2) & ")"

        Erase directories


    End Function

    '**************************************************************************
    Public Sub CreateUnix(ByRef filex1 As String)
        ' The output always goes to the fixed tmp_unix path, overwriting any earlier copy. filex1
        ' itself is never modified.
        Dim filex2 As String
        Try
            Dim ch As Object

            filex2 = RootDirectory & "\InputFiles\tmp_unix"

            'Unix File
            FileOpen(5, filex1, OpenMode.Input)    'Files being updated by the script should be read and 
            FileOpen(6, filex2, OpenMode.Output)   'written in Unix format, otherwise ENF is thrown

            ' LineInput strips the CR/LF, and Print adds no line ending of its own. Every line,
            ' the last included, therefore ends with a single LF.
            While (EOF(5) = False)
                ch = LineInput(5)
                Print(6, ch & Chr(10))
            End While

            FileClose(5)
            FileClose(6)

        Catch exErr As Exception
            ' Any open or read failure lands here after the error is shown, and no output beyond
            ' that point is written.
            MessageBox.Show(exErr.ToString)
            FileClose(5, 6)
        End Try

    End Sub

    Public Sub Settings_XML()
        ' f2 and f1 carry the most recent Title's text and label across iterations. Every row read
        ' after a Title is stamped with them, and rows before the first Title get whatever they
        ' held before, initially Nothing.
        Dim f1, f2 As String

        Try

            ' The table is created on the first call only. Later calls reuse it because Clear
            ' below keeps its structure.
            If SettingsTableAdd = False Then
                CreateSettingsTable()
            End If
            SettingsTableAdd = True

            FileOpen(8, FileSettings, OpenMode.Input)   'read

            Do Until EOF(8)
                ' Fields are read strictly in this fixed order. If the field count is not a
                ' multiple of eleven, Input fails past the end, the Catch shows the error and
                ' drops the rows read so far, and no XML is written.
                Input(8, VarSTY.SelType)
                Input(8, VarSTY.SelText)
                Input(8, VarSTY.SelRow)
                Input(8, VarSTY.SelCol)
                Input(8, VarSTY.SelLen)
                Input(8, VarSTY.NbrChar)
                Input(8, VarSTY.selLabel) 'Selected Row/Column or column reference
                Input(8, VarSTY.ListName)
                Input(8, VarSTY.selRef)  'Selected Column Reference 
                Input(8, VarSTY.RefRows) 'Column Reference rows
                Input(8, VarSTY.OrdNbr)

                ' Row, column and length are divided and truncated with Int before storing. For
                ' example, SelRow 10 becomes 3, SelCol 20 becomes 2 and SelLen 33 becomes 3.
                VarSTY.SelRow = Int(VarSTY.SelRow / 3)
                VarSTY.SelCol = Int(VarSTY.SelCol / 7)
                VarSTY.SelLen = Int(VarSTY.SelLen / 11)

                If VarSTY.SelType = "Title" Then
                    f2 = VarSTY.SelText
                    f1 = VarSTY.selLabel
                End If

                ' Title text (f2) goes to Report_Title and title label (f1) goes to
                ' Report_MyTitle.
                AddSettingsRow(f2, f1, VarSTY.SelType, VarSTY.SelText, VarSTY.SelRow, VarSTY.SelCol, VarSTY.SelLen, VarSTY.NbrChar, VarSTY.selLabel, VarSTY.ListName, VarSTY.selRef, VarSTY.RefRows, VarSTY.OrdNbr)

            Loop

            FileClose(8)

            ds_set.WriteXml(FS_Settings_XML)

            ' Clear removes the rows but keeps the Settings_Row table, so the next call starts
            ' empty without re-adding it.
            ds_set.Clear()

        Catch exErr As Exception
            FileClose(8)
            ds_set.Clear()
            MessageBox.Show(exErr.ToString)
        End Try
    End Sub

    Public Sub CreateSettingsTable()

        Dim DT As System.Data.DataTable
        DT = New DataTable("Settings_Row")

        Try

            ' String comparisons within this table ignore case.
            DT.CaseSensitive = False

            Dim PKColumn As DataColumn = New DataColumn("SetID", GetType(Integer))
            PKColumn.AutoIncrement = True
            PKColumn.AutoIncrementSeed = 1
            PKColumn.AllowDBNull = False
            PKColumn.Unique = True


            ' These names must match exactly those that AddSettingsRow assigns. A mismatch raises
            ' at that row assignment.
            DT.Columns.Add("Report_Title", GetType(String))
            DT.Columns.Add("Report_MyTitle", GetType(String))
            DT.Columns.Add("Sel_Type", GetType(String))
            DT.Columns.Add("Sel_Text", GetType(String))
            DT.Columns.Add("Sel_Row", GetType(Integer))
            DT.Columns.Add("Sel_Col", GetType(Integer))
            DT.Columns.Add("Sel_Len", GetType(Integer))
            DT.Columns.Add("Nbr_Char", GetType(Integer))
            DT.Columns.Add("Sel_Label", GetType(String))
            DT.Columns.Add("List_Name", GetType(String))
            DT.Columns.Add("Sel_Ref", GetType(String))
            DT.Columns.Add("Ref_Rows", GetType(Integer))
            DT.Columns.Add("Ord_Nbr", GetType(Long))

            ' Adding the table gives it the lookup name Settings_Row that AddSettingsRow relies
            ' on.
            ds_set.Tables.Add(DT)

        Catch ex As Exception
            MsgBox(ex.ToString)

        End Try

    End Sub

    Public Sub AddSettingsRow(ByVal VaRep_Title As String, ByVal VaRep_Mytitle As String, ByVal VaSelType As String, ByVal VaSelText As String, _
    ByVal VaSelRow As Integer, ByVal VaSelCol As Integer, ByVal VaSelLen As Integer, ByVal VaNbrChar As Integer, _
    ByVal VaLabel As String, ByVal VaListName As String, ByVal VaSelRef As String, ByVal VaRefRows As Integer, ByVal VaOrdNbr As Long)

        Dim DT As DataTable
        Dim DR As DataRow

        ' Tables(name) returns Nothing if CreateSettingsTable has not run. NewRow then fails
        ' outside the Try and the caller's handler receives the error.
        DT = ds_set.Tables("Settings_Row")

        DR = DT.NewRow

        Try

            DR("Report_Title") = VaRep_Title
            DR("Report_MyTitle") = VaRep_Mytitle
            DR("Sel_Type") = VaSelType
            DR("Sel_Text") = VaSelText
            DR("Sel_Row") = VaSelRow
            DR("Sel_Col") = VaSelCol
            DR("Sel_Len") = VaSelLen
            DR("Nbr_Char") = VaNbrChar

            DR("Sel_Label") = VaLabel
            DR("List_Name") = VaListName

            DR("Sel_Ref") = VaSelRef
            DR("Ref_Rows") = VaRefRows
            DR("Ord_Nbr") = VaOrdNbr

            ' The row joins the table only after every field is set. A conversion failure in any
            ' assignment leaves no partial row behind.
            DT.Rows.Add(DR)

        Catch ex As Exception

            MsgBox(ex.ToString)

        End Try

    End Sub

    'This sub breaks the delimited line in label text
    'Parameters: DLinex - Delimited label line
    '            Delimiter - label delimiter
    Public Sub Delim_Lbl(ByRef DLinex As String, ByVal Delimiter As String)
        Dim DField As String
        ' DLbl(0) stays empty, so label fields start at index 1.
        ReDim DLbl(0)

        ' Each Delim_Get_Field call cuts the first field off DLinex, which is passed ByRef, so the
        ' caller's string ends empty. Example: "a,b" with "," gives DLbl = {"", "a", "b"}.
        Do While DLinex <> ""
            Delim_Get_Field(DLinex, DField, Delimiter)
            ReDim Preserve DLbl(UBound(DLbl) + 1)
            DLbl(UBound(DLbl)) = DField
        Loop
    End Sub

    'This is an older version of the script to take care of the execution timeout
    Public Sub Delim_Det_Old(ByRef DLinex As String, ByVal Delimiter As String)
        Dim DField As String
        ' Same scheme as Delim_Lbl, but results go to DDet.
        ReDim DDet(0)

        ' The loop relies on Delim_Get_Field shortening DDet's source line each pass, and ends
        ' once it is empty.
        Do While DLinex <> ""
            Delim_Get_Field(DLinex, DField, Delimiter)
            ReDim Preserve DDet(UBound(DDet) + 1)
            DDet(UBound(DDet)) = DField
        Loop
    End Sub

    'This sub calculates and breaks the Detail fields of the
    'DLine parameter using the Dx parameter as token
    Public Sub Delim_Get_Field(ByRef DLine As String, ByRef DField As String, ByVal Dx As String)
        Dim DL As String
        ' DL is the double-quote character that opens a quoted field.
        DL = Chr(34)

        ' A trailing delimiter would empty DLine before the last blank field is returned. Padding
        ' with two spaces forces one more pass. Example: "a," becomes "a,  ", which yields "a" and
        ' then Trim("  "), an empty field. With a space delimiter, trailing blanks are trimmed
        ' instead. A lone "," is shorter than 2 and gives just one empty field.
        If InStr(DLine, Dx) > 0 And Len(DLine) > 1 Then
            If Mid(DLine, Len(DLine)) = Dx Then
                If Dx <> " " Then
                    DLine = DLine & "  "
                Else
                    DLine = Trim(DLine)
                End If
            End If
        End If

        ' Quoted fields end at a quote followed directly by the delimiter. Other quotes inside
        ' stay part of the field.
        If Mid(DLine, 1, 1) = DL Then
            ' Example: "x",y with "," gives DField x and DLine y. The +2 skips the closing quote
            ' and a one-character delimiter, so Dx is expected to be a single character.
            If InStr(DLine, DL & Dx) > 0 Then
                If InStr(DLine, DL & Dx) > 1 Then
                    DField = Mid(DLine, 2, InStr(DLine, DL & Dx) - 2)
                    DLine = Mid(DLine, InStr(DLine, DL & Dx) + 2)
                Else
                    ' The line began with a quote and the delimiter came straight after it, so the
                    ' field is empty.
                    DField = ""
                    DLine = Mid(DLine, InStr(DLine, DL & Dx) + 2)
                End If
            Else
                ' This is the last quoted field: its text runs to the next quote and anything
                ' after it is dropped. An unclosed quote yields an empty field and discards the
                ' rest of the line.
                If InStr(2, DLine, DL) > 1 Then
                    DField = Mid(DLine, 2, InStr(2, DLine, DL) - 2)
                    DLine = ""
                Else
                    DField = ""
                    DLine = ""
                End If
            End If
        Else
            ' Unquoted field. The +1 skip again assumes a one-character delimiter.
            If InStr(DLine, Dx) >= 1 Then
                If InStr(DLine, Dx) > 1 Then
                    ' Middle fields keep their surrounding spaces; only the final unquoted field
                    ' is trimmed below.
                    DField = Mid(DLine, 1, InStr(DLine, Dx) - 1)
                    DLine = Mid(DLine, InStr(DLine, Dx) + 1)
                Else
                    DField = ""
                    DLine = Mid(DLine, InStr(DLine, Dx) + 1)
                End If
            Else
                ' No delimiter is left, so the rest of the line is the final field and the loop in
                ' the caller ends.
                DField = Trim(DLine)
                DLine = ""
            End If
        End If
    End Sub

End Module
