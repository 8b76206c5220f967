Imports System.Data.OleDb

Partial Module Module1

    ''' <summary>
    ''' Returns the text between the first "&gt;" and the last "/", minus one character: for
    ''' "&lt;a&gt;xyz&lt;/a&gt;", B is 3 and C is 8, so the length is 8-3-2=3 and the result is
    ''' "xyz". If either character is missing, it returns an empty string.
    ''' </summary>
    Public Function GetXML(ByRef TextStr As String) As String
        Dim B As Short, C As Short
        Dim RetStr As String
        RetStr = ""
        B = InStr(1, TextStr, ">")
        C = InStrRev(TextStr, "/")
        If B > 0 And C > 0 And C - B > 0 Then
            RetStr = Mid(TextStr, B + 1, (C - B) - 2)
        End If
        GetXML = RetStr
    End Function

    Public Sub DB_Export(ByVal filetype As String, _
                         ByVal infile As String, _
                         ByVal outfile As String)
        Dim head As String
        Dim outFileName, outFilePath As String
        Dim inFileName, inFilePath As String
        Dim sLine As String
        Dim outcontents, incontents As String
        Dim row As DataRow
        Dim ds As DataSet = New DataSet("FSI_Connect")
        ds.ReadXml(RootDirectory & "\SetFiles\FSI_Connect.xml")
        Dim constable As DataTable = ds.Tables("Connections")

        row = constable.NewRow
        Dim ConnLine As String

        ' If several rows are named Connection1, the last one wins.
        For Each row In constable.Rows
            If row(0) = "Connection1" Then
                ConnLine = row(1)
            End If
        Next

        ' The connection is built outside the Try, so a failure in reading the settings is not
        ' written to the runtime log.
        Dim conn As OleDbConnection = New OleDbConnection(ConnLine)

        Try
            Dim sql As String
            Dim da As OleDbDataAdapter
            Dim ds1 As DataSet
            Dim cb As OleDbCommandBuilder

            sql = "SELECT * FROM fileslist"
            da = New OleDbDataAdapter(sql, conn)

            ds1 = New DataSet()

            ' FillSchema loads the table's columns and keys so that NewRow has every field and the
            ' command builder can generate commands.
            da.FillSchema(ds1, SchemaType.Source, "fileslist")
            da.Fill(ds1, "fileslist")

            cb = New OleDbCommandBuilder(da)
            ' The brackets quote column names such as "date" in the generated SQL.
            cb.QuotePrefix = "["
            cb.QuoteSuffix = "]"

            da.InsertCommand = cb.GetInsertCommand
            da.DeleteCommand = cb.GetDeleteCommand
            da.UpdateCommand = cb.GetUpdateCommand

            ' For "C:\in\a.txt" this gives the name "a.txt" and the path "C:\in". A name without a
            ' backslash makes the path Mid throw, and the error goes to the log.
            inFileName = Mid(infile, InStrRev(infile, "\") + 1)
            inFilePath = Mid(infile, 1, InStrRev(infile, "\") - 1)
            outFileName = Mid(outfile, InStrRev(outfile, "\") + 1)
            outFilePath = Mid(outfile, 1, InStrRev(outfile, "\") - 1)

            incontents = ""
            ' The loop reads at least one line, and a CR LF follows every line. An empty file
            ' makes LineInput fail, which is caught below.
            FileOpen(5, infile, OpenMode.Input)
            Do
                sLine = LineInput(5)
                incontents = incontents & sLine & vbCr & vbLf
            Loop Until EOF(5)
            FileClose(5)

            outcontents = ""
            FileOpen(3, outfile, OpenMode.Input)
            Do
                sLine = LineInput(3)
                outcontents = outcontents & sLine & vbCr & vbLf
            Loop Until EOF(3)
            FileClose(3)

            Dim table As DataTable = ds1.Tables("fileslist")

            Dim row1 As DataRow
            row1 = table.NewRow

            row1("date") = Now
            row1("infilename") = inFileName
            row1("infilepath") = inFilePath
            row1("infileload") = incontents
            row1("outfiletype") = filetype
            row1("outfilename") = outFileName
            row1("outfilepath") = outFilePath
            row1("outfileload") = outcontents

            table.Rows.Add(row1)
            table = Nothing

            ' Update sends only the new row, through InsertCommand.
            da.Update(ds1, "fileslist")
            conn.Close()
            ds1.Clear()
            ds.Clear()

            ' Tables are created only after the insert has succeeded.
            If filetype = "DATASET" Then
                Call Create_Table()
            End If

        Catch exp As Exception
            Const strRuntimeLogPrefix As String = "DB Export"
            ' A timestamped prefix line comes before the exception message.
            If GenerateLog = True Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, strRuntimeLogPrefix & " - " & Now)
                PrintLine(12, exp.Message)
                FileClose(12)
            End If
        Finally
            FileClose(5)
            FileClose(3)
            conn.Close()
            ds.Clear()
        End Try
    End Sub

End Module
