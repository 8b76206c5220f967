Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Xml
Imports System.Data
Imports System.Data.OleDb

Partial Module Module1

#Region "Modul1Dimensioni"
#End Region

#Region "Database_Function"
    ''' <summary>
    ''' Reads both files in full, looks up the connection string, then inserts one fileslist row
    ''' that holds the file names, folders, the filetype and both texts.
    ''' </summary>
    Public Sub DB_Export(ByVal filetype As String, ByVal infile As String, ByVal outfile As String)
        Dim infileLoad As String
        Dim outfileLoad As String
        Dim TXLine As String
        Try
            infileLoad = ""
            ' Each line is stored with CR+LF added, so the stored text always ends with a line
            ' break. If either read fails, the step is logged and the database step still runs
            ' with whatever text was read.
            FileOpen(5, infile, OpenMode.Input)
            Do
                TXLine = LineInput(5)
                infileLoad += TXLine & vbCrLf

            Loop Until EOF(5)
            FileClose(5)
            outfileLoad = ""
            FileOpen(3, outfile, OpenMode.Input)
            Do
                TXLine = LineInput(3)
                outfileLoad += TXLine & vbCrLf

            Loop Until EOF(3)
            FileClose(3)

        Catch e As Exception
            FileClose(5, 3)
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "DB_Export")
                PrintLine(12, Now)
                PrintLine(12, e.Message)
                FileClose(12)
            End If
        End Try

        Dim sAccess As String
        Dim oTable As DataTable
        Dim myRow As DataRow
        Dim ds As New DataSet("FSI_Connections")
        Try
            ' Devo estrapolare il connection string del database da FSI_Connection.xml
            ds.ReadXml(RootDirectory & "\SetFiles\" & "FSI_Connection.xml")
            oTable = ds.Tables("Connections")
            myRow = oTable.NewRow()
            For Each myRow In oTable.Rows

                ' The loop does not stop at a match, so if several rows carry Connect_Code, the
                ' last one sets sAccess.
                If myRow(0) = Connect_Code Then
                    ' Column 2 decides how column 3 is used: "False" takes it as it is; any other
                    ' value passes it through Decript first.
                    If myRow(2) = "False" Then
                        sAccess = myRow(3)
                    Else
                        sAccess = Decript(myRow(3))
                    End If
                End If
            Next
            ds.Clear()
        Catch Excep As Exception
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "DB_Export")
                PrintLine(12, Now)
                PrintLine(12, Excep.Message)
                FileClose(12)
            End If
        End Try
        Dim oConnection As New OleDb.OleDbConnection(sAccess)
        Try
            oConnection.Open()
            Dim stateSQL As String = "SELECT * FROM fileslist"
            Dim oDataAdapter As New OleDb.OleDbDataAdapter(stateSQL, oConnection)
            Dim oDataSet As New DataSet

            ' fill schema
            oDataAdapter.FillSchema(oDataSet, SchemaType.Source, "fileslist")

            ' populate the load
            oDataAdapter.Fill(oDataSet, "fileslist")

            ' create a command builder for the adapter
            Dim oCommandBuilder As New OleDbCommandBuilder(oDataAdapter)


            ' set the quote suffix and prefix for the column name.
            oCommandBuilder.QuotePrefix = "["
            ' Brackets quote the column names in generated SQL, so names such as date stay valid.
            oCommandBuilder.QuoteSuffix = "]"

            ' get the insert, delete and update commands
            oDataAdapter.InsertCommand = oCommandBuilder.GetInsertCommand

            oDataAdapter.DeleteCommand = oCommandBuilder.GetDeleteCommand

            oDataAdapter.UpdateCommand = oCommandBuilder.GetUpdateCommand

            'get infile name infrom infile path ***
            Dim inFN, inFP, outFN, outFP As String
            ' Splits at the last backslash: "C:\data\in.csv" gives the name "in.csv" and the
            ' folder "C:\data".
            inFN = Mid(infile, InStrRev(infile, "\") + 1)
            inFP = Mid(infile, 1, InStrRev(infile, "\") - 1)
            outFN = Mid(outfile, InStrRev(outfile, "\") + 1)
            outFP = Mid(outfile, 1, InStrRev(outfile, "\") - 1)
            Dim tempDataTable As DataTable
            tempDataTable = oDataSet.Tables("fileslist")
            ' Create a new record in the table
            Dim myNewRow As DataRow = tempDataTable.NewRow()
            myNewRow("date") = Now
            myNewRow("infilename") = inFN
            myNewRow("infilepath") = inFP
            myNewRow("infileload") = infileLoad
            myNewRow("outfiletype") = filetype
            myNewRow("outfilename") = outFN
            myNewRow("outfilepath") = outFP
            myNewRow("outfileload") = outfileLoad
            tempDataTable.Rows.Add(myNewRow)
            tempDataTable = Nothing
            ' The only pending change is the added row, so Update sends it through the generated
            ' InsertCommand.
            oDataAdapter.Update(oDataSet, "fileslist")
            oConnection.Close()
            oDataSet.Clear()
            ds.Clear()

        Catch e As Exception
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                ' The " 2" suffix marks a failure in the database stage rather than in the file
                ' reads.
                PrintLine(12, "DB_Export 2")
                PrintLine(12, Now)
                PrintLine(12, e.Message)
                FileClose(12)
            End If
        Finally
            ' Runs even after a failure; calling Close on a connection that is already closed does
            ' not throw.
            oConnection.Close()
            ds.Clear()
        End Try


    End Sub
#End Region

    ''' <summary>
    ''' Builds a DTD for the delimited export described by STV(1). It first writes a temporary file
    ''' under InputFiles, then copies it to FSOutput as DTDFileOutput_Fin.
    ''' </summary>
    Public Sub CreateCSV_DTD()

        Dim LabInfile As String = Mid(STV(1).SelText, 32)
        Dim LabInfileRef As String = STV(1).selRef

        ' "T" stands for tab, so the label text is split on Chr(9).
        If STV(1).ListName = "T" Then STV(1).ListName = Chr(9)

        ' The first split yields target positions from selRef. The second yields the labels, and
        ' DTDLines(I) pairs with DLbl(I) by index.
        Delim_Lbl(LabInfileRef, ";")
        Dim DTDLines() As Integer
        ReDim DTDLines(UBound(DLbl))
        Dim I As Short
        For I = 1 To UBound(DLbl)
            DTDLines(I) = CInt(DLbl(I))
        Next I
        Delim_Lbl(LabInfile, STV(1).ListName)

        Dim Ml As Integer = 0
        For I = 1 To UBound(DTDLines)
            If DTDLines(I) > Ml Then
                Ml = DTDLines(I)
            End If
        Next I
        ' Example: positions {3,1} and labels {"Name","Age"} give Ml=3, ReportLab(3)="Name",
        ' ReportLab(1)="Age", and ReportLab(2) left empty.
        Dim dLab(Ml) As String
        Dim ReportLab(Ml) As String
        For I = 1 To UBound(DTDLines)
            If DTDLines(I) > 0 Then
                ReportLab(DTDLines(I)) = DLbl(I)
            End If
        Next I

        Dim DTDFileInput As String
        DTDFileInput = RootDirectory & "\InputFiles\" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & RndVal & ".dtd"
        DTDFileOutput_Fin = FSOutput & "\" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & ".dtd"
        ' Creates the DTD describing the delimited file
        FileOpen(13, DTDFileInput, OpenMode.Output)
        ' A report holds one or more subreports, each with optional labels and one or more value
        ' rows. Each label element is the BlankOff name plus "_Lbl"; value elements use the bare
        ' name.
        PrintLine(13, "<!ELEMENT report (subreport+)>")
        PrintLine(13, Space(3) & "<!ELEMENT subreport (detail_labels?,detail_values+)>")
        Print(13, Space(6) & "<!ELEMENT detail_labels (")
        Dim tmp As String
        tmp = ""
        For I = 1 To UBound(ReportLab)
            tmp = tmp & BlankOff(ReportLab(I)) & "_Lbl,"
        Next
        ' Drops the trailing comma: "A_Lbl,B_Lbl," becomes "A_Lbl,B_Lbl".
        PrintLine(13, Mid(tmp, 1, Len(tmp) - 1) & ")>")
        For I = 1 To UBound(ReportLab)
            PrintLine(13, Space(9) & "<!ELEMENT " & (BlankOff(ReportLab(I))) & "_Lbl (#PCDATA)>")
            PrintLine(13, Space(9) & "<!ATTLIST " & (BlankOff(ReportLab(I))) & "_Lbl id ID #IMPLIED>")
        Next I

        Print(13, Space(6) & "<!ELEMENT detail_values (")
        tmp = ""
        For I = 1 To UBound(ReportLab)
            tmp = tmp & BlankOff(ReportLab(I)) & ","
        Next
        PrintLine(13, Mid(tmp, 1, Len(tmp) - 1) & ")>")
        For I = 1 To UBound(ReportLab)
            PrintLine(13, Space(9) & "<!ELEMENT " & (BlankOff(ReportLab(I))) & " (#PCDATA)>")
            PrintLine(13, Space(9) & "<!ATTLIST " & (BlankOff(ReportLab(I))) & " id ID #IMPLIED>")
        Next I

        FileClose(13)

        Try
            ' The temporary file is deleted only after the copy succeeds.
            FileCopy(DTDFileInput, DTDFileOutput_Fin)
            Kill(DTDFileInput)
        Catch e As Exception
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "CreateCSV_DTD")
                PrintLine(12, Now)
                PrintLine(12, e.Message)
                FileClose(12)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns the text between the first "&gt;" and the last "/", minus one more character, or ""
    ''' if either mark is absent. For "&lt;a&gt;xyz&lt;/a&gt;", "&gt;" is at 3 and "/" is at 8, so
    ''' Mid(…, 4, 3) gives "xyz".
    ''' </summary>
    Function GetXML(ByRef TextStr As String) As String
        Dim Open_XMLMark As Short
        Dim Close_XMLMark As Short
        GetXML = ""
        Open_XMLMark = InStr(1, TextStr, ">")
        Close_XMLMark = InStrRev(TextStr, "/")
        If Open_XMLMark > 0 And Close_XMLMark > 0 Then
            If Close_XMLMark - Open_XMLMark > 0 Then
                GetXML = Mid(TextStr, Open_XMLMark + 1, (Close_XMLMark - Open_XMLMark) - 2)
            End If
        End If
        Return GetXML
    End Function
End Module
