Option Strict Off
Option Explicit On

Imports System.Data
Imports System.IO
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports System.Xml

Partial Module Module1
    'Confguration Info

    ''' <summary>
    ''' Reads the report file twice: an XML pass builds a flag string from the doc_nbr values, then
    ''' a line pass cuts the file at each closing subreport tag, rebuilds whole documents and writes
    ''' each one with its key fields to the fsidoc table.
    ''' </summary>
    Public Sub DB_Documents(ByVal outfile As String)

        'OK the file has been created now load it into the DB

        Dim ContinueFlag As Boolean
        ' Holds the previous doc_nbr during the first pass, and later the finished text of the
        ' document about to be saved.
        Dim check_for As String
        Dim check_addr_code, check_fs_field1 As Boolean
        Dim new_record As String
        Dim RST0031P As XmlTextReader

        Try
            'Used to load in all the fields as memo in to the DB
            Dim Sdoc_name As String
            'Used to check the doc number vs save the output XML table.
            RST0031P = Nothing
            RST0031P = New XmlTextReader(outfile)
            ' Clearing the resolver keeps the reader from fetching any external DTD or entity
            ' named in the file.
            RST0031P.XmlResolver = Nothing
            check_for = ""

            'Used to check addr_code & fs_field1 to see if it is needed.
            check_addr_code = False
            check_fs_field1 = False

            ' Each doc_nbr value is compared with the one before it: a change appends "1" and a
            ' repeat appends "0". For values A, A, B the string becomes "101", and the "1" added
            ' after the loop makes "1011", so position n tells whether subreport n starts a
            ' document and position n+1 whether the next one does.
            While RST0031P.Read()
                ' These checks also fire on end tags, which changes nothing since they only record
                ' that the element exists somewhere in the file.
                If RST0031P.Name.ToString = "addr_code" Then check_addr_code = True
                If RST0031P.Name.ToString = "fs_field1" Then check_fs_field1 = True


                If RST0031P.Name.ToString = "doc_nbr" Then
                    ' Steps onto the text node to read its value, then onto the end tag, so the
                    ' loop's next Read moves past the whole element.
                    RST0031P.Read()
                    If check_for <> CStr(RST0031P.Value.ToString) Then
                        new_record = new_record & "1"
                    Else
                        new_record = new_record & "0"
                    End If
                    check_for = RST0031P.Value.ToString
                    RST0031P.Read()
                End If
            End While
            ' The trailing "1" marks the position after the last subreport as a document start, so
            ' the final document is always treated as closed.
            new_record = new_record & "1"

            If (RST0031P IsNot Nothing) Then
                RST0031P.Close()
            End If
        Catch ex As Exception
            If (RST0031P IsNot Nothing) Then
                RST0031P.Close()
            End If
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "DB_Documents 1")
                PrintLine(12, Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
            Exit Sub
        End Try
        Try
            'addr_code, file_load, doc_name

            Dim ls_file As String

            ' Nothing is written unless addr_code and fs_field1 both appear somewhere in the file
            ' and there is at least one doc_nbr; with none, only the trailing "1" exists and the
            ' length is 1.
            If (check_addr_code) = True And (check_fs_field1) = True And (Len(new_record) > 1) Then

                Dim ChasiInfo As DataSet
                Dim val_connection As String

                ChasiInfo = New DataSet("FSI_Connections")
                Try
                    ChasiInfo.ReadXml(RootDirectory & "\SetFiles\FSI_Connection.xml")

                    Dim tdsChasiInfo As DataTable
                    tdsChasiInfo = ChasiInfo.Tables("Connections")

                    Dim tdrChasiInfo As DataRow = tdsChasiInfo.NewRow

                    ' A third column of "False" means the fourth column holds the connection
                    ' string as is; any other value sends it through Decript. If no row matches,
                    ' val_connection stays unset and opening the connection below raises into the
                    ' outer handler.
                    For Each tdrChasiInfo In tdsChasiInfo.Rows
                        If tdrChasiInfo.Item(0) = Connect_Code Then
                            If tdrChasiInfo.Item(2) = "False" Then
                                val_connection = tdrChasiInfo.Item(3)
                            Else
                                val_connection = Decript(tdrChasiInfo.Item(3))
                            End If
                        End If
                    Next
                    ChasiInfo.Clear()
                Catch ex As Exception
                    ' A missing or unreadable settings file is logged here and processing goes on
                    ' without a connection string.
                    If GenerateLog Then
                        FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                        PrintLine(12, "DB_Documents")
                        PrintLine(12, Now)
                        PrintLine(12, ex.Message)
                        FileClose(12)
                    End If
                End Try

                Dim comand_text As String
                Dim Records As Integer

                Dim RecordSet As OleDb.OleDbCommand = New OleDb.OleDbCommand
                Dim doc_name As String = "fsidoc"

                RecordSet.CommandType = CommandType.Text
                ' One connection serves every update and insert for the whole file and is closed
                ' after the line loop ends.
                RecordSet.Connection = New OleDb.OleDbConnection(val_connection)

                RecordSet.Connection.Open()
                Dim outdoc As XmlTextReader

                ' Header and footer wrapped around each rebuilt document: an XML declaration, then
                ' report and subreport tags indented by five spaces, with CR LF line breaks.
                Dim doc_str As String = "<?xml version=""1.0"" standalone=""yes""?>" & Chr(13) & Chr(10) & "<report>" & Chr(13) & Chr(10) & Chr(32) & Chr(32) & Chr(32) & Chr(32) & Chr(32) & "<subreport>" & Chr(13) & Chr(10)
                Dim doc_end As Object = Chr(32) & Chr(32) & Chr(32) & Chr(32) & Chr(32) & "</subreport>" & Chr(13) & Chr(10) & "</report>"

                Dim Docs As Integer
                Dim headings, labels, details, footers As Boolean
                Dim heading_str, labels_str, details_str, footer_str As String
                Dim doc_addr_code, doc_nbr_out, doc_field1, doc_field2, doc_field3, doc_field4, doc_field5 As String

                Docs = 0

                ' The second pass reads the same file as plain lines on file number 3, so it
                ' depends on each tag of interest sitting on its own line.
                FileOpen(3, outfile, OpenMode.Input)
                Try

                Do
                    'Reads a line & takes what order header/body/footer
                    ls_file = LineInput(3)

                    ' Opening tags set their flags before the append and closing tags clear them
                    ' after it, so the tag lines themselves land in the collected sections.
                    If InStr(ls_file, "<heading>") > 0 Then headings = True
                    If InStr(ls_file, "<detail_labels>") > 0 Then labels = True
                    If InStr(ls_file, "<detail_values>") > 0 Then details = True
                    If InStr(ls_file, "<footer>") > 0 Then footers = True

                    If headings = True Then heading_str = heading_str & ls_file & Chr(13) & Chr(10)
                    If labels = True Then labels_str = labels_str & ls_file & Chr(13) & Chr(10)
                    If details = True Then details_str = details_str & ls_file & Chr(13) & Chr(10)
                    If footers = True Then footer_str = footer_str & ls_file & Chr(13) & Chr(10)

                    If InStr(ls_file, "</footer>") > 0 Then footers = False
                    If InStr(ls_file, "</detail_values>") > 0 Then details = False
                    If InStr(ls_file, "</detail_labels>") > 0 Then labels = False
                    If InStr(ls_file, "</heading>") > 0 Then headings = False
                    ' Docs counts doc_nbr lines and so indexes the flag string; this holds only if
                    ' each subreport has one doc_nbr line before its closing tag.
                    If InStr(ls_file, "<doc_nbr>") > 0 Then Docs = Docs + 1

                    If InStr(ls_file, "</subreport>") > 0 Then
                        Dim New_flag As Boolean
                        New_flag = False
                        If Mid(new_record, Docs, 1) = "1" Then subreport_str = ""
                        ' The flags at Docs and Docs+1 choose the output. With "1011": subreport 1
                        ' reads "1","0" and only starts a document; subreport 2 reads "0","1" and
                        ' is closed with its details, footer and doc_end; subreport 3 reads
                        ' "1","1" and is a whole document alone. Only the cases ending in "1" set
                        ' New_flag and are saved.
                        If Mid(new_record, Docs, 1) = "1" Then
                            If Mid(new_record, Docs + 1, 1) = "1" Then
                                subreport_str = doc_str & heading_str & labels_str & details_str & footer_str & doc_end

                                'Look to see if you can get encode to change the selected 
                                If GetFSISetting("Encoding") <> "" Then subreport_str = Replace(subreport_str, "standalone", "encoding=" & Chr(34) & GetFSISetting("Encoding") & Chr(34) & " standalone", 1, 1)

                                New_flag = True
                                ' check_for now carries the finished document text to the save
                                ' step below.
                                check_for = subreport_str
                            End If
                            If Mid(new_record, Docs + 1, 1) = "0" Then
                                subreport_str = doc_str & heading_str & labels_str & details_str
                            End If
                        End If
                        ' A "0" at Docs means this subreport continues a document begun earlier,
                        ' so headings and labels are not added again.
                        If Mid(new_record, Docs, 1) = "0" Then
                            If Mid(new_record, Docs + 1, 1) = "1" Then
                                subreport_str = subreport_str & details_str & footer_str & doc_end

                                If GetFSISetting("Encoding") <> "" Then subreport_str = Replace(subreport_str, "standalone", "encoding=" & Chr(34) & GetFSISetting("Encoding") & Chr(34) & " standalone", 1, 1)

                                New_flag = True
                                check_for = subreport_str
                            End If
                            If Mid(new_record, Docs + 1, 1) = "0" Then
                                subreport_str = subreport_str & details_str
                            End If
                        End If

                        ' Section buffers are emptied so the next subreport starts with no
                        ' carried-over lines.
                        heading_str = ""
                        labels_str = ""
                        details_str = ""
                        footer_str = ""

                        If New_flag = True Then

                            Dim file_str As String
                            file_str = check_for

                            Dim strTxt As String = file_str

                            ' A failure while parsing or saving one document is logged, and the
                            ' loop moves on to the next subreport.
                            Try
                                outdoc = Nothing
                                Dim sr As System.IO.TextReader = New StringReader(strTxt)
                                outdoc = New XmlTextReader(sr)
                                outdoc.XmlResolver = Nothing

                                ' doc_nbr_out, doc_addr_code and the five field variables are
                                ' declared outside the line loop, so they are cleared before each
                                ' document is read.
                                doc_nbr_out = Nothing
                                doc_addr_code = Nothing
                                doc_field1 = Nothing
                                doc_field2 = Nothing
                                doc_field3 = Nothing
                                doc_field4 = Nothing
                                doc_field5 = Nothing
                                While outdoc.Read()
                                    If outdoc.Name.ToString = "doc_nbr" Then
                                        outdoc.Read()
                                        doc_nbr_out = outdoc.Value.ToString
                                        outdoc.Read()
                                    End If
                                    If outdoc.Name.ToString = "addr_code" Then
                                        outdoc.Read()
                                        doc_addr_code = outdoc.Value.ToString
                                        outdoc.Read()
                                    End If

                                    If outdoc.Name.ToString = "fs_field1" Then
                                        outdoc.Read()
                                        doc_field1 = outdoc.Value.ToString
                                        outdoc.Read()
                                    End If

                                    If outdoc.Name.ToString = "fs_field2" Then
                                        outdoc.Read()
                                        doc_field2 = outdoc.Value.ToString
                                        outdoc.Read()
                                    End If
                                    If outdoc.Name.ToString = "fs_field3" Then
                                        outdoc.Read()
                                        doc_field3 = outdoc.Value.ToString
                                        outdoc.Read()
                                    End If

                                    If outdoc.Name.ToString = "fs_field4" Then
                                        outdoc.Read()
                                        doc_field4 = outdoc.Value.ToString
                                        outdoc.Read()
                                    End If

                                    If outdoc.Name.ToString = "fs_field5" Then
                                        outdoc.Read()
                                        doc_field5 = outdoc.Value.ToString
                                        outdoc.Read()
                                    End If

                                End While

                                ' Strips everything from the first dot in save_doc, changing the
                                ' shared field itself.
                                If InStr(save_doc, ".") > 0 Then save_doc = Mid(save_doc, 1, InStr(save_doc, ".") - 1)
                                'Write the file_str out to the DB
                                comand_text = "UPDATE " & doc_name & " SET [fs_date] = ?, [doc_name] = ?, [doc_nbr] = ?, [addr_code] = ?, [file_load] = ?, [fs_field1] = ?, [fs_field2] = ?, [fs_field3] = ?, [fs_field4] = ?, [fs_field5] = ? WHERE [doc_name] = ? and [doc_nbr] = ?"

                                ' The update matches on doc_name and doc_nbr and sets every
                                ' column, with the full document text in file_load and the current
                                ' time as text in fs_date.
                                RecordSet.CommandText = comand_text
                                ' Twelve values in placeholder order: ten for the SET list, then
                                ' save_doc and doc_nbr_out for the WHERE clause.
                                SetDocParameters(RecordSet, CStr(Now), save_doc, doc_nbr_out, doc_addr_code, file_str, doc_field1, doc_field2, doc_field3, doc_field4, doc_field5, save_doc, doc_nbr_out)
                                Records = RecordSet.ExecuteNonQuery()
                                If Records = 0 Then
                                comand_text = "INSERT INTO " & doc_name & " ([fs_date],[doc_name],[doc_nbr],[addr_code],[file_load],[fs_field1],[fs_field2],[fs_field3],[fs_field4],[fs_field5]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"

                                ' When the update matched no row, the insert runs with the same ten
                                ' values in the column order of its list.
                                RecordSet.CommandText = comand_text
                                SetDocParameters(RecordSet, CStr(Now), save_doc, doc_nbr_out, doc_addr_code, file_str, doc_field1, doc_field2, doc_field3, doc_field4, doc_field5)
                                Records = RecordSet.ExecuteNonQuery()
                                End If

                            Catch ex As Exception
                                If GenerateLog Then
                                    FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                                    PrintLine(12, "DB_Documents 3")
                                    PrintLine(12, Now)
                                    PrintLine(12, ex.Message)
                                    FileClose(12)
                                End If
                            End Try

                        End If
                    End If

                Loop Until EOF(3)
                Finally
                ' Runs once file 3 is open, whether or not the loop ends normally; an error still
                ' goes on to the outer handler, which logs under the label "DB_Documents 2".
                FileClose(3)
                RecordSet.Connection.Close()
                End Try
            End If
        Catch ex As Exception
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "DB_Documents 2")
                PrintLine(12, Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        Finally

        End Try

    End Sub
    ''' <summary>
    ''' Saves one complete document string: looks up the connection, reads doc_nbr, addr_code and
    ''' fs_field1 to fs_field5 from it, then runs the same update and insert as DB_Documents with
    ''' doc itself as file_load.
    ''' </summary>
    Public Sub DB_Doc_Record(ByVal doc As String)
        Dim records As Integer
        Dim chas_str As String
        Dim ChasiInfo As DataSet
        ChasiInfo = New DataSet("FSI_Connections")
        Dim val_connection As String

        Try
            ChasiInfo.ReadXml(RootDirectory & "\SetFiles\FSI_Connection.xml")

            Dim tdsChasiInfo As DataTable
            tdsChasiInfo = ChasiInfo.Tables("Connections")

            Dim tdrChasiInfo As DataRow = tdsChasiInfo.NewRow

            For Each tdrChasiInfo In tdsChasiInfo.Rows
                ' Same lookup as in DB_Documents: the last row whose first column equals
                ' Connect_Code wins, and a third column other than "False" sends the fourth
                ' through Decript.
                If tdrChasiInfo.Item(0) = Connect_Code Then
                    If tdrChasiInfo.Item(2) = "False" Then
                        val_connection = tdrChasiInfo.Item(3)
                    Else
                        val_connection = Decript(tdrChasiInfo.Item(3))
                    End If
                End If
            Next
            ChasiInfo.Clear()
        Catch ex As Exception
            ' The label written here is also "DB_Documents", so entries from the two routines look
            ' alike in the log.
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "DB_Documents")
                PrintLine(12, Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        End Try

        Dim comand_text As String
        ' Elements missing from doc leave these as Nothing, which SetDocParameters sends as empty
        ' strings.
        Dim doc_addr_code, doc_nbr_out, doc_field1, doc_field2, doc_field3, doc_field4, doc_field5 As String

        Dim RecordSet As OleDb.OleDbCommand = New OleDb.OleDbCommand

        RecordSet.CommandType = CommandType.Text
        RecordSet.Connection = New OleDb.OleDbConnection(val_connection)


        Try


            Dim doc_name As String = "fsidoc"

            Dim strTxt As String = doc

            Dim outdoc As XmlTextReader
            outdoc = Nothing
            Dim sr As System.IO.TextReader = New StringReader(strTxt)
            outdoc = New XmlTextReader(sr)
            outdoc.XmlResolver = Nothing

            ' The connection opens only after the reader is built; any failure from here to the
            ' last insert is logged, and Finally closes the connection either way.
            RecordSet.Connection.Open()
            While outdoc.Read()

                ' Same read pattern as the first pass: step to the text node for the value, then
                ' to the end tag.
                If outdoc.Name.ToString = "doc_nbr" Then
                    outdoc.Read()
                    doc_nbr_out = outdoc.Value.ToString
                    outdoc.Read()
                End If
                If outdoc.Name.ToString = "addr_code" Then
                    outdoc.Read()
                    doc_addr_code = outdoc.Value.ToString
                    outdoc.Read()
                End If

                If outdoc.Name.ToString = "fs_field1" Then
                    outdoc.Read()
                    doc_field1 = outdoc.Value.ToString
                    outdoc.Read()
                End If

                If outdoc.Name.ToString = "fs_field2" Then
                    outdoc.Read()
                    doc_field2 = outdoc.Value.ToString
                    outdoc.Read()
                End If
                If outdoc.Name.ToString = "fs_field3" Then
                    outdoc.Read()
                    doc_field3 = outdoc.Value.ToString
                    outdoc.Read()
                End If

                If outdoc.Name.ToString = "fs_field4" Then
                    outdoc.Read()
                    doc_field4 = outdoc.Value.ToString
                    outdoc.Read()
                End If

                If outdoc.Name.ToString = "fs_field5" Then
                    outdoc.Read()
                    doc_field5 = outdoc.Value.ToString
                    outdoc.Read()
                End If
            End While
            ' Same first-dot cut as in DB_Documents; it changes the shared save_doc.
            If InStr(save_doc, ".") > 0 Then save_doc = Mid(save_doc, 1, InStr(save_doc, ".") - 1)
            comand_text = "UPDATE " & doc_name & " SET [fs_date] = ?, [doc_name] = ?, [doc_nbr] = ?, [addr_code] = ?, [file_load] = ?, [fs_field1] = ?, [fs_field2] = ?, [fs_field3] = ?, [fs_field4] = ?, [fs_field5] = ? WHERE [doc_name] = ? and [doc_nbr] = ?"

            RecordSet.CommandText = comand_text
            ' Twelve values: ten for SET, then save_doc and doc_nbr_out for the WHERE clause.
            SetDocParameters(RecordSet, CStr(Now), save_doc, doc_nbr_out, doc_addr_code, doc, doc_field1, doc_field2, doc_field3, doc_field4, doc_field5, save_doc, doc_nbr_out)
            records = RecordSet.ExecuteNonQuery()
            If records = 0 Then
            comand_text = "INSERT INTO " & doc_name & " ([fs_date],[doc_name],[doc_nbr],[addr_code],[file_load],[fs_field1],[fs_field2],[fs_field3],[fs_field4],[fs_field5]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
            RecordSet.CommandText = comand_text
            ' Ten values in the column order of the INSERT list.
            SetDocParameters(RecordSet, CStr(Now), save_doc, doc_nbr_out, doc_addr_code, doc, doc_field1, doc_field2, doc_field3, doc_field4, doc_field5)
            records = RecordSet.ExecuteNonQuery()
            End If
        Catch ex As Exception
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "DB_Doc_Record")
                PrintLine(12, Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        Finally
            RecordSet.Connection.Close()
        End Try


    End Sub

    ''' <summary>
    ''' OLE DB binds "?" placeholders by position, not by name, so values must come in placeholder
    ''' order; Clear drops the previous statement's parameters, and a Nothing item is sent as an
    ''' empty string.
    ''' </summary>
    Private Sub SetDocParameters(ByVal command As OleDb.OleDbCommand, ByVal ParamArray values() As String)
        command.Parameters.Clear()
        For Each item As String In values
            command.Parameters.AddWithValue("?", If(item, ""))
        Next
    End Sub

    ''' <summary>
    ''' Creates the fsifiles table on the connection chosen by Connect_Code; errors such as an
    ''' existing table go to Log\Database Record Output.log, not LogRuntime, when GenerateLog is
    ''' set.
    ''' </summary>
    Public Sub CreateDBTable()

        ' fsi_date, infilename, infilepath, infileload, outfiletype, outfilename, outfilepath, outfileload, fsifield1, fsifield2, fsifield3
        Dim conString As String
        Dim ls_Log As String = RootDirectory & "\Log\Database Record Output.log"
        Dim ChasiInfo As DataSet
        ChasiInfo = New DataSet("FSI_Connections")
        ' This read sits outside any Try, so a missing or malformed settings file raises to the
        ' caller.
        ChasiInfo.ReadXml(RootDirectory & "\SetFiles\FSI_Connection.xml")

        Dim tdsChasiInfo As DataTable
        tdsChasiInfo = ChasiInfo.Tables("Connections")

        Dim tdrChasiInfo As DataRow = tdsChasiInfo.NewRow

        For Each tdrChasiInfo In tdsChasiInfo.Rows
            If tdrChasiInfo.Item(0) = Connect_Code Then
                If tdrChasiInfo.Item(2) = "False" Then
                    conString = tdrChasiInfo.Item(3)
                Else
                    conString = Decript(tdrChasiInfo.Item(3))
                End If
            End If
        Next

        ChasiInfo.Clear()
        Dim cnadoTest As OleDb.OleDbConnection
        cnadoTest = New OleDb.OleDbConnection(conString)
        Try
            Dim col_list As String
            ' ID is an AutoNumber, the two file-load columns are memo, and the other text columns
            ' are capped at 255 characters.
            col_list = "[ID] AutoNumber, [date] datetime, infilename varchar(255), infilepath varchar(255), infileload memo,outfiletype varchar(255), outfilename varchar(255), outfilepath varchar(255), outfileload memo, fsifield1 varchar(255), fsifield2 varchar(255), fsifield3 varchar(255)"

            Dim rsADOtest As OleDb.OleDbCommand = New OleDb.OleDbCommand
            Dim command_str As String
            command_str = "CREATE TABLE fsifiles (" & col_list & ")"


            rsADOtest.CommandType = CommandType.Text : rsADOtest.CommandText = command_str

            rsADOtest.Connection = New OleDb.OleDbConnection(conString)

            Dim records As Integer

            ' Two connections with the same string are opened; the CREATE TABLE runs on the
            ' command's own connection, not on cnadoTest.
            cnadoTest.Open()
            rsADOtest.Connection.Open()
            Try
                records = rsADOtest.ExecuteNonQuery()
            Finally
                rsADOtest.Connection.Close()
            End Try
            cnadoTest.Close()

        Catch ex As Exception
            If GenerateLog Then
                FileOpen(12, ls_Log, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "CreateDBTable 1")
                PrintLine(12, Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        Finally
            cnadoTest.Close()
            ChasiInfo.Clear()
        End Try

    End Sub


    ''' <summary>
    ''' Turns a stored connection string back into text. Input of 18 characters or fewer, or whose
    ''' middle part is not a multiple of three long, returns the message "Conection file is
    ''' corupted" instead.
    ''' </summary>
    Public Function Decript(ByVal ValueIn As String) As String
        Dim CountLetters As Integer
        Dim NewLetter As String
        Dim count As Integer
        Dim intcount As Integer
        Try
            Decript = "Conection file is corupted"
            If Len(ValueIn) > 18 Then
                'Take out the beging and end
                ValueIn = Mid(ValueIn, 10, Len(ValueIn) - 18)
                intcount = Len(ValueIn)

                ' The remaining text must split evenly into three-digit groups.
                If Int(intcount / 3) * 3 = intcount Then
                    For count = 0 To (intcount / 3) - 1
                        ' Each group is halved, then the group count and 100 are subtracted to
                        ' give a character code. For a six-character middle (two groups) with
                        ' group "400": 400 / 2 - 2 - 100 = 98, and Chr(98) is appended.
                        NewLetter = NewLetter & Chr((CInt(Mid(ValueIn, ((count * 3) + 1), 3)) / 2) - (intcount / 3) - 100)
                    Next
                    Decript = NewLetter
                End If
            End If
        Catch ex As Exception
            ' A non-numeric group makes CInt throw; the handler logs it, and the message set at
            ' the start is still returned.
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Internal")
                PrintLine(12, Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        End Try
        Return Decript

    End Function




End Module
