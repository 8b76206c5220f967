Imports System.IO
Imports System.Data.OleDb
Imports System.Xml
Partial Module Module1

    ''' <summary>
    ''' Rewrites File_In line by line for every FS_Streamline row whose first column equals
    ''' SettingsSet. Columns 1 to 3 of the row locate a key text whose line supplies a value
    ''' (columns 4 to 5). Columns 6 to 8 locate target lines, which get that value appended after
    ''' the column in column 9. Any error ends the routine silently.
    ''' </summary>
    Public Sub StreamLine(ByVal File_In As String, ByVal SettingsSet As String)
        Dim ds_Line As New DataSet("FS_Streamline")
        Dim File_OUT As String
        Dim Control_Line As String
        Try
            ' The working copy sits beside the input with a suffix appended to the full name; it
            ' is copied back over File_In and deleted after each pass.
            File_OUT = File_In & 111
            ds_Line.ReadXml(RootDirectory + "\SetFiles\FS_Streamline.xml")
            Dim dt6 As DataTable = ds_Line.Tables("Line")
            Dim dr6 As DataRow = dt6.NewRow
            For Each dr6 In dt6.Rows
                Dim New_Line As String
                Dim New_Line2 As String
                Dim pad_line As String
                Dim Replace_Value As String
                ' Several matching rows each run a full pass, and each pass reads the result of
                ' the previous one.
                If dr6(0) = SettingsSet Then
                    FileOpen(1, File_In, OpenMode.Input)
                    FileOpen(2, File_OUT, OpenMode.Output)
                    Do Until EOF(1)
                        Control_Line = LineInput(1)
                        ' Padding with 300 spaces lets Mid read fixed columns past the real end of
                        ' a short line, so those columns compare as spaces instead of as a shorter
                        ' string.
                        pad_line = Control_Line & Space(300)
                        ' Replace_Value keeps its last captured value across lines, so a key line
                        ' must come before the target lines it feeds; a target found before any
                        ' key line gets only the padding.
                        If Mid(pad_line, dr6(1), dr6(2)) = dr6(3) Then Replace_Value = Mid(pad_line, dr6(4), dr6(5))
                        If Mid(pad_line, dr6(6), dr6(7)) = dr6(8) Then
                            New_Line = Mid(pad_line, dr6(6), dr6(7))
                            ' The value goes right after column dr6(9): with dr6(9)=40 and a
                            ' 25-character line, 15 spaces are added and the value starts at
                            ' column 41; a line longer than 40 is written unchanged.
                            If (CInt(dr6(9)) - Len(Control_Line)) >= 0 Then
                                Control_Line = Control_Line & Space(CInt(dr6(9)) - Len(Control_Line)) & Replace_Value
                            End If
                        End If
                        PrintLine(2, Control_Line)
                    Loop
                    FileClose(2)
                    FileClose(1)
                    ' Copy-then-delete replaces the input in place; both file numbers must already
                    ' be closed at this point.
                    FileCopy(File_OUT, File_In)
                    Kill(File_OUT)
                End If
            Next
            ds_Line.Clear()
        Catch ex As Exception
            FileClose(2, 1)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the generated document outfile as one database row. The connection string comes from
    ''' FSI_Connection.xml, the whole file text goes into file_load, and five heading label values
    ''' go into fs_field1 to fs_field5; infile and filetype play no part in what is stored.
    ''' </summary>
    Public Sub DB_XML_Reports(ByVal filetype As String, ByVal infile As String, ByVal outfile As String)
        Dim x1, x2, x3, x4, x5 As Integer
        Dim ds_connection As New DataSet("FSI_Connections")
        Dim Db_Connect As String
        Dim cm As OleDbCommand
        Dim recs As Integer
        Dim tmp_str As String
        Dim dr6 As DataRow
        Dim strSQL As String
        Dim strStoreSQL As String
        Dim dt6 As DataTable
        Dim file_array() As String
        Dim Field1, Field2, Field3, Field4, Field5, Field6 As String
        Dim Cnt As Integer
        Dim reader As XmlTextReader
        Dim numchars As Integer
        Dim date_insider, Summary_File As String
        Dim Mid_File As String
        Dim Summary_File_Only As String
        Try
            ds_connection.ReadXml(RootDirectory + "\SetFiles\FSI_Connection.xml")
            dt6 = ds_connection.Tables("Connections")
            dr6 = dt6.NewRow
            ' The last Connections row that matches Connect_Code wins; with no match, Db_Connect
            ' stays unset.
            For Each dr6 In dt6.Rows
                If dr6(0) = Connect_Code Then
                    ' Column 2 flags whether column 3 is used as it is or is passed through
                    ' Decript first.
                    If dr6(2) = "False" Then
                        Db_Connect = dr6(3)
                    Else
                        Db_Connect = Decript(dr6(3))
                    End If
                End If
            Next
            ds_connection.Clear()
        Catch ex As Exception
            ' Read failures are only logged, and only when GenerateLog is set; the routine then
            ' still tries to open the database.
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "DB_Export")
                PrintLine(12, Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        End Try

        cm = New OleDbCommand
        cm.CommandType = CommandType.Text
        cm.Connection = New OleDbConnection(Db_Connect)
        Try
            reader = Nothing
            Dim c_date, c_doc_nbr, addr_code As String
            ' Year, month, day, hour, minute, second and millisecond, separated by underscores and
            ' not zero-padded, make each document number distinct.
            c_date = "_" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute & "_" & Now.Second & "_" & Now.Millisecond
            cm.Connection.Open()
            Dim tablename As String

            Dim file_name As String
            Dim short_file_name As String
            tablename = "fsidoc"
            Mid_File = Mid(infile, InStrRev(infile, "\") + 1)
            short_file_name = Mid(outfile, InStrRev(outfile, "\") + 1)
            Dim fline_data As String
            fline_data = ""
            ' Do…Loop Until reads before it tests EOF, so an empty file makes LineInput fail, and
            ' the catch below ends the routine with nothing stored.
            FileOpen(3, outfile, OpenMode.Input)
            Do
                tmp_str = LineInput(3)
                ' Each line is stored with a CR LF after it, including the last line.
                fline_data = fline_data & tmp_str & vbCr & vbLf
            Loop Until EOF(3)
            FileClose(3)
            'read in all generated data for file
            Dim end_no As Integer
            ' Keeps only the part before the first dot: a file named rep.v1.xml gives the doc_name
            ' rep.
            If InStr(short_file_name, ".") > 0 Then
                short_file_name = Mid(short_file_name, 1, InStr(short_file_name, ".") - 1)
            End If
            ' An OVR prefix makes every document share the doc number ID000, so the UPDATE below
            ' matches earlier rows with the same doc_name; otherwise the timestamp number is new
            ' and the UPDATE finds nothing.
            If Mid(setting_val, 1, 3) = "OVR" Then
                c_doc_nbr = "ID000"
            Else
                c_doc_nbr = "ID" & c_date
            End If
            addr_code = setting_val
            FileOpen(3, outfile, OpenMode.Input)
            Dim count As Integer
            Dim heading_where As Boolean
            count = 0
            ' A second pass over the same file reads up to the line holding </heading>; lines
            ' before <heading> are ignored.
            Do
                tmp_str = LineInput(3)
                If InStr(tmp_str, "<heading>") > 0 Then heading_where = True
                If InStr(tmp_str, "</heading>") > 0 Then Exit Do
                ' Of the _Lbl lines inside the heading, the first is skipped and the second to
                ' sixth fill Field1 to Field5; later lines are ignored, and fields left without a
                ' label stay Nothing.
                If heading_where And InStr(tmp_str, "_Lbl") <> 0 Then
                    count = count + 1
                    If count = 2 And InStr(tmp_str, "</") > 0 Then
                        ' Takes the text before the first closing tag, then keeps only what
                        ' follows the last >: the line <a_Lbl>Total</a_Lbl> yields Total.
                        Field1 = Mid(tmp_str, 1, InStr(tmp_str, "</") - 1)
                        If Len(Mid(Field1, InStrRev(Field1, ">"))) > 1 Then
                            Field1 = Mid(Field1, InStrRev(Field1, ">") + 1)
                        End If
                    End If
                    If count = 3 And InStr(tmp_str, "</") > 0 Then
                        Field2 = Mid(tmp_str, 1, InStr(tmp_str, "</") - 1)
                        If Len(Mid(Field2, InStrRev(Field2, ">"))) > 1 Then
                            Field2 = Mid(Field2, InStrRev(Field2, ">") + 1)
                        End If
                    End If
                    If count = 4 And InStr(tmp_str, "</") > 0 Then
                        Field3 = Mid(tmp_str, 1, InStr(tmp_str, "</") - 1)
                        If Len(Mid(Field3, InStrRev(Field3, ">"))) > 1 Then
                            Field3 = Mid(Field3, InStrRev(Field3, ">") + 1)
                        End If
                    End If
                    If count = 5 And InStr(tmp_str, "</") > 0 Then
                        Field4 = Mid(tmp_str, 1, InStr(tmp_str, "</") - 1)
                        If Len(Mid(Field4, InStrRev(Field4, ">"))) > 1 Then
                            Field4 = Mid(Field4, InStrRev(Field4, ">") + 1)
                        End If
                    End If
                    If count = 6 And InStr(tmp_str, "</") > 0 Then
                        Field5 = Mid(tmp_str, 1, InStr(tmp_str, "</") - 1)
                        If Len(Mid(Field5, InStrRev(Field5, ">"))) > 1 Then
                            Field5 = Mid(Field5, InStrRev(Field5, ">") + 1)
                        End If
                    End If
                End If
            Loop Until EOF(3)
            FileClose(3)

            ' OleDb parameters are positional, so the array order below must match the ? order
            ' exactly, with doc_name and doc_nbr repeated at the end for the WHERE clause.
            strStoreSQL = "UPDATE " & tablename & " SET [fs_date] = ?, [doc_name] = ?, [doc_nbr] = ?, [addr_code] = ?, [file_load] = ?, [fs_field1] = ?, [fs_field2] = ?, [fs_field3] = ?, [fs_field4] = ?, [fs_field5] = ? WHERE [doc_name] = ? " & "and [doc_nbr] = ?"
            cm.CommandText = strStoreSQL
            cm.Parameters.Clear()
            For Each par_value As String In New String() {CStr(Now()), short_file_name, c_doc_nbr, addr_code, fline_data, Field1, Field2, Field3, Field4, Field5, short_file_name, c_doc_nbr}
                ' Appending an empty string turns unset fields into empty text rather than null
                ' values.
                cm.Parameters.Add(New OleDbParameter("?", par_value & ""))
            Next
            recs = cm.ExecuteNonQuery()

            If recs = 0 Then
                strStoreSQL = "INSERT INTO " & tablename & " ([fs_date],[doc_name],[doc_nbr],[addr_code],[file_load],[fs_field1],[fs_field2],[fs_field3],[fs_field4],[fs_field5]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
                cm.CommandText = strStoreSQL
                cm.Parameters.Clear()
                For Each par_value As String In New String() {CStr(Now()), short_file_name, c_doc_nbr, addr_code, fline_data, Field1, Field2, Field3, Field4, Field5}
                    cm.Parameters.Add(New OleDbParameter("?", par_value & ""))
                Next
                recs = cm.ExecuteNonQuery()
            End If


        Catch ex As Exception
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "DB_XML_Reports")
                PrintLine(12, Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        Finally
            FileClose(3)
            cm.Connection.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Reads Res_FSI.xml and sets VersionFSI from the last character of the third column of the
    ''' Val_100 row; any other character, or an error, leaves VersionFSI unchanged.
    ''' </summary>
    Sub FSI_Version()
        Dim FS_data As DataSet
        Dim token_file As String
        Dim source As New DataSet
        FS_data = New DataSet
        Try
            token_file = RootDirectory + "\SetFiles\Res_FSI.xml"
            source.ReadXml(token_file)
            Dim dt1 As DataTable = source.Tables("Set_Row")
            Dim dr1 As DataRow = dt1.NewRow
            For Each dr1 In dt1.Rows
                If dr1(0) = "Val_100" Then
                    If Right(dr1(2), 1) = "C" Then VersionFSI = "FSIClient"
                    If Right(dr1(2), 1) = "D" Then VersionFSI = "StdClient"
                    If Right(dr1(2), 1) = "E" Then VersionFSI = "Server"
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the named column from the row whose Parameters_Use is Runtime. A missing file, row
    ''' or column, or any read error, returns Nothing; with several Runtime rows the last one wins.
    ''' </summary>
    Public Function GetFSISetting(ByVal par_name As String) As String
        Dim y, x As Integer
        Dim dt1 As DataTable
        Try
            Dim FI As Object = New FileInfo(FSI_Parameters)
            If FI.Exists = True Then
                Dim source As DataSet
                source = New DataSet
                source.ReadXml(FSI_Parameters)
                dt1 = source.Tables("Parameters")
                Dim dr1 As DataRow = dt1.NewRow
                For Each dr1 In dt1.Rows
                    'get row that contains parameters used for runtime
                    If dr1("Parameters_Use") = "Runtime" Then
                        'find value of requested parameter 
                        For x = 0 To dt1.Columns.Count - 1
                            If dt1.Columns(x).ColumnName = par_name Then GetFSISetting = dr1(x)
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Sets the named column in every Runtime row and rewrites the whole parameter file with
    ''' WriteXml. Nothing is written when the file is missing, and an unknown column name still
    ''' rewrites the file with no value changed.
    ''' </summary>
    Public Sub SaveFSISetting(ByVal par_name As String, ByVal par_val As String)
        Dim x As Integer
        Dim dt1 As DataTable
        Try
            Dim FI As Object = New FileInfo(FSI_Parameters)
            If FI.Exists = True Then
                Dim source As DataSet
                source = New DataSet
                source.ReadXml(FSI_Parameters)
                dt1 = source.Tables("Parameters")
                Dim dr1 As DataRow = dt1.NewRow
                For Each dr1 In dt1.Rows
                    'get row that contains parameters used for runtime
                    If dr1("Parameters_Use") = "Runtime" Then
                        'find value of requested parameter 
                        For x = 0 To dt1.Columns.Count - 1
                            If dt1.Columns(x).ColumnName = par_name Then dr1(x) = par_val
                        Next
                    End If
                Next
                source.WriteXml(FSI_Parameters)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Inserts 15 blank lines before each line that contains the title, footer or column-label text
    ''' from ST, but only when some ST entry has the label doc_nbr; the file is rebuilt through a
    ''' temporary copy that is then copied back over filex1.
    ''' </summary>
    Public Sub AddBlankLines(ByRef filex1 As String)
        Dim z1, z2 As Integer
        Dim filex2 As String
        Dim Data_In As String
        Dim LineLabels As Boolean = False
        Dim average_select As String
        'add blank lines
        Dim labels_select As String
        Dim line_text As String
        Dim title_select As String
        Dim footer_select As String
        ' Index 0 is never examined, and a later entry of the same type overwrites an earlier one,
        ' so only the last Title, FooterPivot and ColumnsLabels texts are used.
        For z1 = 1 To UBound(ST)
            If ST(z1).selLabel = "doc_nbr" Then LineLabels = True
            If ST(z1).SelType = "Title" Then title_select = ST(z1).SelText
            If ST(z1).SelType = "FooterPivot" Then footer_select = ST(z1).SelText
            If ST(z1).SelType = "ColumnsLabels" Then labels_select = ST(z1).SelText
        Next
        If LineLabels Then
            Try
                ' RndVal keeps this temporary name apart from others in the InputFiles folder; the
                ' file is deleted after it is copied back.
                filex2 = RootDirectory & "\InputFiles\tmpdoc" & RndVal & ".txt"
                FileOpen(5, filex1, OpenMode.Input)
                FileOpen(6, filex2, OpenMode.Output)
                ' The first five lines are copied unchanged and never get blank lines; a file
                ' shorter than five lines fails here and the catch ends the routine.
                For z1 = 1 To 5
                    Data_In = LineInput(5)
                    PrintLine(6, Data_In)
                Next
                Do Until EOF(5)
                    Data_In = LineInput(5)
                    ' The length test is needed because InStr finds an empty search text at
                    ' position 1, which would pad every line.
                    If InStr(Data_In, title_select) > 0 And Len(title_select) > 0 Then
                        For z2 = 1 To 15
                            PrintLine(6, "")
                        Next
                    End If
                    If InStr(Data_In, footer_select) > 0 And Len(footer_select) > 0 Then
                        For z2 = 1 To 15
                            PrintLine(6, "")
                        Next
                    End If
                    ' The three checks are independent, so a line matching all three selectors
                    ' gets 45 blank lines before it.
                    If InStr(Data_In, labels_select) > 0 And Len(labels_select) > 0 Then
                        For z2 = 1 To 15
                            PrintLine(6, "")
                        Next
                    End If
                    PrintLine(6, Data_In)
                Loop
                FileClose(5)
                FileClose(6)
                FileCopy(filex2, filex1)
                Kill(filex2)
            Catch ex As Exception
            Finally
                FileClose(5)
                FileClose(6)
                If File.Exists(filex2) Then File.Delete(filex2)
            End Try
        End If   ' end add blank lines
    End Sub
End Module
