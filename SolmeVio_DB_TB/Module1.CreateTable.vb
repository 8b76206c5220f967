' Loads an XML file with heading, detail and footer sections into database tables over OLE DB,
' using a connection string from FSI_Connection.xml and a table name taken from the log output
' file. An optional definition file supplies labels, proposed types and key flags. Three passes
' over one XML copy collect column names, infer a type per column, and load header, detail and
' footer rows into DataTables linked by a heading counter; each pass needs the arrays the earlier
' one filled. The table is then dropped, recreated and filled with INSERTs, and when FS_Column is
' "yes" an "_APP" table is also updated and appended to.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OleDb
Imports System.Xml
Imports System.IO

Partial Module Module1

    ''' <summary>
    ''' Takes no arguments and returns nothing. Every input comes from module-level values such as
    ''' Connect_Code, Log_output_file, XMLFileOutput_Fin, XMLFileOutput and RootDirectory. Every
    ''' outcome is either a database change or a line in LogRuntime when GenerateLog is set. Reading
    ''' FSI_Connection.xml and opening Db_Connection sit outside any Try, so failures there leave
    ''' the method as exceptions. Most later failures are logged and swallowed.
    ''' </summary>
    Public Sub Create_Table()
        ' Field arrays hold the column names of each section. The matching type arrays hold
        ' "String", "Integer", "Double", "Date", or "" while the type is undecided. Each type slot
        ' lines up by index with its field slot.
        Dim Type_Field(), Head_Field(), Det_Field(), Det_Type(), Foot_Field(), Foot_Type() As String
        ' Value arrays hold the text of one section instance at a time. They are re-dimensioned to
        ' the field count each time that section opens.
        Dim Head_Values(), Det_Values(), Foot_Values() As String
        Dim Record_File_Def As DataTable

        ' Head_Name, XTra and FS_Timestamp hold the name of the current element inside heading,
        ' detail_values and footer. They are the keys used to place each text value into the right
        ' slot of a value array.
        Dim XTra, FS_Timestamp, Head_Name As String
        ' head_sql here and the Head_sql used below are the same variable, since VB names are not
        ' case-sensitive. It holds the section being read: "heading", "detail_labels",
        ' "detail_values", "footer" or "none".
        Dim activate_sql, head_sql, foot_sql, foot_where, sql_command, export_string, sql_cmd2 As String
        Dim intRecordsAffected As Integer
        ' head_created collects the column definitions for CREATE TABLE, and Create_tbl collects
        ' the matching column list for INSERT. New_Rec is the name of the append table.
        Dim head_created, Create_tbl, New_Rec As String
        Dim cv_i, i, r, g As Integer
        Dim r_Header, r_Detail, r_Footer As System.Data.DataRow
        Dim dsImport, DataSet_Type As System.Data.DataSet
        ' SR_Table is reopened for each of the three passes over XMLFileOutput. A Finally block
        ' near the end closes the last one.
        Dim SR_Table As System.Xml.XmlTextReader = Nothing
        ' The three in-memory tables hold one row per heading, detail_values and footer section.
        ' The rows are joined later through their ID columns.
        Dim Header_Table, DetailTable, FooterTable As DataTable
        ' Unq_Err counts failed inserts into the append table. Dupl_Err_N counts the failures
        ' whose message looks like a duplicate key, and Dupl_Err_M keeps the last such message;
        ' both counters start at 0 because VB initialises numeric locals.
        Dim Unq_Err As Integer
        Dim Parent_tb As String
        Dim hd_cv_i As Integer
        Dim ex_str As String
        Dim bl_2 As Boolean
        Dim Dupl_Err_N As Integer
        Dim Dupl_Err_M As String
        ' FS_Column and ignore_up are "yes"/"no" switches read from the definition file. dupl_mt
        ' is the comma-separated list of key labels taken from it.
        Dim FS_Column, dupl_mt, ignore_up As String

        Dim intRecords, ii As Integer
        Dim bl_3 As Boolean
        Dim row As System.Data.DataRow


        ' Each field and value array starts with one slot at index 0 that stays empty. Entries are
        ' appended by growing the array and writing at the new upper bound, so real entries run
        ' from 1 to UBound and every loop over them starts at 1.
        Head_Field = New String(0) {}
        Det_Field = New String(0) {}
        Foot_Field = New String(0) {}
        Head_Values = New String(0) {}
        Det_Values = New String(0) {}
        Foot_Values = New String(0) {}
        Type_Field = New String(0) {}
        Det_Type = New String(0) {}
        Foot_Type = New String(0) {}
        dsImport = New System.Data.DataSet                  ' Function DataSet
        Header_Table = New DataTable("HeaderTable")
        DetailTable = New DataTable("DetailTable")
        FooterTable = New DataTable("FooterTable")

        ' Incremented once per heading element in the third pass and stamped on every header,
        ' detail and footer row built after it. This is how rows of the same section instance are
        ' joined later; rows seen before any heading get 0.
        hd_cv_i = 0            'Header rows status


        DataSet_Type = New DataSet("FSI_Connections")
        ' The connections file must exist and hold a table named Connections. A missing file
        ' raises out of the method because this read is not inside a Try.
        DataSet_Type.ReadXml(RootDirectory & "\SetFiles\FSI_Connection.xml")
        Record_File_Def = DataSet_Type.Tables("Connections")
        row = Record_File_Def.NewRow()

        ' Column 0 is compared with Connect_Code, and column 3 holds the connection string. When
        ' several rows match, the last one wins; when none match, activate_sql stays unset and the
        ' connection below has no connection string.
        For Each row In Record_File_Def.Rows
            If row.Item(0) = Connect_Code Then
                ' Column 2 acts as a flag. The exact text "False" means the stored string is used
                ' as it is; any other value means it is passed through Decript first.
                If row.Item(2) = "False" Then
                    activate_sql = CStr(row.Item(3))
                Else
                    activate_sql = Decript(CStr(row.Item(3)))
                End If
            End If
        Next

        DataSet_Type.Clear()
        ' Db_Connection stays open until the last line. The commands below do not use it; each
        ' opens its own OleDbConnection from the same activate_sql.
        Dim Db_Connection As New OleDbConnection(activate_sql)
        Db_Connection.Open()

        Try
            ' The table name is the file-name part of Log_output_file, cut at its first dot. For
            ' "C:\out\Sales.2.log", InStrRev finds the last backslash, Mid gives "Sales.2.log" and
            ' the cut gives "Sales". With no backslash, InStrRev returns 0 and the whole string is
            ' kept.
            Parent_tb = Mid(Log_output_file, InStrRev(Log_output_file, "\") + 1)
            If InStr(Parent_tb, ".") > 0 Then
                Dim Stng_Var As String
                Stng_Var = Mid(Parent_tb, 1, InStr(Parent_tb, ".") - 1)
                Parent_tb = BlankOff(Stng_Var)
            End If
            ' BlankOff runs on the name whether or not a dot was found, so names without an
            ' extension go through it too.
            Parent_tb = BlankOff(Parent_tb)


            ' Every reader below opens XMLFileOutput, so the three passes work on this copy of
            ' XMLFileOutput_Fin, which is overwritten on each call. A copy failure jumps to the
            ' first Catch.
            FileCopy(XMLFileOutput_Fin, XMLFileOutput)

            Dim drinfo As String
            drinfo = "ffff"
            Dim oSourceFolderInfo As System.IO.FileInfo
            oSourceFolderInfo = New System.IO.FileInfo(drinfo)

            Dim tab_is_ready As Boolean

            Dim data_set_name As String
            Dim data_tables As System.Data.DataTable
            Dim data_table As System.Data.DataRow
            ' Create a new DataSet.
            Dim data_set As DataSet = New DataSet("DataSet_Type")

            ' The definition file is looked up by table name under
            ' RootDirectory\DataType\TableType. tab_is_ready records whether it was found.
            data_set_name = RootDirectory & "\DataType\TableType\" & Parent_tb & ".xml"
            tab_is_ready = False
            oSourceFolderInfo = New System.IO.FileInfo(data_set_name)

            ' Without the file, data_set has no tables and the loops below do nothing. DLbl and
            ' DDet then keep their single empty slot, FS_Column and ignore_up stay "no", and
            ' dupl_mt stays empty.
            If oSourceFolderInfo.Exists Then
                data_set.ReadXml(data_set_name)
                tab_is_ready = True
            End If
            data_tables = New DataTable("DataSetFile")

            DDet = New String(0) {}
            DLbl = New String(0) {}
            FS_Column = "no"
            ignore_up = "no"
            dupl_mt = ""

            ' Each row of every table in the definition file gives one label (column 0) and its
            ' proposed type (column 1). A row whose column 2 equals True adds its label to
            ' dupl_mt. Columns 3 and 4 are read on every row, so the last row decides FS_Column
            ' and ignore_up.
            For Each data_tables In data_set.Tables
                For Each data_table In data_tables.Rows
                    ' Unlike the field arrays, DLbl and DDet are written at the current upper
                    ' bound and then grown. Their entries therefore run from 0, and the last slot
                    ' is always left empty.
                    DLbl(UBound(DLbl, 1)) = data_table.Item(0)
                    DDet(UBound(DDet, 1)) = data_table.Item(1)
                    If data_table.Item(2) = True Then dupl_mt = dupl_mt & data_table.Item(0) & ","

                    FS_Column = data_table.Item(3)
                    ignore_up = data_table.Item(4)

                    ReDim Preserve DLbl(UBound(DLbl, 1) + 1)
                    ReDim Preserve DDet(UBound(DDet, 1) + 1)
                Next data_table
            Next data_tables
            ' Drops the trailing comma left by the loop, so "Id,Code," becomes "Id,Code".
            If Len(dupl_mt) > 0 Then
                If Mid(dupl_mt, Len(dupl_mt), 1) = "," Then dupl_mt = Mid(dupl_mt, 1, Len(dupl_mt) - 1)
            End If
            If oSourceFolderInfo.Exists Then data_set.Dispose()
            ' Maps the definition's SQL-style names to the names used by inference: "varchar" to
            ' "String", "integer" to "Integer", "decimal" or "Decimal" to "Double", and "date" to
            ' "Date". Any other text passes through unchanged.
            For cv_i = 0 To UBound(DDet, 1)
                If DDet(cv_i) = "varchar" Then DDet(cv_i) = "String"
                If DDet(cv_i) = "integer" Then DDet(cv_i) = "Integer"
                If DDet(cv_i) = "decimal" Or DDet(cv_i) = "Decimal" Then DDet(cv_i) = "Double"
                If DDet(cv_i) = "date" Then DDet(cv_i) = "Date"
            Next cv_i
            ' First pass. Only element and text nodes are acted on, and whitespace arrives as
            ' separate node types, so keeping all whitespace does not change which fields are
            ' found. The resolver is cleared so no external resources are fetched while reading.
            SR_Table = New XmlTextReader(XMLFileOutput)
            SR_Table.XmlResolver = Nothing
            SR_Table.WhitespaceHandling = WhitespaceHandling.All
            Do While SR_Table.Read()
                Select Case SR_Table.NodeType
                    Case XmlNodeType.Element
                        ' Opening heading, detail_labels or footer sets the section, and the
                        ' matching end tag resets it to "none". Text outside those sections is
                        ' therefore ignored.
                        If SR_Table.Name = "heading" Then Head_sql = "heading"
                        ' bl_2 is recomputed on every element, so it only describes the most
                        ' recent opening element. Inside heading it marks elements whose names
                        ' contain "_Lbl"; their text becomes a header column name.
                        If Head_sql = "heading" And InStr(SR_Table.Name.ToString, "_Lbl") > 0 Then bl_2 = True Else bl_2 = False
                        If SR_Table.Name = "detail_labels" Then Head_sql = "detail_labels"
                        If SR_Table.Name = "footer" Then Head_sql = "footer"
                        If Head_sql = "footer" And InStr(SR_Table.Name.ToString, "_Lbl") > 0 Then bl_3 = True Else bl_3 = False

                    Case XmlNodeType.Text
                        ' Header and footer column names come from the text of their _Lbl
                        ' elements, while in detail_labels every text node becomes a detail column
                        ' name. The column is named from the label's text, not from its tag.
                        If Head_sql = "heading" And bl_2 = True Then
                            ReDim Preserve Head_Field(UBound(Head_Field, 1) + 1)
                            Head_Field(UBound(Head_Field, 1)) = BlankOff(SR_Table.Value)
                        End If
                        If Head_sql = "detail_labels" Then
                            ReDim Preserve Det_Field(UBound(Det_Field, 1) + 1)
                            Det_Field(UBound(Det_Field, 1)) = BlankOff(SR_Table.Value)
                        End If
                        If Head_sql = "footer" And bl_3 = True Then
                            ReDim Preserve Foot_Field(UBound(Foot_Field, 1) + 1)
                            Foot_Field(UBound(Foot_Field, 1)) = BlankOff(SR_Table.Value)
                        End If

                    ' Declaration and document nodes are listed only so they fall through without
                    ' action.
                    Case XmlNodeType.XmlDeclaration
                    Case XmlNodeType.Document

                    Case XmlNodeType.EndElement
                        ' The first closing subreport ends this pass, so columns are taken only
                        ' from the part of the file before it. The later passes read to the end of
                        ' the file.
                        If SR_Table.Name = "subreport" Then Exit Do
                        If SR_Table.Name = "heading" Then Head_sql = "none"
                        If SR_Table.Name = "detail_labels" Then Head_sql = "none"
                        If SR_Table.Name = "footer" Then Head_sql = "none"
                End Select
            Loop
            SR_Table.Close()
            ' Second pass. The file is reopened from the start to infer a type for every column
            ' from its values. Significant whitespace is used here and in the third pass.
            SR_Table = New XmlTextReader(XMLFileOutput)
            SR_Table.XmlResolver = Nothing
            SR_Table.WhitespaceHandling = WhitespaceHandling.Significant

            ' Type arrays get the same bounds as the field arrays, so an index means the same
            ' column in both.
            ReDim Type_Field(UBound(Head_Field, 1))
            ReDim Det_Type(UBound(Det_Field, 1))
            ReDim Foot_Type(UBound(Foot_Field, 1))

            ' Empty text means no type has been decided yet. The rules below only move a column
            ' toward wider types, and once a column is "String" no rule turns it back.
            For i = 1 To UBound(Head_Field, 1)
                Type_Field(i) = ""
            Next i

            For i = 1 To UBound(Det_Field, 1)
                Det_Type(i) = ""
            Next i

            For i = 1 To UBound(Foot_Field, 1)
                Foot_Type(i) = ""
            Next i

            Do While SR_Table.Read()
                Select Case SR_Table.NodeType 'see what kind of node we have
                    Case XmlNodeType.Element

                        ' Opening heading starts a fresh Head_Values sized to the header columns,
                        ' so values from one heading never carry into the next. Type_Field keeps
                        ' what earlier headings decided.
                        If SR_Table.Name = "heading" Then
                            Head_sql = "heading"
                            ReDim Head_Values(UBound(Head_Field, 1))
                        End If
                        If Head_sql = "heading" And InStr(SR_Table.Name.ToString, "_Lbl") > 0 Then
                            bl_2 = True
                        Else
                            bl_2 = False
                            ' Head_Name and FS_Timestamp are set on every element that is not a
                            ' label, but they are only read while the section is heading or footer
                            ' respectively.
                            Head_Name = SR_Table.Name
                        End If
                        ' Values are matched by element name. Inside detail_values, each element's
                        ' name is held in XTra and compared with the detail column names when its
                        ' text arrives.
                        If SR_Table.Name = "detail_values" Then
                            Head_sql = "detail_values"
                            ReDim Det_Values(UBound(Det_Field, 1))
                        End If
                        If Head_sql = "detail_values" Then XTra = SR_Table.Name
                        If SR_Table.Name = "footer" Then
                            Head_sql = "footer"
                            ReDim Foot_Values(UBound(Foot_Field, 1))
                        End If
                        If Head_sql = "footer" And InStr(SR_Table.Name.ToString, "_Lbl") > 0 Then       ' Try not to include on the test any footer _Lbl labels from the LBL table
                            bl_3 = True
                        Else
                            bl_3 = False
                            FS_Timestamp = SR_Table.Name
                        End If

                    Case XmlNodeType.Text
                        ' A value is stored only when its element name equals a column name
                        ' exactly. Text whose element matches no column is dropped, and a column
                        ' whose element never appears keeps Nothing.
                        If Head_sql = "heading" And bl_2 = False Then
                            'To complete Head_Values table
                            For cv_i = 1 To UBound(Head_Field, 1)
                                If Head_Name = Head_Field(cv_i) Then
                                    Head_Values(cv_i) = SR_Table.Value
                                End If
                            Next cv_i
                        End If

                        If Head_sql = "detail_values" Then
                            For cv_i = 1 To UBound(Det_Field, 1)
                                If XTra = Det_Field(cv_i) Then
                                    Det_Values(cv_i) = SR_Table.Value
                                End If
                            Next
                        End If

                        If Head_sql = "footer" And bl_3 = False Then
                            For cv_i = 1 To UBound(Foot_Field, 1)
                                If FS_Timestamp = Foot_Field(cv_i) Then
                                    Foot_Values(cv_i) = SR_Table.Value
                                End If
                            Next cv_i
                        End If

                    Case XmlNodeType.XmlDeclaration
                    Case XmlNodeType.Document

                    Case XmlNodeType.EndElement
                        ' Type inference runs each time a heading closes, over that heading's
                        ' values. Because Type_Field persists across headings, the final type has
                        ' to fit every heading in the file.
                        If SR_Table.Name = "heading" Then
                            Head_sql = "none"

                            For cv_i = 1 To UBound(Head_Values, 1)
                                ' A value that is neither numeric nor a date makes the column
                                ' "String" at once. This includes an empty value and one left as
                                ' Nothing.
                                If Not IsNumeric(Head_Values(cv_i)) And Not IsDate(Head_Values(cv_i)) Then
                                    Type_Field(cv_i) = "String"
                                End If
                                If Len(Trim(Head_Values(cv_i))) > 0 Then
                                    ' A trimmed value whose last character is not a digit is
                                    ' treated as text, so any value ending in a letter or symbol
                                    ' makes the column "String".
                                    If InStr("0123456789", Mid(Trim(Head_Values(cv_i)), (Len(Trim(Head_Values(cv_i)))))) = 0 Then Type_Field(cv_i) = "String"
                                    ' Values longer than 18 characters become "String" whatever
                                    ' the inner length test finds.
                                    If Len(Head_Values(cv_i)) > 18 Then
                                        Type_Field(cv_i) = "String"
                                        If InStr(Head_Values(cv_i), ".") = 0 And InStr(Head_Values(cv_i), ",") = 0 Then
                                            If Len(Head_Values(cv_i)) > 11 Then Type_Field(cv_i) = "String"
                                        End If
                                    End If
                                End If
                                ' For numbers still open, a whole value with no comma or point
                                ' within -2147483647..2147483647 counts as "Integer", and anything
                                ' else as "Double". "42" gives Integer, and a later "3.5" in the
                                ' same column turns it into Double. "3000000000" is whole but out
                                ' of range, so it counts as Double.
                                If IsNumeric(Head_Values(cv_i)) And Type_Field(cv_i) <> "String" Then
                                    Dim data_type As String
                                    data_type = "Double"
                                    ' CLng rounds to a whole number, so comparing it with CDbl
                                    ' separates whole values from fractions. For "0.5", CLng gives
                                    ' 0 and CDbl gives 0.5, so data_type stays "Double".
                                    If CLng(Head_Values(cv_i)) = CDbl(Head_Values(cv_i)) And InStr(Head_Values(cv_i), ",") = 0 And _
                                        InStr(Head_Values(cv_i), ".") = 0 Then
                                        If CLng(Head_Values(cv_i)) < 2147483648 And CLng(Head_Values(cv_i)) > -2147483648 Then data_type = "Integer"
                                    End If
                                    ' Merges with what earlier headings decided. "" or "Integer"
                                    ' take the new result, "Double" stays, and a column already
                                    ' marked "Date" turns into "String".
                                    If Type_Field(cv_i) = "" Or Type_Field(cv_i) = "Integer" Then
                                        Type_Field(cv_i) = data_type
                                    ElseIf Type_Field(cv_i) <> "Double" Then
                                        Type_Field(cv_i) = "String"
                                    End If

                                    ' A leading zero not followed by a point or comma marks a code
                                    ' rather than a number. "007" becomes "String", while "0.5"
                                    ' and "0,5" keep their numeric type.
                                    If Len(Trim(Head_Values(cv_i))) >= 2 Then
                                        If Mid(Trim(Head_Values(cv_i)), 1, 1) = "0" And Mid(Trim(Head_Values(cv_i)), 2, 1) <> "." And Mid(Trim(Head_Values(cv_i)), 2, 1) <> "," Then
                                            Type_Field(cv_i) = "String"
                                        End If
                                    End If

                                End If
                                ' Only values containing a slash can make a column "Date". An
                                ' undecided column becomes "Date", and a column that already holds
                                ' another type becomes "String".
                                If InStr(Head_Values(cv_i), "/") <> 0 Then
                                    If IsDate(Head_Values(cv_i)) Then
                                        If Type_Field(cv_i) = "" Then
                                            Type_Field(cv_i) = "Date"
                                        Else
                                            If Type_Field(cv_i) <> "Date" Then Type_Field(cv_i) = "String"
                                        End If
                                    End If
                                End If
                            Next cv_i
                        End If

                        ' Detail values follow the same rules as header values, applied each time
                        ' a detail_values section closes, so a column's type has to fit every
                        ' detail row.
                        If SR_Table.Name = "detail_values" Then
                            Head_sql = "none"

                            For cv_i = 1 To UBound(Det_Values, 1)
                                If Not IsNumeric(Det_Values(cv_i)) And Not IsDate(Det_Values(cv_i)) Then
                                    Det_Type(cv_i) = "String"
                                End If
                                If Len(Trim(Det_Values(cv_i))) > 0 Then
                                    If InStr("0123456789", Mid(Trim(Det_Values(cv_i)), (Len(Trim(Det_Values(cv_i)))))) = 0 Then Det_Type(cv_i) = "String"
                                    If Len(Det_Values(cv_i)) > 18 Then
                                        Det_Type(cv_i) = "String"
                                        If InStr(Det_Values(cv_i), ".") = 0 And InStr(Det_Values(cv_i), ",") = 0 Then
                                            If Len(Det_Values(cv_i)) > 11 Then Det_Type(cv_i) = "String"
                                        End If
                                    End If
                                End If
                                If IsNumeric(Det_Values(cv_i)) And Det_Type(cv_i) <> "String" Then
                                    Dim data_type As String
                                    data_type = "Double"
                                    If CLng(Det_Values(cv_i)) = CDbl(Det_Values(cv_i)) And InStr(Det_Values(cv_i), ",") = 0 And _
                                        InStr(Det_Values(cv_i), ".") = 0 Then
                                        If CLng(Det_Values(cv_i)) < 2147483648 And CLng(Det_Values(cv_i)) > -2147483648 Then data_type = "Integer"
                                    End If
                                    If Det_Type(cv_i) = "" Or Det_Type(cv_i) = "Integer" Then
                                        Det_Type(cv_i) = data_type
                                    ElseIf Det_Type(cv_i) <> "Double" Then
                                        Det_Type(cv_i) = "String"
                                    End If

                                    If Len(Trim(Det_Values(cv_i))) >= 2 Then
                                        If Mid(Trim(Det_Values(cv_i)), 1, 1) = "0" And Mid(Trim(Det_Values(cv_i)), 2, 1) <> "." And Mid(Trim(Det_Values(cv_i)), 2, 1) <> "," Then
                                            Det_Type(cv_i) = "String"
                                        End If
                                    End If

                                End If
                                If InStr(Det_Values(cv_i), "/") <> 0 Then
                                    If IsDate(Det_Values(cv_i)) Then
                                        If Det_Type(cv_i) = "" Then
                                            Det_Type(cv_i) = "Date"
                                        Else
                                            If Det_Type(cv_i) <> "Date" Then Det_Type(cv_i) = "String"
                                        End If
                                    End If
                                End If

                            Next cv_i
                        End If
                        ' Footer rules run in a different order: the slash-date test sits inside
                        ' the numeric branch, and the neither-numeric-nor-date check runs again at
                        ' the end. A slash date in a footer is not numeric, so its column stays
                        ' undecided until the definition file or the "String" default sets it.
                        If SR_Table.Name = "footer" Then
                            Head_sql = "none"

                            For cv_i = 1 To UBound(Foot_Field)
                                If Not IsNumeric(Foot_Values(cv_i)) And Not IsDate(Foot_Values(cv_i)) Then
                                    Foot_Type(cv_i) = "String"
                                End If
                                If Len(Trim(Foot_Values(cv_i))) > 0 Then
                                    If InStr("0123456789", Mid(Trim(Foot_Values(cv_i)), (Len(Trim(Foot_Values(cv_i)))))) = 0 Then Foot_Type(cv_i) = "String"
                                    If Len(Foot_Values(cv_i)) > 18 Then
                                        Foot_Type(cv_i) = "String"
                                        If InStr(Foot_Values(cv_i), ".") = 0 And InStr(Foot_Values(cv_i), ",") = 0 Then
                                            If Len(Foot_Values(cv_i)) > 11 Then Foot_Type(cv_i) = "String"
                                        End If
                                    End If
                                End If
                                If IsNumeric(Foot_Values(cv_i)) And Foot_Type(cv_i) <> "String" Then
                                    Dim data_type As String
                                    data_type = "Double"
                                    If CLng(Foot_Values(cv_i)) = CDbl(Foot_Values(cv_i)) And InStr(Foot_Values(cv_i), ",") = 0 And _
                                        InStr(Foot_Values(cv_i), ".") = 0 Then
                                        If CLng(Foot_Values(cv_i)) < 2147483648 And CLng(Foot_Values(cv_i)) > -2147483648 Then data_type = "Integer"
                                    End If
                                    If Foot_Type(cv_i) = "" Or Foot_Type(cv_i) = "Integer" Then
                                        Foot_Type(cv_i) = data_type
                                    ElseIf Foot_Type(cv_i) <> "Double" Then
                                        Foot_Type(cv_i) = "String"
                                    End If

                                    If Len(Trim(Foot_Values(cv_i))) >= 2 Then
                                        If Mid(Trim(Foot_Values(cv_i)), 1, 1) = "0" And Mid(Trim(Foot_Values(cv_i)), 2, 1) <> "." And Mid(Trim(Foot_Values(cv_i)), 2, 1) <> "," Then
                                            Foot_Type(cv_i) = "String"
                                        End If
                                    End If
                                    If InStr(Foot_Values(cv_i), "/") <> 0 Then
                                        If IsDate(Foot_Values(cv_i)) Then
                                            If Foot_Type(cv_i) = "" Then
                                                Foot_Type(cv_i) = "Date"
                                            Else
                                                If Foot_Type(cv_i) <> "Date" Then Foot_Type(cv_i) = "String"
                                            End If
                                        End If
                                    End If
                                End If
                                If Not IsNumeric(Foot_Values(cv_i)) And Not IsDate(Foot_Values(cv_i)) Then
                                    Foot_Type(cv_i) = "String"
                                End If
                            Next cv_i
                        End If
                End Select
            Loop
            ' Reconciles each inferred type with the definition's proposed type for the column
            ' whose name equals the DLbl label, for header, detail and footer alike. An undecided
            ' column takes the proposal. Otherwise the proposal may widen the type (Integer to
            ' Double or String, Date or Double to String). A proposal that would narrow the type
            ' or change its kind is refused and described in ex_str.
            ex_str = ""
            For ii = 0 To UBound(DDet, 1)
                For i = 1 To UBound(Type_Field, 1)
                    If Head_Field(i) = DLbl(ii) Then
                        ' These checks run one after another, so a type just copied from the
                        ' proposal is then compared with that same proposal and adds no message.
                        If Type_Field(i) = "" Then Type_Field(i) = DDet(ii)
                        ' Inferred "Integer" with proposal "Double" becomes "Double". Inferred
                        ' "Double" with proposal "Integer" stays "Double" and adds a line saying
                        ' Integer is not valid for that field.
                        If Type_Field(i) = "Integer" Then
                            If DDet(ii) = "Double" Or DDet(ii) = "String" Then Type_Field(i) = DDet(ii)
                            If DDet(ii) = "Date" Then ex_str = ex_str & "  The proposed type Date is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                        End If
                        If Type_Field(i) = "Date" Then
                            If DDet(ii) = "String" Then Type_Field(i) = DDet(ii)
                            If DDet(ii) = "Integer" Then ex_str = ex_str & "  The proposed type Integer is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                            If DDet(ii) = "Double" Then ex_str = ex_str & "  The proposed type Decimal is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                        End If
                        If Type_Field(i) = "Double" Then
                            If DDet(ii) = "String" Then Type_Field(i) = DDet(ii)
                            If DDet(ii) = "Integer" Then ex_str = ex_str & "  The proposed type Integer is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                            If DDet(ii) = "Date" Then ex_str = ex_str & "  The proposed type Date is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                        End If
                        ' A "String" column keeps its type against every other proposal; each such
                        ' proposal only adds a message.
                        If Type_Field(i) = "String" Then
                            If DDet(ii) = "Integer" Then ex_str = ex_str & "  The proposed type Integer is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                            If DDet(ii) = "Date" Then ex_str = ex_str & "  The proposed type Date is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                            If DDet(ii) = "Double" Then ex_str = ex_str & "  The proposed type Decimal is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                        End If
                    End If
                Next i
                For i = 1 To UBound(Det_Type, 1)
                    If Det_Field(i) = DLbl(ii) Then
                        If Det_Type(i) = "" Then Det_Type(i) = DDet(ii)
                        If Det_Type(i) = "Integer" Then
                            If DDet(ii) = "Double" Or DDet(ii) = "String" Then Det_Type(i) = DDet(ii)
                            If DDet(ii) = "Date" Then ex_str = ex_str & "  The proposed type Date is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                        End If
                        If Det_Type(i) = "Date" Then
                            If DDet(ii) = "String" Then Det_Type(i) = DDet(ii)
                            If DDet(ii) = "Integer" Then ex_str = ex_str & "  The proposed type Integer is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                            If DDet(ii) = "Double" Then ex_str = ex_str & "  The proposed type Decimal is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                        End If
                        If Det_Type(i) = "Double" Then
                            If DDet(ii) = "String" Then Det_Type(i) = DDet(ii)
                            If DDet(ii) = "Integer" Then ex_str = ex_str & "  The proposed type Integer is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                            If DDet(ii) = "Date" Then ex_str = ex_str & "  The proposed type Date is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                        End If
                        If Det_Type(i) = "String" Then
                            If DDet(ii) = "Integer" Then ex_str = ex_str & "  The proposed type Integer is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                            If DDet(ii) = "Date" Then ex_str = ex_str & "  The proposed type Date is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                            If DDet(ii) = "Double" Then ex_str = ex_str & "  The proposed type Decimal is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                        End If
                    End If
                Next i
                For i = 1 To UBound(Foot_Type, 1)
                    If Foot_Field(i) = DLbl(ii) Then
                        If Foot_Type(i) = "" Then Foot_Type(i) = DDet(ii)
                        If Foot_Type(i) = "Integer" Then
                            If DDet(ii) = "Double" Or DDet(ii) = "String" Then Foot_Type(i) = DDet(ii)
                            If DDet(ii) = "Date" Then ex_str = ex_str & "  The proposed type Date is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                        End If
                        If Foot_Type(i) = "Date" Then
                            If DDet(ii) = "String" Then Foot_Type(i) = DDet(ii)
                            If DDet(ii) = "Integer" Then ex_str = ex_str & "  The proposed type Integer is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                            If DDet(ii) = "Double" Then ex_str = ex_str & "  The proposed type Decimal is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                        End If
                        If Foot_Type(i) = "Double" Then
                            If DDet(ii) = "String" Then Foot_Type(i) = DDet(ii)
                            If DDet(ii) = "Integer" Then ex_str = ex_str & "  The proposed type Integer is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                            If DDet(ii) = "Date" Then ex_str = ex_str & "  The proposed type Date is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                        End If
                        If Foot_Type(i) = "String" Then
                            If DDet(ii) = "Integer" Then ex_str = ex_str & "  The proposed type Integer is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                            If DDet(ii) = "Date" Then ex_str = ex_str & "  The proposed type Date is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                            If DDet(ii) = "Double" Then ex_str = ex_str & "  The proposed type Decimal is not valid for the field: " & DLbl(ii) & "." & vbCr & vbLf
                        End If
                    End If
                Next i
            Next ii

            ' Columns still undecided after inference and the definition file default to "String".
            For i = 1 To UBound(Type_Field, 1)
                If Len(Type_Field(i)) = 0 Then Type_Field(i) = "String"
            Next i
            For i = 1 To UBound(Det_Type, 1)
                If Len(Det_Type(i)) = 0 Then Det_Type(i) = "String"
            Next i
            For i = 1 To UBound(Foot_Type, 1)
                If Len(Foot_Type(i)) = 0 Then Foot_Type(i) = "String"
            Next i

            ' Create Table with all values
            Header_Table.Columns.Add("Header_ID", GetType(System.Int32))
            ' Each table gets an Int32 ID column at ordinal 0, then one column per field in field
            ' order, so column ordinal i matches field index i. The SQL builders below rely on
            ' this when they read rows by number. "Integer" columns are Int64 here, while the
            ' database column is integer.
            For cv_i = 1 To UBound(Head_Field, 1)
                ' A field name repeated within one section makes Columns.Add throw. That leaves
                ' this Try for the first Catch before the DROP statement runs.
                If Type_Field(cv_i) = "" Or Type_Field(cv_i) = "String" Then Header_Table.Columns.Add(Head_Field(cv_i), GetType(System.String))
                If Type_Field(cv_i) = "Double" Then Header_Table.Columns.Add(Head_Field(cv_i), GetType(System.Double))
                If Type_Field(cv_i) = "Integer" Then Header_Table.Columns.Add(Head_Field(cv_i), GetType(System.Int64))
                If Type_Field(cv_i) = "Date" Then Header_Table.Columns.Add(Head_Field(cv_i), GetType(System.DateTime))
            Next cv_i
            dsImport.Tables.Add(Header_Table)

            DetailTable.Columns.Add("Detail_ID", GetType(System.Int32))
            For r = 1 To UBound(Det_Field, 1)
                If Det_Type(r) = "" Or Det_Type(r) = "String" Then DetailTable.Columns.Add(Det_Field(r), GetType(System.String))
                If Det_Type(r) = "Double" Then DetailTable.Columns.Add(Det_Field(r), GetType(System.Double))
                If Det_Type(r) = "Integer" Then DetailTable.Columns.Add(Det_Field(r), GetType(System.Int64))
                If Det_Type(r) = "Date" Then DetailTable.Columns.Add(Det_Field(r), GetType(System.DateTime))
            Next r
            dsImport.Tables.Add(DetailTable)

            FooterTable.Columns.Add("Footer_ID", GetType(System.Int32))
            For cv_i = 1 To UBound(Foot_Field)
                If Foot_Type(cv_i) = "" Or Foot_Type(cv_i) = "String" Then FooterTable.Columns.Add(Foot_Field(cv_i), GetType(System.String))
                If Foot_Type(cv_i) = "Double" Then FooterTable.Columns.Add(Foot_Field(cv_i), GetType(System.Double))
                If Foot_Type(cv_i) = "Integer" Then FooterTable.Columns.Add(Foot_Field(cv_i), GetType(System.Int64))
                If Foot_Type(cv_i) = "Date" Then FooterTable.Columns.Add(Foot_Field(cv_i), GetType(System.DateTime))
            Next cv_i
            dsImport.Tables.Add(FooterTable)

            ' Set up SQL insert commands
            head_created = "([FS_Date] datetime, "
            ' Both strings start with the FS_Date column and list header, detail and footer
            ' columns in that order, each entry ending in ", " that is cut off later. With header
            ' "Cust" as String and detail "Qty" as Integer, they end as "([FS_Date] datetime,
            ' [Cust] varchar(255), [Qty] integer)" and "([FS_Date],[Cust], [Qty])".
            Create_tbl = "([FS_Date],"

            For i = 1 To UBound(Head_Field, 1)
                ' Names go through Sql_Name and brackets, so a name with spaces or a closing
                ' bracket still forms one identifier. String maps to varchar(255), Double to
                ' decimal(18,6), Integer to integer, and Date to datetime.
                Create_tbl = Create_tbl & "[" & Sql_Name(Head_Field(i)) & "], "
                If Type_Field(i) = "" Or Type_Field(i) = "String" Then head_created = head_created & "[" & Sql_Name(Head_Field(i)) & "] varchar(255), "
                If Type_Field(i) = "Double" Then head_created = head_created & "[" & Sql_Name(Head_Field(i)) & "] decimal(18,6), "
                If Type_Field(i) = "Integer" Then head_created = head_created & "[" & Sql_Name(Head_Field(i)) & "] integer, "
                If Type_Field(i) = "Date" Then head_created = head_created & "[" & Sql_Name(Head_Field(i)) & "] datetime, "
            Next i

            For i = 1 To UBound(Det_Field, 1)
                Create_tbl = Create_tbl & "[" & Sql_Name(Det_Field(i)) & "], "
                If Det_Type(i) = "" Or Det_Type(i) = "String" Then head_created = head_created & "[" & Sql_Name(Det_Field(i)) & "] varchar(255), "
                If Det_Type(i) = "Double" Then head_created = head_created & "[" & Sql_Name(Det_Field(i)) & "] decimal(18,6), "
                If Det_Type(i) = "Integer" Then head_created = head_created & "[" & Sql_Name(Det_Field(i)) & "] integer, "
                If Det_Type(i) = "Date" Then head_created = head_created & "[" & Sql_Name(Det_Field(i)) & "] datetime, "
            Next i

            For i = 1 To UBound(Foot_Field, 1)
                Create_tbl = Create_tbl & "[" & Sql_Name(Foot_Field(i)) & "], "
                If Foot_Type(i) = "" Or Foot_Type(i) = "String" Then head_created = head_created & "[" & Sql_Name(Foot_Field(i)) & "] varchar(255), "
                If Foot_Type(i) = "Double" Then head_created = head_created & "[" & Sql_Name(Foot_Field(i)) & "] decimal(18,6), "
                If Foot_Type(i) = "Integer" Then head_created = head_created & "[" & Sql_Name(Foot_Field(i)) & "] integer, "
                If Foot_Type(i) = "Date" Then head_created = head_created & "[" & Sql_Name(Foot_Field(i)) & "] datetime, "
            Next i

            ' move records from XML
            SR_Table.Close()
            ' Third pass. The file is read again and each closed section becomes a DataTable row,
            ' using the same element-name matching as the second pass.
            SR_Table = New XmlTextReader(XMLFileOutput)
            SR_Table.XmlResolver = Nothing
            SR_Table.WhitespaceHandling = WhitespaceHandling.Significant


            Do While SR_Table.Read()
                Select Case SR_Table.NodeType 'see what kind of node we have

                    Case XmlNodeType.Element
                        If SR_Table.Name = "heading" Then
                            Head_sql = "heading"
                            ReDim Head_Values(UBound(Head_Field, 1))
                            ' Counting happens on the opening tag, so the detail_values and footer
                            ' sections that follow a heading carry its number until the next
                            ' heading opens.
                            hd_cv_i = hd_cv_i + 1
                        End If
                        If Head_sql = "heading" And InStr(SR_Table.Name.ToString, "_Lbl") > 0 Then
                            bl_2 = True
                        Else
                            bl_2 = False
                            Head_Name = SR_Table.Name
                        End If
                        If SR_Table.Name = "detail_values" Then
                            Head_sql = "detail_values"
                            ReDim Det_Values(UBound(Det_Field, 1))
                        End If
                        If Head_sql = "detail_values" Then XTra = SR_Table.Name
                        If SR_Table.Name = "footer" Then
                            Head_sql = "footer"
                            ReDim Foot_Values(UBound(Foot_Field, 1))
                        End If
                        If Head_sql = "footer" And InStr(SR_Table.Name.ToString, "_Lbl") > 0 Then
                            bl_3 = True
                        Else
                            bl_3 = False
                            FS_Timestamp = SR_Table.Name
                        End If

                    Case XmlNodeType.Text
                        If Head_sql = "heading" And bl_2 = False Then
                            'To complete Head_Values table
                            For cv_i = 1 To UBound(Head_Field, 1)
                                If Head_Name = Head_Field(cv_i) Then
                                    Head_Values(cv_i) = SR_Table.Value
                                End If
                            Next cv_i
                        End If


                        If Head_sql = "detail_values" Then
                            For cv_i = 1 To UBound(Det_Field, 1)
                                If XTra = Det_Field(cv_i) Then
                                    Det_Values(cv_i) = SR_Table.Value
                                End If
                            Next
                        End If
                        If Head_sql = "footer" And bl_3 = False Then
                            For cv_i = 1 To UBound(Foot_Field, 1)
                                If FS_Timestamp = Foot_Field(cv_i) Then
                                    Foot_Values(cv_i) = SR_Table.Value
                                End If
                            Next cv_i
                        End If

                    Case XmlNodeType.XmlDeclaration
                    Case XmlNodeType.Document

                    Case XmlNodeType.EndElement
                        If SR_Table.Name = "heading" Then
                            Head_sql = "none"
                            ' A header row is written when heading closes. Its text values are
                            ' assigned into typed columns, so DataRow converts each one to the
                            ' column's type.
                            r_Header = Header_Table.NewRow()
                            r_Header.Item("Header_ID") = hd_cv_i

                            For r = 1 To UBound(Head_Values, 1)
                                r_Header(Head_Field(r)) = Head_Values(r)
                            Next
                            Header_Table.Rows.Add(r_Header)

                        End If

                        ' Each detail_values section becomes one detail row stamped with the
                        ' current heading number, so several detail rows may share one header.
                        If SR_Table.Name = "detail_values" Then
                            Head_sql = "none"
                            r_Detail = DetailTable.NewRow()
                            r_Detail.Item("Detail_ID") = hd_cv_i
                            For g = 1 To UBound(Det_Values, 1)
                                r_Detail(Det_Field(g)) = Det_Values(g)
                            Next g

                            DetailTable.Rows.Add(r_Detail)
                        End If

                        ' Footer rows are stamped the same way. After this loop every section
                        ' instance of the file is held in memory.
                        If SR_Table.Name = "footer" Then
                            Head_sql = "none"
                            r_Footer = FooterTable.NewRow()
                            r_Footer.Item("Footer_ID") = hd_cv_i
                            For g = 1 To UBound(Foot_Field)
                                r_Footer(Foot_Field(g)) = Foot_Values(g)
                            Next g
                            FooterTable.Rows.Add(r_Footer)
                        End If

                End Select
            Loop

            dsImport.Dispose()
            ' Removes the trailing ", " from both lists and closes the parentheses.
            head_created = Mid(head_created, 1, Len(head_created) - 2) & ")"
            Create_tbl = Mid(Create_tbl, 1, Len(Create_tbl) - 2) & ")"

            'Create archive table
            If Len(Parent_tb) > 50 Then Parent_tb = Mid(Parent_tb, 1, 50)
            ' The name is cut to 50 characters before the suffix is added, so the append table
            ' name is at most 54 characters.
            New_Rec = Parent_tb & "_APP"

            ' First: Create Parent table
            ' Create a new table
            Dim CommandParent As OleDb.OleDbCommand
            CommandParent = New OleDb.OleDbCommand

            ' The table is dropped before each rebuild so its columns follow the current file. A
            ' failure whose message contains "does not exist" is not logged, as on a first run.
            ' This Catch also receives any failure from the XML passes above, since they share the
            ' same Try.
            sql_cmd2 = "DROP TABLE " & Parent_tb

            CommandParent.CommandType = CommandType.Text
            CommandParent.CommandText = sql_cmd2
            CommandParent.Connection = New OleDb.OleDbConnection(activate_sql)

            CommandParent.Connection.Open()
            intRecordsAffected = CommandParent.ExecuteNonQuery()
        Catch sqlexc As Exception
            If InStr(sqlexc.Message, "does not exist") = 0 Then
                If GenerateLog Then
                    ' Each log entry opens file number 12 on LogRuntime in append mode, writes a
                    ' stage label with the time and then the message, and closes the file again so
                    ' the number is free for the next entry.
                    FileOpen(12, LogRuntime, OpenMode.Append, 3)
                    PrintLine(12, "Create Table 1 - " & VB.Now)
                    PrintLine(12, sqlexc.Message)
                    FileClose(12)
                End If
            End If
        End Try
        Try
            Dim command2 As OleDb.OleDbCommand
            command2 = New OleDb.OleDbCommand
            ' Runs in its own Try, so it is attempted even when the DROP failed. If the old table
            ' still exists, this CREATE fails and is logged, and the rows below go into the old
            ' table.
            sql_cmd2 = "CREATE TABLE " & Parent_tb & " " & head_created

            command2.CommandType = CommandType.Text
            command2.CommandText = sql_cmd2
            command2.Connection = New OleDb.OleDbConnection(activate_sql)

            command2.Connection.Open()
            intRecordsAffected = command2.ExecuteNonQuery()
            command2.Connection.Close()
        Catch sqlexc As Exception

            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, 3)
                PrintLine(12, "Create Table 2 - " & VB.Now)
                PrintLine(12, sqlexc.Message)
                FileClose(12)
            End If
        Finally
            DataSet_Type.Clear()
        End Try

        ' Second: create append records table
        If FS_Column = "yes" Then
            Try
                Dim command3 As OleDb.OleDbCommand
                command3 = New OleDb.OleDbCommand
                ' The append table takes the same columns as the main table but is never dropped,
                ' so its rows build up over runs.
                sql_cmd2 = "CREATE TABLE " & New_Rec & " " & head_created

                command3.CommandType = CommandType.Text
                command3.CommandText = sql_cmd2
                command3.Connection = New OleDb.OleDbConnection(activate_sql)

                command3.Connection.Open()
                intRecordsAffected = command3.ExecuteNonQuery()
                ' After this call, DDet is read from index 1 as the key column names, each wrapped
                ' by Sql_Name. With DDet(1) = "Id" and DDet(2) = "Code", the statement becomes
                ' CREATE UNIQUE INDEX FS_Index ON Sales_APP ( [Id],[Code] );.
                Delim_Det(dupl_mt, ",")
                dupl_mt = ""
                For i = 1 To UBound(DDet, 1)
                    dupl_mt = dupl_mt & "[" & Sql_Name(DDet(i)) & "],"
                Next i
                dupl_mt = Mid(dupl_mt, 1, Len(dupl_mt) - 1)
                ' The index is built only right after a successful CREATE TABLE. On later runs the
                ' CREATE fails first, its "already exists" message is not logged, and the index
                ' statement is skipped.
                sql_cmd2 = "CREATE UNIQUE INDEX FS_Index ON " & New_Rec & " ( " & dupl_mt & " );"
                command3.CommandText = sql_cmd2
                intRecordsAffected = command3.ExecuteNonQuery()
                command3.Connection.Close()

            Catch sqlexc As Exception

                If InStr(sqlexc.Message, "already exists") = 0 Then
                    If GenerateLog Then
                        FileOpen(12, LogRuntime, OpenMode.Append, 3)
                        PrintLine(12, "Create Table 3 - " & VB.Now)
                        PrintLine(12, sqlexc.Message)
                        FileClose(12)
                    End If
                End If
            Finally
                DataSet_Type.Clear()
            End Try
        End If

        ' command1 keeps one connection for all the inserts and updates that follow; it is closed
        ' at the end of the method.
        Dim command1 As OleDb.OleDbCommand
        command1 = New OleDb.OleDbCommand
        command1.CommandType = CommandType.Text
        command1.Connection = New OleDb.OleDbConnection(activate_sql)
        Try
            command1.Connection.Open()
            Dim dnm_table As System.Data.DataTable
            dnm_table = ds.Tables(Parent_tb)

            ' Head_Values has slots beyond 0 only when heading elements with label fields were
            ' seen. In that case each header is joined to its footer and details by ID; otherwise
            ' detail rows are inserted alone.
            If UBound(Head_Values, 1) > 0 Then
                For Each r_Header In Header_Table.Rows
                    For Each r_Footer In FooterTable.Rows

                        ' Finds the footer with the same heading number and turns its values into
                        ' a comma list in footer column order. r_Footer(i) reads by ordinal, which
                        ' lines up with Foot_Type(i) because ordinal 0 is the ID column.
                        If r_Header.Item("Header_ID") = r_Footer.Item("Footer_ID") Then
                            foot_sql = ""
                            For i = 1 To UBound(Foot_Values)
                                If Foot_Type(i) = "String" Or Foot_Type(i) = "Date" Then
                                    ' String and Date values are quoted with inner quotes doubled,
                                    ' so it's becomes 'it''s'. Dates and numbers are written as
                                    ' their text in the current culture's format.
                                    foot_sql = foot_sql & "'" & Replace(r_Footer(i) & "", "'", "''") & "', "
                                Else
                                    foot_sql = foot_sql & r_Footer(i) & ", "
                                End If
                            Next
                        End If

                    Next
                    For Each r_Detail In DetailTable.Rows

                        If r_Header.Item("Header_ID") = r_Detail.Item("Detail_ID") Then
                            ' Each detail row that matches the header gives one INSERT whose
                            ' values follow the Create_tbl order: the current time as text for
                            ' FS_Date, then header, detail and footer values.
                            sql_command = "INSERT INTO " & Parent_tb & " " & Create_tbl & " VALUES ('" & VB.Now & "',"
                            For i = 1 To UBound(Head_Values, 1)
                                If Type_Field(i) = "String" Or Type_Field(i) = "Date" Then
                                    sql_command = sql_command & "'" & Replace(r_Header(i) & "", "'", "''") & "', "
                                Else
                                    sql_command = sql_command & r_Header(i) & ", "
                                End If
                            Next
                            For i = 1 To UBound(Det_Values, 1)
                                If Det_Type(i) = "String" Or Det_Type(i) = "Date" Then
                                    sql_command = sql_command & "'" & Replace(r_Detail(i) & "", "'", "''") & "', "
                                Else
                                    sql_command = sql_command & r_Detail(i) & ", "
                                End If
                            Next
                            sql_command = sql_command & foot_sql
                            sql_command = Mid(sql_command, 1, Len(sql_command) - 2) & ")"

                            command1.CommandText = sql_command
                            ' When ignore_up is anything other than "no", the statements are built
                            ' but not executed, so the recreated main table stays empty.
                            If ignore_up = "no" Then intRecordsAffected = command1.ExecuteNonQuery()

                        End If
                    Next
                Next

            Else                ' Headers with no values
                ' Without header fields, each detail row is inserted with FS_Date and its detail
                ' values only.
                For Each r_Detail In DetailTable.Rows
                    sql_command = "INSERT INTO " & Parent_tb & " " & Create_tbl & " VALUES ('" & VB.Now & "',"
                    For i = 1 To UBound(Det_Values, 1)
                        If Det_Type(i) = "String" Or Det_Type(i) = "Date" Then
                            sql_command = sql_command & "'" & Replace(r_Detail(i) & "", "'", "''") & "', "
                        Else
                            sql_command = sql_command & r_Detail(i) & ", "
                        End If
                    Next
                    sql_command = sql_command
                    sql_command = Mid(sql_command, 1, Len(sql_command) - 2) & ")"

                    command1.CommandText = sql_command
                    If ignore_up = "no" Then intRecordsAffected = command1.ExecuteNonQuery()

                Next
            End If

            dnm_table = Nothing
            ds.Clear()
            dsImport.Dispose()
        Catch sqlexc As Exception
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, 3)
                PrintLine(12, "Create Table 4 - " & VB.Now)
                PrintLine(12, sqlexc.Message)
                FileClose(12)
            End If
        Finally
            ' Closing the last reader here covers both the normal and the failed runs of this
            ' block.
            If SR_Table IsNot Nothing Then SR_Table.Close()
        End Try

        If FS_Column = "yes" Then

            ' fourth update existing records of append table
            Delim_Det(dupl_mt, ",")
            Dim ex_table As DataTable
            Dim dupl_row_f As Boolean
            ex_table = ds.Tables(New_Rec)
            If UBound(Head_Values, 1) > 0 Then
                Unq_Err = 0
                For Each r_Header In Header_Table.Rows

                    For Each r_Footer In FooterTable.Rows

                        ' For the header's footer, key fields are collected as "[name] = value AND
                        ' " conditions in foot_where, and other fields as "[name] = value, "
                        ' assignments in foot_sql.
                        If r_Header.Item("Header_ID") = r_Footer.Item("Footer_ID") Then
                            foot_sql = ""
                            foot_where = ""
                            For i = 1 To UBound(Foot_Values)
                                dupl_row_f = False
                                For ii = 1 To UBound(DDet, 1)
                                    If DDet(ii) = Foot_Field(i) Then dupl_row_f = True
                                Next ii
                                If dupl_row_f = False Then
                                    If Foot_Type(i) = "String" Or Foot_Type(i) = "Date" Then
                                        foot_sql = foot_sql & "[" & Sql_Name(Foot_Field(i)) & "] = '" & Replace(r_Footer(i) & "", "'", "''") & "', "
                                    Else
                                        foot_sql = foot_sql & "[" & Sql_Name(Foot_Field(i)) & "] = " & r_Footer(i) & ", "
                                    End If
                                Else
                                    If Foot_Type(i) = "String" Or Foot_Type(i) = "Date" Then
                                        foot_where = foot_where & "[" & Sql_Name(Foot_Field(i)) & "] = '" & Replace(r_Footer(i) & "", "'", "''") & "' AND "
                                    Else
                                        foot_where = foot_where & "[" & Sql_Name(Foot_Field(i)) & "] = " & r_Footer(i) & " AND "
                                    End If
                                End If
                            Next
                        End If

                    Next


                    intRecords = 0
                    For Each r_Detail In DetailTable.Rows
                        intRecords = intRecords + 1
                        ' A failing update for one detail row is caught without logging, and the
                        ' loop goes on with the next row.
                        Try
                            If r_Header.Item("Header_ID") = r_Detail.Item("Detail_ID") Then
                                ' Builds one UPDATE per detail row of the header, setting FS_Date
                                ' and every non-key header, detail and footer column, and matching
                                ' on every key column. With key Id (Integer) = 7, Cust = "ACME"
                                ' and Qty = 3, it reads UPDATE Sales_APP SET [FS_Date] =
                                ' '<now>',[Cust] = 'ACME', [Qty] = 3 WHERE [Id] = 7;.
                                sql_command = "UPDATE " & New_Rec & " SET [FS_Date] = '" & VB.Now & "',"
                                export_string = ""
                                For i = 1 To UBound(Head_Values, 1)
                                    dupl_row_f = False
                                    For ii = 1 To UBound(DDet, 1)
                                        If DDet(ii) = Head_Field(i) Then dupl_row_f = True
                                    Next ii
                                    If dupl_row_f = False Then
                                        If Type_Field(i) = "String" Or Type_Field(i) = "Date" Then
                                            sql_command = sql_command & "[" & Sql_Name(Head_Field(i)) & "] = '" & Replace(r_Header(i) & "", "'", "''") & "', "
                                        Else
                                            sql_command = sql_command & "[" & Sql_Name(Head_Field(i)) & "] = " & r_Header(i) & ", "
                                        End If
                                    Else
                                        If Type_Field(i) = "String" Or Type_Field(i) = "Date" Then
                                            export_string = export_string & "[" & Sql_Name(Head_Field(i)) & "] = '" & Replace(r_Header(i) & "", "'", "''") & "' AND "
                                        Else
                                            export_string = export_string & "[" & Sql_Name(Head_Field(i)) & "] = " & r_Header(i) & " AND "
                                        End If
                                    End If
                                Next

                                For i = 1 To UBound(Det_Values, 1)
                                    dupl_row_f = False
                                    For ii = 1 To UBound(DDet, 1)
                                        If DDet(ii) = Det_Field(i) Then dupl_row_f = True
                                    Next ii
                                    If dupl_row_f = False Then
                                        If Det_Type(i) = "String" Or Det_Type(i) = "Date" Then
                                            sql_command = sql_command & "[" & Sql_Name(Det_Field(i)) & "] = '" & Replace(r_Detail(i) & "", "'", "''") & "', "
                                        Else
                                            sql_command = sql_command & "[" & Sql_Name(Det_Field(i)) & "] = " & r_Detail(i) & ", "
                                        End If
                                    Else
                                        If Det_Type(i) = "String" Or Det_Type(i) = "Date" Then
                                            export_string = export_string & "[" & Sql_Name(Det_Field(i)) & "] = '" & Replace(r_Detail(i) & "", "'", "''") & "' AND "
                                        Else
                                            export_string = export_string & "[" & Sql_Name(Det_Field(i)) & "] = " & r_Detail(i) & " AND "
                                        End If
                                    End If
                                Next i
                                sql_command = sql_command & foot_sql
                                export_string = export_string & foot_where
                                ' The statement runs only when at least one key condition exists,
                                ' since export_string must be longer than the five characters of "
                                ' AND ". The SET part always passes its length test because it
                                ' starts with the UPDATE text.
                                If Len(sql_command) > 2 And Len(export_string) > 5 Then
                                    sql_command = Mid(sql_command, 1, Len(sql_command) - 2) & " WHERE " & Mid(export_string, 1, Len(export_string) - 5) & ";"

                                    command1.CommandText = sql_command
                                    intRecordsAffected = command1.ExecuteNonQuery()
                                End If
                            End If
                        Catch sqlexc As Exception
                        End Try
                    Next
                Next

            Else
                intRecords = 0
                For Each r_Detail In DetailTable.Rows
                    intRecords = intRecords + 1
                    Try
                        ' In the header-less case the same key/non-key split is made over detail
                        ' fields alone, and failures are logged as stage 6.
                        sql_command = "UPDATE " & New_Rec & " SET [FS_Date] ='" & VB.Now & "', "
                        export_string = ""
                        For i = 1 To UBound(Det_Values, 1)
                            dupl_row_f = False
                            For ii = 1 To UBound(DDet, 1)
                                If DDet(ii) = Det_Field(i) Then dupl_row_f = True
                            Next ii
                            If dupl_row_f = False Then
                                If Det_Type(i) = "String" Or Det_Type(i) = "Date" Then
                                    sql_command = sql_command & "[" & Sql_Name(Det_Field(i)) & "] = '" & Replace(r_Detail(i) & "", "'", "''") & "', "
                                Else
                                    sql_command = sql_command & "[" & Sql_Name(Det_Field(i)) & "] = " & r_Detail(i) & ", "
                                End If
                            Else
                                If Det_Type(i) = "String" Or Det_Type(i) = "Date" Then
                                    export_string = export_string & "[" & Sql_Name(Det_Field(i)) & "] = '" & Replace(r_Detail(i) & "", "'", "''") & "' AND "
                                Else
                                    export_string = export_string & "[" & Sql_Name(Det_Field(i)) & "] = " & r_Detail(i) & " AND "
                                End If
                            End If

                        Next

                        If Len(sql_command) > 2 And Len(export_string) > 5 Then
                            sql_command = Mid(sql_command, 1, Len(sql_command) - 2) & " WHERE " & Mid(export_string, 1, Len(export_string) - 5) & ";"

                            command1.CommandText = sql_command
                            intRecordsAffected = command1.ExecuteNonQuery()
                        End If
                    Catch sqlexc As Exception
                        If GenerateLog Then
                            FileOpen(12, LogRuntime, OpenMode.Append, 3)
                            PrintLine(12, "Create Table 6 - " & VB.Now)
                            PrintLine(12, sqlexc.Message)
                            FileClose(12)
                        End If
                    End Try
                Next
            End If
            ex_table = Nothing


            'fifth add new header and details records to append table

            Dim ds_table As System.Data.DataTable
            ds_table = ds.Tables(New_Rec)
            ' Every row is inserted again into the append table after the updates. Where the
            ' unique index exists, rows whose keys are already stored are refused, so existing
            ' rows get their values from the update step and only new keys are added.
            If UBound(Head_Values, 1) > 0 Then
                Unq_Err = 0
                For Each r_Header In Header_Table.Rows

                    For Each r_Footer In FooterTable.Rows

                        If r_Header.Item("Header_ID") = r_Footer.Item("Footer_ID") Then
                            foot_sql = ""
                            For i = 1 To UBound(Foot_Values)
                                If Foot_Type(i) = "String" Or Foot_Type(i) = "Date" Then
                                    foot_sql = foot_sql & "'" & Replace(r_Footer(i) & "", "'", "''") & "', "
                                Else
                                    foot_sql = foot_sql & r_Footer(i) & ", "
                                End If
                            Next
                        End If

                    Next
                    intRecords = 0
                    For Each r_Detail In DetailTable.Rows
                        intRecords = intRecords + 1
                        Try
                            If r_Header.Item("Header_ID") = r_Detail.Item("Detail_ID") Then
                                sql_command = "INSERT INTO " & New_Rec & " " & Create_tbl & " VALUES ('" & VB.Now & "',"
                                For i = 1 To UBound(Head_Values, 1)
                                    If Type_Field(i) = "String" Or Type_Field(i) = "Date" Then
                                        sql_command = sql_command & "'" & Replace(r_Header(i) & "", "'", "''") & "', "
                                    Else
                                        sql_command = sql_command & r_Header(i) & ", "
                                    End If
                                Next
                                For i = 1 To UBound(Det_Values, 1)
                                    If Det_Type(i) = "String" Or Det_Type(i) = "Date" Then
                                        sql_command = sql_command & "'" & Replace(r_Detail(i) & "", "'", "''") & "', "
                                    Else
                                        sql_command = sql_command & r_Detail(i) & ", "
                                    End If
                                Next
                                sql_command = sql_command & foot_sql
                                sql_command = Mid(sql_command, 1, Len(sql_command) - 2) & ")"

                                command1.CommandText = sql_command
                                intRecordsAffected = command1.ExecuteNonQuery()
                            End If
                        Catch sqlexc As Exception
                            ' Every failed insert counts in Unq_Err. Failures whose message
                            ' contains one of the two duplicate texts are also counted in
                            ' Dupl_Err_N, and only the last such message is kept; other failures
                            ' are logged as stage 7.
                            Unq_Err = Unq_Err + 1

                            If InStr(sqlexc.Message, "table were not successful") > 0 Or InStr(sqlexc.Message, "Cannot insert duplicate key") > 0 Then
                                Dupl_Err_N = Dupl_Err_N + 1
                                Dupl_Err_M = sqlexc.Message
                            Else
                                If GenerateLog Then
                                    FileOpen(12, LogRuntime, OpenMode.Append, 3)
                                    PrintLine(12, "Create Table 7 - " & VB.Now)
                                    PrintLine(12, sqlexc.Message)
                                    FileClose(12)
                                End If
                            End If
                        End Try
                    Next
                Next

            Else
                intRecords = 0
                For Each r_Detail In DetailTable.Rows
                    intRecords = intRecords + 1
                    Try
                        ' Header-less inserts into the append table carry FS_Date and the detail
                        ' values, with the same failure handling, logged as stage 8.
                        sql_command = "INSERT INTO " & New_Rec & " " & Create_tbl & " VALUES ('" & VB.Now & "',"
                        For i = 1 To UBound(Det_Values, 1)
                            If Det_Type(i) = "String" Or Det_Type(i) = "Date" Then
                                sql_command = sql_command & "'" & Replace(r_Detail(i) & "", "'", "''") & "', "
                            Else
                                sql_command = sql_command & r_Detail(i) & ", "
                            End If
                        Next
                        sql_command = sql_command
                        sql_command = Mid(sql_command, 1, Len(sql_command) - 2) & ")"

                        command1.CommandText = sql_command
                        intRecordsAffected = command1.ExecuteNonQuery()
                    Catch sqlexc As Exception
                        Unq_Err = Unq_Err + 1

                        If InStr(sqlexc.Message, "table were not successful") > 0 Or InStr(sqlexc.Message, "Cannot insert duplicate key") > 0 Then
                            Dupl_Err_N = Dupl_Err_N + 1
                            Dupl_Err_M = sqlexc.Message
                        Else
                            If GenerateLog Then
                                FileOpen(12, LogRuntime, OpenMode.Append, 3)
                                PrintLine(12, "Create Table 8 - " & VB.Now)
                                PrintLine(12, sqlexc.Message)
                                FileClose(12)
                            End If
                        End If
                    End Try
                Next
            End If
            ds_table = Nothing
            ds.Clear()
            dsImport.Dispose()

            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, 3)
                PrintLine(12, "")
                PrintLine(12, "Create new records to append table: " & VB.Now)
                ' The created count is intRecords, as left by the last detail loop, minus Unq_Err.
                ' The duplicate line appears only when Dupl_Err_N is above zero.
                PrintLine(12, "A number of " & CStr((intRecords - Unq_Err)) & " records were created into " & New_Rec)
                If Dupl_Err_N > 0 Then PrintLine(12, "A number of " & CStr(Dupl_Err_N) & " records were not created into " & New_Rec & " because: " & Dupl_Err_M)
                FileClose(12)
            End If
        End If
        ' Messages from the type reconciliation are written once at the end, after all tables are
        ' handled, and only when logging is on.
        If ex_str <> "" Then
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, 3)
                PrintLine(12, "")
                PrintLine(12, Now)
                PrintLine(12, ex_str)
                FileClose(12)
            End If
        End If
        command1.Connection.Close()
        ' Db_Connection is closed last; it stayed open through the whole method.
        Db_Connection.Close()
    End Sub

    ''' <summary>
    ''' Escapes a name for use inside square brackets by doubling each closing bracket, so "Qty]x"
    ''' becomes "Qty]]x" and "[Qty]]x]" reads as one identifier. Appending "" turns Nothing into an
    ''' empty string before the replace.
    ''' </summary>
    Private Function Sql_Name(ByVal name As String) As String
        Return Replace(name & "", "]", "]]")
    End Function

End Module
