Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports System
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Text
Imports System.Security.Cryptography
Imports System.Xml

Partial Module Module1

    ''' <summary>
    ''' Reads infile and outfile as text and looks up the connection string for Connect_Code. It
    ''' then takes one of two paths. If the output text names both addr_code and doc_nbr, it groups
    ''' the output dataset by document number and writes one fsidoc row per document. Otherwise it
    ''' adds one fileslist row holding both files. A failure in each stage is logged when
    ''' GenerateLog is set, and the next stage still runs.
    ''' </summary>
    Public Sub DB_XML_DATASET_Export(ByVal filetype As String, ByVal infile As String, ByVal outfile As String)

        Dim cx As Integer
        Dim insfile, dtXML, datafile As String
        Dim x As String

        Try
            datafile = ""
            ' Builds datafile from infile with CR LF after every line, so the text always ends in
            ' a line break. The loop reads before it tests EOF, so an empty file makes LineInput
            ' fail and control jumps to the Catch below.
            FileOpen(5, infile, OpenMode.Input)

            Do
                insfile = LineInput(5)
                datafile = datafile & insfile & vbCrLf
            Loop Until EOF(5)
            FileClose(5)

            ' For XML loads, the file named by DataSetOutput_Fin overwrites outfile before outfile
            ' is read, so everything after this works on that copy.
            If filetype = "XML" Then FileCopy(DataSetOutput_Fin, outfile)

            x = ""
            ' x holds the output text only so the branch test further down can search it for
            ' column names.
            FileOpen(3, outfile, OpenMode.Input)
            Do
                insfile = LineInput(3)
                x = x & insfile & vbCrLf
            Loop Until EOF(3)
            FileClose(3)

            If filetype = "XML" Then
                ' dtXML is filled only for XML, with the same outfile text as x. For other types
                ' it stays unassigned, and that value goes into outfileload in the file list.
                dtXML = ""
                FileOpen(3, outfile, OpenMode.Input)

                Do
                    insfile = LineInput(3)
                    dtXML = dtXML & insfile & vbCrLf
                Loop Until EOF(3)
                FileClose(3)
            End If
        Catch ex As Exception
            FileClose(5, 3)
            ' Logging pattern used throughout: when GenerateLog is True, the stage label, the
            ' current time and the exception message are appended to the LogRuntime file through
            ' file number 12.
            If GenerateLog = True Then
                FileOpen(12, LogRuntime, OpenMode.Append)
                PrintLine(12, "DB_Export")
                PrintLine(12, Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        End Try

        Dim Dxml As String
        Dim DS As New DataSet("FSI_Connections")

        Try
            ' The connection list needs a Connections table. Column 0 holds the code, and column 2
            ' tells whether column 3 is plain text ("False") or must go through Decript.
            DS.ReadXml(RootDirectory & "\SetFiles\FSI_Connection.xml")

            Dim DT As DataTable
            DT = DS.Tables("Connections")

            Dim DR As DataRow
            DR = DT.NewRow

            ' Every row is checked and the loop never exits early. If several rows carry
            ' Connect_Code, the last one wins; if none does, Dxml is never assigned.
            For Each DR In DT.Rows
                If DR(0) = Connect_Code Then
                    If DR(2) = "False" Then
                        Dxml = DR(3)
                    Else
                        Dxml = Decript(DR(3))
                    End If
                End If
            Next

            DS.Clear()

        Catch ex As Exception
            If GenerateLog = True Then
                FileOpen(12, LogRuntime, OpenMode.Append)
                PrintLine(12, "DB_Dataset_Export1")
                PrintLine(12, Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        End Try

        'Open Data Base 
        Dim objCommand1 As New OleDbCommand()
        objCommand1.CommandType = CommandType.Text
        ' This open is outside any Try, so a missing or bad connection string throws straight to
        ' the caller and neither branch runs.
        objCommand1.Connection = New OleDbConnection(Dxml)
        objCommand1.Connection.Open()

        If InStr(x, "addr_code") > 0 And InStr(x, "doc_nbr") > 0 Then
            Dim CodeCode As String

            Try
                Dim dsDoc As DataSet
                Const reffer As String = "NewDataSet"

                dsDoc = New DataSet(reffer)
                ' outfile must load as a dataset with HeaderTable, DetailTable and FooterTable. If
                ' one is missing, its NewRow call below fails and the whole branch ends in the
                ' "DB_Dataset_Export 2" log.
                dsDoc.ReadXml(outfile)
                Dim dtDetailTable As DataTable
                Dim drDetailTable As DataRow
                dtDetailTable = dsDoc.Tables("DetailTable")
                drDetailTable = dtDetailTable.NewRow

                Dim dtFooterTable As DataTable
                Dim drFooterTable As DataRow

                Dim dtHeaderTable As DataTable
                Dim drHeaderTable As DataRow
                Dim dtHeaderTable1 As DataTable
                Dim drHeaderTable1 As DataRow


                ' dtHeaderTable1 and dtHeaderTable name the same table. The outer loop walks it
                ' through drHeaderTable1, and the inner loops walk it again through drHeaderTable
                ' to find rows that share a doc_nbr.
                dtHeaderTable1 = dsDoc.Tables("HeaderTable")
                drHeaderTable1 = dtHeaderTable1.NewRow

                dtHeaderTable = dsDoc.Tables("HeaderTable")
                drHeaderTable = dtHeaderTable.NewRow
                dtFooterTable = dsDoc.Tables("FooterTable")
                drFooterTable = dtFooterTable.NewRow

                Dim vDoc(), vUDoc() As Integer
                Dim dcCol As DataColumn

                Dim MCD_DATASET As Boolean
                Dim TNBR, TCODE, FS_F1, FS_F2, FS_F3, FS_F4, FS_F5, FS_F6 As String

                ' vDoc lists the column-0 keys of header rows already exported; slot 0 is left at
                ' 0 and real keys start at index 1.
                ReDim vDoc(0)

                ' Reset for every header below, so merged mode applies only to a document whose
                ' first header has doc_nbr equal to fs_field6.
                MCD_DATASET = False

                ' TNBR, TCODE and FS_F1 to FS_F6 are declared outside this loop, so a column
                ' missing from the table leaves the previous header's value in place.
                For Each drHeaderTable1 In dtHeaderTable1.Rows
                    For Each dcCol In dtHeaderTable1.Columns
                        If dcCol.ColumnName = "doc_nbr" Then TNBR = drHeaderTable1(dcCol)
                        If dcCol.ColumnName = "addr_code" Then TCODE = drHeaderTable1(dcCol)
                        If dcCol.ColumnName = "fs_field1" Then FS_F1 = drHeaderTable1(dcCol)
                        If dcCol.ColumnName = "fs_field2" Then FS_F2 = drHeaderTable1(dcCol)
                        If dcCol.ColumnName = "fs_field3" Then FS_F3 = drHeaderTable1(dcCol)
                        If dcCol.ColumnName = "fs_field4" Then FS_F4 = drHeaderTable1(dcCol)
                        If dcCol.ColumnName = "fs_field5" Then FS_F5 = drHeaderTable1(dcCol)
                        If dcCol.ColumnName = "fs_field6" Then FS_F6 = drHeaderTable1(dcCol)
                    Next

                    ' Example of the merged-mode test: doc_nbr "1001" with fs_field6 "1001" turns
                    ' merged mode on; doc_nbr "1001" with fs_field6 "1002" does not.
                    MCD_DATASET = False
                    If TNBR = FS_F6 Then
                        MCD_DATASET = True
                    End If

                    Dim Exists_S As Boolean
                    Dim i As Integer
                    Exists_S = False

                    ' The check is skipped while only the placeholder slot exists, so the first
                    ' header is always exported.
                    If UBound(vDoc) > 0 Then
                        For i = 0 To UBound(vDoc)
                            If drHeaderTable1(0) = vDoc(i) Then
                                Exists_S = True
                            End If
                        Next i
                    End If

                    ' Only the first header of each doc_nbr reaches here, because the loop below
                    ' adds every header with that doc_nbr to vDoc. Example: keys 1, 2 and 3 with
                    ' doc_nbr A, A and B leave vDoc as {0, 1, 2} after key 1. Key 2 is then
                    ' skipped, and key 3 starts a second document.
                    If Exists_S = False Then

                        Dim mDataSet As DataSet
                        ' Clone copies the schema without rows, so each document starts from empty
                        ' tables with the same column order, which the index-by-index copies below
                        ' rely on.
                        mDataSet = dsDoc.Clone()
                        Dim dtDetailTable2 As DataTable
                        Dim drDetailTable2 As DataRow
                        Dim dtFooterTable2 As DataTable
                        Dim drFooterTable2 As DataRow

                        Dim dtHeaderTable2 As DataTable
                        Dim drHeaderTable2 As DataRow

                        ReDim vUDoc(0)
                        ReDim vUDoc(0)
                        ' In merged mode, vUDoc(1) to vUDoc(n) collect the keys of every header
                        ' sharing this doc_nbr, in table order. vUDoc(1) becomes the single header
                        ' key, and vUDoc(n) selects the footer.
                        If MCD_DATASET = True Then
                            For Each drHeaderTable In dtHeaderTable.Rows
                                If drHeaderTable1("doc_nbr") = drHeaderTable("doc_nbr") Then
                                    ReDim Preserve vUDoc(UBound(vUDoc) + 1)
                                    vUDoc(UBound(vUDoc)) = drHeaderTable(0)
                                End If
                            Next
                        End If

                        ' Each header with this doc_nbr has its key recorded in vDoc and is copied
                        ' into the clone, together with the details and footers whose column 0
                        ' matches its key.
                        For Each drHeaderTable In dtHeaderTable.Rows
                            If drHeaderTable1("doc_nbr") = drHeaderTable("doc_nbr") Then
                                ReDim Preserve vDoc(UBound(vDoc) + 1)
                                vDoc(UBound(vDoc)) = drHeaderTable(0)
                                dtDetailTable2 = mDataSet.Tables("DetailTable")
                                drDetailTable2 = dtDetailTable2.NewRow
                                dtHeaderTable2 = mDataSet.Tables("HeaderTable")
                                drHeaderTable2 = dtHeaderTable2.NewRow
                                dtFooterTable2 = mDataSet.Tables("FooterTable")
                                drFooterTable2 = dtFooterTable2.NewRow


                                ' Merged mode keeps only the header whose key is vUDoc(1);
                                ' otherwise every header with this doc_nbr is copied.
                                If MCD_DATASET = True Then
                                    If drHeaderTable(0) = vUDoc(1) Then
                                        drHeaderTable2 = dtHeaderTable2.NewRow
                                        Dim ii As Integer
                                        For ii = 0 To dtHeaderTable2.Columns.Count - 1
                                            drHeaderTable2(ii) = drHeaderTable(ii)
                                        Next
                                        dtHeaderTable2.Rows.Add(drHeaderTable2)
                                    End If
                                Else
                                    drHeaderTable2 = dtHeaderTable2.NewRow
                                    Dim ii As Integer
                                    For ii = 0 To dtHeaderTable2.Columns.Count - 1
                                        drHeaderTable2(ii) = drHeaderTable(ii)
                                    Next
                                    dtHeaderTable2.Rows.Add(drHeaderTable2)

                                End If

                                ' Details link to their header by equal column-0 values. In merged
                                ' mode every copied detail is re-keyed to vUDoc(1), so headers 3
                                ' and 4 with two details each yield one header 3 carrying four
                                ' details.
                                For Each drDetailTable In dtDetailTable.Rows
                                    If drHeaderTable(0) = drDetailTable(0) Then
                                        drDetailTable2 = dtDetailTable2.NewRow

                                        Dim ii As Integer
                                        For ii = 0 To dtDetailTable2.Columns.Count - 1
                                            drDetailTable2(ii) = drDetailTable(ii)
                                        Next
                                        If MCD_DATASET = True Then drDetailTable2(0) = vUDoc(1)
                                        dtDetailTable2.Rows.Add(drDetailTable2)
                                    End If

                                Next

                                ' AcceptChanges marks the copied rows as unchanged; WriteXml below
                                ' still writes them.
                                mDataSet.AcceptChanges()

                                For Each drFooterTable In dtFooterTable.Rows
                                    ' Merged mode copies only the footer of the last header,
                                    ' vUDoc(n), and re-keys it to vUDoc(1); with headers 3 and 4,
                                    ' the footer of 4 is written under key 3. Otherwise each
                                    ' header keeps all of its own footers.
                                    If MCD_DATASET = True Then
                                        If drHeaderTable(0) = drFooterTable(0) Then
                                            If drFooterTable(0) = vUDoc(UBound(vUDoc)) Then
                                                drFooterTable2 = dtFooterTable2.NewRow
                                                Dim ii As Integer
                                                For ii = 0 To dtFooterTable2.Columns.Count - 1
                                                    drFooterTable2(ii) = drFooterTable(ii)

                                                Next
                                                drFooterTable2(0) = vUDoc(1)
                                                dtFooterTable2.Rows.Add(drFooterTable2)
                                            End If
                                        End If
                                    Else
                                        If drHeaderTable(0) = drFooterTable(0) Then

                                            drFooterTable2 = dtFooterTable2.NewRow
                                            Dim ii As Integer
                                            For ii = 0 To dtFooterTable2.Columns.Count - 1
                                                drFooterTable2(ii) = drFooterTable(ii)
                                            Next
                                            dtFooterTable2.Rows.Add(drFooterTable2)
                                        End If
                                    End If
                                Next

                                mDataSet.AcceptChanges()

                            End If

                        Next

                        ' outfile is overwritten for every document, so after the loop it holds
                        ' only the last document exported.
                        mDataSet.WriteXml(outfile)
                        mDataSet.Dispose()

                        ' datafile is replaced here with the grouped output text; the input text
                        ' read at the start is no longer used in this branch.
                        datafile = ""
                        FileOpen(3, outfile, OpenMode.Input)
                        Do
                            insfile = LineInput(3)
                            datafile = datafile & insfile & vbCrLf
                        Loop Until EOF(3)
                        FileClose(3)

                        ' For XML, the stored text is what outDtXMLvar holds after DATASET_to_XML
                        ' returns, not the dataset text just read.
                        If filetype = "XML" Then
                            DATASET_to_XML(outfile, outDtXMLvar)
                            datafile = outDtXMLvar
                        End If

                        ' Inserts an encoding attribute before the first "standalone" in the text.
                        ' Example: <?xml version="1.0" standalone="yes"?> with Encoding UTF-8
                        ' becomes <?xml version="1.0" encoding="UTF-8" standalone="yes"?>. Text
                        ' without "standalone" is unchanged.
                        If GetFSISetting("Encoding") <> "" Then
                            datafile = Replace(datafile, "standalone", "encoding=" & Chr(34) & GetFSISetting("Encoding") & Chr(34) & " standalone", 1, 1)
                        End If

                        Dim F_Table As String
                        F_Table = "fsidoc"

                        ' Cuts the shared save_doc at its first dot, so "order.out.xml" becomes
                        ' "order"; the change stays in the module field for later calls.
                        If InStr(save_doc, ".") > 0 Then
                            save_doc = Mid$(save_doc, 1, InStr(save_doc, ".") - 1)
                        End If

                        ' The UPDATE runs first and matches rows on doc_name and doc_nbr. OleDb
                        ' binds ? markers by position, so the AddWithValue order must follow the
                        ' SET list and then the WHERE pair; the names given are only labels.
                        ' fs_field6 is read but never stored.
                        cx = 0
                        Try
                            objCommand1.Parameters.Clear()
                            CodeCode = "UPDATE " & F_Table & " SET [fs_date] = ?, [doc_name] = ?, [doc_nbr] = ?, [addr_code] = ?, [load_type] = ?, "
                            objCommand1.Parameters.AddWithValue("fs_date", CStr(Now))
                            objCommand1.Parameters.AddWithValue("doc_name", save_doc & "")
                            objCommand1.Parameters.AddWithValue("doc_nbr", TNBR & "")
                            objCommand1.Parameters.AddWithValue("addr_code", TCODE & "")
                            objCommand1.Parameters.AddWithValue("load_type", filetype & "")
                            ' Only DATASET and XML add a file column; for any other filetype the
                            ' update sets the metadata columns alone.
                            If filetype = "DATASET" Then
                                CodeCode = CodeCode & "[file_dataset] = ?, "
                                objCommand1.Parameters.AddWithValue("file_dataset", datafile & "")
                            End If
                            If filetype = "XML" Then
                                CodeCode = CodeCode & "[file_load] = ?, "
                                objCommand1.Parameters.AddWithValue("file_load", datafile & "")
                            End If
                            CodeCode = CodeCode & "[fs_field1] = ?, [fs_field2] = ?, [fs_field3] = ?, [fs_field4] = ?, [fs_field5] = ? WHERE [doc_name] = ? and [doc_nbr] = ?"
                            objCommand1.Parameters.AddWithValue("fs_field1", FS_F1 & "")
                            objCommand1.Parameters.AddWithValue("fs_field2", FS_F2 & "")
                            objCommand1.Parameters.AddWithValue("fs_field3", FS_F3 & "")
                            objCommand1.Parameters.AddWithValue("fs_field4", FS_F4 & "")
                            objCommand1.Parameters.AddWithValue("fs_field5", FS_F5 & "")
                            objCommand1.Parameters.AddWithValue("where_doc_name", save_doc & "")
                            objCommand1.Parameters.AddWithValue("where_doc_nbr", TNBR & "")
                            objCommand1.CommandText = CodeCode
                            ' cx receives the affected row count; the INSERT below runs only when the
                            ' UPDATE matched no row. Errors from the UPDATE and from the INSERT are
                            ' logged.
                            cx = objCommand1.ExecuteNonQuery()
                        Catch ex As Exception
                            If GenerateLog = True Then
                                FileOpen(12, LogRuntime, OpenMode.Append)
                                PrintLine(12, "DB_Dataset_Export 3")
                                PrintLine(12, Now)
                                PrintLine(12, ex.Message)
                                FileClose(12)
                            End If
                        End Try

                        If cx = 0 Then
                        Try
                            objCommand1.Parameters.Clear()
                            ' The sixth column is file_dataset for DATASET or file_load for XML.
                            ' Both receive datafile, which is bound sixth by position under the
                            ' label file_content.
                            CodeCode = "INSERT INTO " & F_Table & " ([fs_date],[doc_name],[doc_nbr],[addr_code],[load_type],"
                            If filetype = "DATASET" Then CodeCode = CodeCode & "[file_dataset],"
                            If filetype = "XML" Then CodeCode = CodeCode & "[file_load],"
                            CodeCode = CodeCode & "[fs_field1],[fs_field2],[fs_field3],[fs_field4],[fs_field5]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?"
                            If filetype = "DATASET" Or filetype = "XML" Then CodeCode = CodeCode & ", ?"
                            CodeCode = CodeCode & ")"
                            objCommand1.Parameters.AddWithValue("fs_date", CStr(Now))
                            objCommand1.Parameters.AddWithValue("doc_name", save_doc & "")
                            objCommand1.Parameters.AddWithValue("doc_nbr", TNBR & "")
                            objCommand1.Parameters.AddWithValue("addr_code", TCODE & "")
                            objCommand1.Parameters.AddWithValue("load_type", filetype & "")
                            If filetype = "DATASET" Or filetype = "XML" Then objCommand1.Parameters.AddWithValue("file_content", datafile & "")
                            objCommand1.Parameters.AddWithValue("fs_field1", FS_F1 & "")
                            objCommand1.Parameters.AddWithValue("fs_field2", FS_F2 & "")
                            objCommand1.Parameters.AddWithValue("fs_field3", FS_F3 & "")
                            objCommand1.Parameters.AddWithValue("fs_field4", FS_F4 & "")
                            objCommand1.Parameters.AddWithValue("fs_field5", FS_F5 & "")
                            objCommand1.CommandText = CodeCode
                            cx = objCommand1.ExecuteNonQuery()

                        Catch ex As Exception
                            If GenerateLog = True Then
                                FileOpen(12, LogRuntime, OpenMode.Append)
                                PrintLine(12, "DB_Dataset_Export 4")
                                PrintLine(12, Now)
                                PrintLine(12, ex.Message)
                                FileClose(12)
                            End If
                        End Try
                        End If
                    End If
                Next
                dsDoc.Dispose()
            Catch ex As Exception
                If GenerateLog = True Then
                    FileOpen(12, LogRuntime, OpenMode.Append)
                    PrintLine(12, "DB_Dataset_Export 2")
                    PrintLine(12, Now)
                    PrintLine(12, ex.Message)
                    FileClose(12)
                End If
            End Try

            objCommand1.Connection.Close()
            objCommand1.Dispose()

        Else
            ' File-list path: a separate connection adds one row recording both files' names,
            ' folders and contents.
            Dim objConnection As New OleDbConnection(Dxml)

            Try
                objConnection.Open()

                ' step 1
                Dim strSQL As String = "SELECT * FROM fileslist"
                Dim DB_Command_Builder As New OleDbDataAdapter(strSQL, objConnection)
                Dim objDataSet As New DataSet()
                ' FillSchema brings the table's key and column types so that NewRow has the real
                ' columns; Fill then loads every existing fileslist row into memory.
                DB_Command_Builder.FillSchema(objDataSet, SchemaType.Source, "fileslist")
                DB_Command_Builder.Fill(objDataSet, "fileslist")

                ' step 2
                Dim objCommandBuilder As New OleDbCommandBuilder(DB_Command_Builder)
                objCommandBuilder.QuotePrefix = "["
                objCommandBuilder.QuoteSuffix = "]"
                DB_Command_Builder.InsertCommand = objCommandBuilder.GetInsertCommand()
                DB_Command_Builder.DeleteCommand = objCommandBuilder.GetDeleteCommand()
                DB_Command_Builder.UpdateCommand = objCommandBuilder.GetUpdateCommand()

                'Step 2.1
                Dim input_filename, input_filepath, output_filename, output_filepath As String

                ' Splits each path at its last backslash, so "D:\data\a.txt" gives name "a.txt"
                ' and folder "D:\data". A path with no backslash gives a folder length of -1,
                ' which Mid$ rejects, ending in the "DB_Export 2" log.
                input_filename = Mid$(infile, InStrRev(infile, "\") + 1)
                input_filepath = Mid$(infile, 1, InStrRev(infile, "\") - 1)

                output_filename = Mid$(outfile, InStrRev(outfile, "\") + 1)
                output_filepath = Mid$(outfile, 1, InStrRev(outfile, "\") - 1)

                ' step 4
                Dim objRow As DataRow
                Dim objTable As DataTable = objDataSet.Tables("fileslist")
                objRow = objTable.NewRow()
                objRow("date") = Now
                objRow("infilename") = input_filename
                objRow("infilepath") = input_filepath
                ' infileload receives the input text read at the start; outfileload receives
                ' dtXML, which holds the output text only for XML loads.
                objRow("infileload") = datafile
                objRow("outfiletype") = filetype
                objRow("outfilename") = output_filename
                objRow("outfilepath") = output_filepath
                objRow("outfileload") = dtXML
                objTable.Rows.Add(objRow)
                objTable = Nothing

                ' Update sends only rows in the Added state, so just the new row is inserted and
                ' the loaded rows are left as they are.
                DB_Command_Builder.Update(objDataSet, "fileslist")

                objConnection.Close()
                objDataSet.Clear()
                DS.Clear()
            Catch ex As Exception
                If GenerateLog = True Then
                    FileOpen(12, LogRuntime, OpenMode.Append)
                    PrintLine(12, "DB_Export 2")
                    PrintLine(12, Now)
                    PrintLine(12, ex.Message)
                    FileClose(12)
                End If
            Finally
                ' Runs on both success and failure, so the connection is closed and DS cleared
                ' either way.
                objConnection.Close()
                objCommand1.Connection.Close()
                DS.Clear()
            End Try
        End If

    End Sub

End Module
