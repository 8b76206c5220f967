' Turns an XML dataset file into a Crystal Reports export (PDF, Excel or Word), and also supplies
' the settings lookup and the client-type detection that this and other module code use.
' Create_Crystal_Format loads the dataset and derives the .rpt path from the Crystal_Folder
' setting and the data file's name. It then looks at the first header row to choose between two
' modes: one export of the whole dataset, or a stacked mode that writes one file per group of
' header rows sharing a doc_nbr. In stacked mode each group is copied into an empty clone, passed
' through a temporary XML file under RootDirectory so the Encoding setting can be inserted, and
' exported under FSOutput. GetFSISetting rereads the FSI_Parameters file on every call, and
' FSI_Version sets VersionFSI from the Res_FSI.xml set file.
Partial Module Module1


    ''' <summary>
    ''' Exports the report for DataSourceFile in the format named by output_type, compared
    ''' case-insensitively; any value other than PDF, EXCEL or WORD sets neither a file extension
    ''' nor an export format. The data file is deleted once the Try body finishes without an
    ''' exception, even when the .rpt is missing and only a log line is written. On an exception the
    ''' file stays, the error is logged when GenerateLog is set, and it is rethrown.
    ''' </summary>
    Public Sub Create_Crystal_Format(ByVal DataSourceFile As String, ByVal output_type As String)
        Dim cr As New CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim diskOpt As New CrystalDecisions.Shared.DiskFileDestinationOptions
        Dim CrystalFormat As String
        Dim CrystalSource As String
        Dim DestinationFile As String = "ffff"
        Dim CrystalSource_Info As System.IO.FileInfo = New System.IO.FileInfo(DestinationFile)
        Dim file_type As String
        Dim CPos As Integer
        Dim CrystalSource_File As String
        Dim GenerateMultiplePdf As Boolean
        Dim FileName As String
        Dim CrystalDir As String
        Dim CrystalFile_Log As String
        Dim DataSetName As String
        Dim file_nbr As String
        Dim site As String
        Dim ds As DataSet
        Dim CustomerNbr As String
        Dim Key1 As String
        Dim Key2 As String
        Dim headrow As DataRow
        Dim headta As DataTable
        Dim col As DataColumn
        Dim detailrow As DataRow
        Dim detailta As DataTable
        Dim GenerateStack As Boolean
        Dim foval1 As String
        Dim kfoval1 As String
        Dim kfoval2 As String
        Dim footerrow As DataRow
        Dim footerta As DataTable
        Dim headrow_1 As DataRow
        Dim headta_1 As DataTable
        Dim detailrow_1 As DataRow
        Dim detailta_1 As DataTable
        Dim FooterArray() As Integer
        Dim y As Integer
        Dim z As Integer
        Dim item_addr As Integer
        Dim SourceDataSet As DataSet
        Dim newCustomersFilename As String
        Dim FInterim_Src As String
        Dim New_Interim_File As String
        Dim New_RndVal As String
        Dim masterrow As DataRow
        Dim mastertable As DataTable
        Dim footerrow_1 As DataRow
        Dim footerta_1 As DataTable
        Dim fhrow As DataRow
        Dim fhtable As DataTable
        Dim fdrow As DataRow
        Dim fdtable As DataTable

        Try
            ds = New DataSet("NewDataSet")
            ' The data is read before the file name is examined, so an unreadable file goes to the
            ' Catch before any path is derived.
            ds.ReadXml(DataSourceFile)

            ' Output and report names are derived only when the name ends in lowercase .xml, since
            ' the last four characters are compared exactly.
            If Mid(DataSourceFile, Len(DataSourceFile) - 3) = ".xml" Then
                If InStr(DataSourceFile, "DataSet_") > 0 Then
                    CPos = InStr(DataSourceFile, "DataSet_")
                    If CPos > 0 Then
                        ' Removes the DataSet_ prefix and the .xml extension: for
                        ' C:\out\DataSet_Inv1.xml, CPos is 8 and the tail is Mid(..., 16, 23 - 8 -
                        ' 11 = 4), giving C:\out\Inv1.
                        CrystalSource_File = Mid(DataSourceFile, 1, CPos - 1) & Mid(DataSourceFile, CPos + 8, Len(DataSourceFile) - CPos - 11)
                        ' The last backslash of the shortened name sits where it does in the full
                        ' name, so +9 skips it and the eight characters of DataSet_: position 7 +
                        ' 9 = 16 yields Inv1.xml, trimmed to Inv1 below.
                        file_nbr = Mid(DataSourceFile, InStrRev(CrystalSource_File, "\") + 9)
                    End If
                Else
                    CrystalSource_File = Mid(DataSourceFile, 1, Len(DataSourceFile) - 4)
                    ' Without the prefix, C:\out\Inv1.xml gives C:\out\Inv1 as the output stem and
                    ' Inv1.xml here.
                    file_nbr = Mid(DataSourceFile, InStrRev(CrystalSource_File, "\") + 1)
                End If
                If UCase(output_type) = "PDF" Then
                    CrystalSource_File = CrystalSource_File & ".pdf"
                End If
                If UCase(output_type) = "EXCEL" Then
                    CrystalSource_File = CrystalSource_File & ".xls"
                End If
                If UCase(output_type) = "WORD" Then
                    CrystalSource_File = CrystalSource_File & ".doc"
                End If
                FileName = file_nbr
                FileName = Mid(FileName, 1, Len(FileName) - 4)
            End If

            CrystalDir = GetFSISetting("Crystal_Folder")
            ' With an empty Crystal_Folder setting, no report path is built here or in the
            ' fallback below.
            If Not CrystalDir = "" Then
                ' For a folder D:\CR and FileName Inv1 this gives D:\CR\CrystalReports\Inv1.rpt.
                CrystalSource = CrystalDir & "\CrystalReports\" & FileName & ".rpt"
            End If

            CrystalSource_Info = New System.IO.FileInfo(CrystalSource)
            ' When the report named after the data file is missing, the one named after
            ' DataSetOutput_Fin is tried instead, but only when that name ends in .xml:
            ' ...\DataSet_Delimited_A.xml leads to DataSet_Delimited_A.rpt.
            If Not CrystalSource_Info.Exists And Not CrystalDir = "" Then
                If Mid(DataSetOutput_Fin, Len(DataSetOutput_Fin) - 3) = ".xml" Then
                    DataSetName = Mid(DataSetOutput_Fin, InStrRev(DataSetOutput_Fin, "\") + 1)
                    DataSetName = Mid(DataSetName, 1, Len(DataSetName) - 4)
                End If
                CrystalSource = CrystalDir & "\CrystalReports\" & DataSetName & ".rpt"
            End If
            If UCase(output_type) = "EXCEL" Then
                ' Excel exports use a separate report with an Excel_ prefix, such as
                ' D:\CR\CrystalReports\Excel_Inv1.rpt; the prefix is applied after the fallback,
                ' so it reaches either name.
                CrystalSource = Replace(CrystalSource, "\CrystalReports\", "\CrystalReports\Excel_")
            End If

            ' Rebuilt after the Excel rename; this single existence result decides both the single
            ' export and every export in the stacked loop.
            CrystalSource_Info = New System.IO.FileInfo(CrystalSource)

            'MULTIPLE PDF REPORTS
            headta = ds.Tables("HeaderTable")
            headrow = headta.NewRow
            ' Only the first header row decides the mode, because the loop exits after one pass.
            For Each headrow In headta.Rows
                For Each col In headta.Columns
                    If col.ColumnName = "doc_nbr" Then
                        Key1 = headrow(col)
                    End If
                    If col.ColumnName = "addr_code" Then
                        site = headrow(col)
                    End If
                    If col.ColumnName = "fs_field6" Then
                        Key2 = headrow(col)
                    End If
                    If col.ColumnName = "fs_field7" Then
                        CustomerNbr = headrow(col)
                    End If
                Next
                If Key1 = Key2 And Not Key1 = "" Then
                    GenerateMultiplePdf = True
                End If
                ' Stacked mode is chosen when addr_code equals fs_field7 and both it and doc_nbr
                ' are non-empty; otherwise the whole dataset goes into one export.
                If site = CustomerNbr And Not site = "" And Not Key1 = "" Then
                    GenerateStack = True
                End If
                Exit For
            Next

            If Not GenerateStack Then
                If CrystalSource_Info.Exists Then
                    cr.Load(CrystalSource)
                    cr.SetDataSource(ds)
                    cr.Refresh()
                    ' The target is the data file's stem with the extension chosen above, so the
                    ' export lands beside the data file.
                    diskOpt.DiskFileName = CrystalSource_File
                    Dim crFormatOpt As CrystalDecisions.Shared.ExportOptions
                    crFormatOpt = cr.ExportOptions
                    crFormatOpt.DestinationOptions = diskOpt
                    crFormatOpt.ExportDestinationType = CrystalDecisions.Shared.ExportDestinationType.DiskFile
                    If UCase(output_type) = "PDF" Then
                        crFormatOpt.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.PortableDocFormat
                    End If
                    If UCase(output_type) = "EXCEL" Then
                        crFormatOpt.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.Excel
                    End If
                    If UCase(output_type) = "WORD" Then
                        crFormatOpt.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.WordForWindows
                    End If
                    cr.Export()
                Else
                    ' A missing report writes nothing, and the data file is still deleted after
                    ' this branch.
                    If GenerateLog Then
                        FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                        PrintLine(12, "CreatePDF Crystal Reports")
                        PrintLine(12, Now)
                        PrintLine(12, "Crystal Report: " & CrystalSource & " does not exist")
                        FileClose(12)
                    End If
                End If
            Else
                detailta = ds.Tables("DetailTable")
                detailrow = detailta.NewRow
                fhtable = ds.Tables("HeaderTable")
                fhrow = fhtable.NewRow
                'Starts Nos-0039
                headta_1 = ds.Tables("HeaderTable")
                headrow_1 = headta_1.NewRow
                footerta = ds.Tables("FooterTable")
                footerrow = footerta.NewRow
                ' FooterArray lists the first-column keys of header rows already placed in a file;
                ' index 0 is a placeholder, so the list counts as empty while UBound is 0.
                ReDim FooterArray(0)
                'Ends Nos-0039
                GenerateMultiplePdf = False

                ' Each header row either starts a new output file or is skipped because an earlier
                ' group already took it.
                For Each headrow_1 In headta_1.Rows
                    For Each col In headta_1.Columns
                        If col.ColumnName = "doc_nbr" Then
                            Key1 = headrow_1(col)
                        End If
                        If col.ColumnName = "addr_code" Then
                            site = headrow_1(col)
                        End If
                        If col.ColumnName = "fs_field1" Then
                            foval1 = headrow_1(col)
                        End If
                        If col.ColumnName = "fs_field2" Then
                            kfoval1 = headrow_1(col)
                        End If
                        If col.ColumnName = "fs_field6" Then
                            Key2 = headrow_1(col)
                        End If
                    Next
                    ' The group's header rows are merged into one header only when this row's
                    ' doc_nbr equals its fs_field6.
                    If Key1 = Key2 And Not Key1 = "" Then
                        GenerateMultiplePdf = True
                    Else
                        GenerateMultiplePdf = False
                    End If

                    'Starts Nos-0039
                    Dim existedFoterVal As Boolean = False
                    If UBound(FooterArray) > 0 Then
                        For item_addr = 0 To UBound(FooterArray)
                            ' Item(0) is the key shared with detail and footer rows; a match means
                            ' the row already went into an earlier file.
                            If headrow_1.Item(0) = FooterArray(item_addr) Then
                                existedFoterVal = True
                            End If
                        Next
                    End If

                    If existedFoterVal = False Then

                        'Ends Nos-0039
                        SourceDataSet = ds.Clone

                        'TO GET INTERMEDIATE HEADER ROWS
                        Dim HeaderArray(0) As Integer
                        ' HeaderArray collects, from index 1 and in table order, the keys of all
                        ' header rows with this doc_nbr; index 1 becomes the merged header's key.
                        ReDim HeaderArray(0)

                        If GenerateMultiplePdf Then
                            For Each fhrow In fhtable.Rows
                                If headrow_1("doc_nbr") = fhrow("doc_nbr") Then
                                    ReDim Preserve HeaderArray(UBound(HeaderArray) + 1)
                                    HeaderArray(UBound(HeaderArray)) = fhrow(0)
                                End If
                            Next
                        End If

                        ' Every header row with the same doc_nbr is recorded in FooterArray, so
                        ' none of them yields a file of its own later.
                        For Each fhrow In fhtable.Rows
                            If headrow_1("doc_nbr") = fhrow("doc_nbr") Then
                                ReDim Preserve FooterArray(UBound(FooterArray) + 1)
                                FooterArray(UBound(FooterArray)) = fhrow(0)
                                mastertable = SourceDataSet.Tables("DetailTable")
                                masterrow = mastertable.NewRow
                                fdtable = SourceDataSet.Tables("HeaderTable")
                                fdrow = fdtable.NewRow
                                footerta_1 = SourceDataSet.Tables("FooterTable")
                                footerrow_1 = footerta_1.NewRow
                                ' For header keys 5, 6 and 7 sharing doc_nbr A with fs_field6 A,
                                ' HeaderArray is (0, 5, 6, 7). Only header 5 is copied, the
                                ' details of 5, 6 and 7 are copied under key 5, and only footer 7
                                ' is copied, rekeyed to 5.
                                If GenerateMultiplePdf Then
                                    If fhrow(0) = HeaderArray(1) Then
                                        fdrow = fdtable.NewRow
                                        ' Columns are copied by position, which lines up because
                                        ' SourceDataSet is a clone of ds with the same schema.
                                        For y = 0 To fdtable.Columns.Count - 1
                                            fdrow(y) = fhrow(y)
                                        Next
                                        fdtable.Rows.Add(fdrow)
                                    End If
                                Else
                                    ' Without merging, each header row of the group is copied
                                    ' unchanged, so the file holds several headers.
                                    fdrow = fdtable.NewRow
                                    For y = 0 To fdtable.Columns.Count - 1
                                        fdrow(y) = fhrow(y)
                                    Next
                                    fdtable.Rows.Add(fdrow)
                                End If
                                For Each detailrow In detailta.Rows
                                    ' A detail row belongs to a header through equal first-column
                                    ' values.
                                    If fhrow(0) = detailrow(0) Then
                                        masterrow = mastertable.NewRow
                                        For z = 0 To mastertable.Columns.Count - 1
                                            masterrow(z) = detailrow(z)
                                        Next
                                        If GenerateMultiplePdf Then
                                            ' Rekeying moves every detail line of the group under
                                            ' the single merged header.
                                            masterrow(0) = HeaderArray(1)
                                        End If
                                        mastertable.Rows.Add(masterrow)
                                    End If
                                Next
                                SourceDataSet.AcceptChanges()
                                For Each footerrow In footerta.Rows
                                    If GenerateMultiplePdf Then
                                        If (fhrow(0) = footerrow(0)) Then
                                            ' Only the footer of the group's last header row is
                                            ' kept, so the merged file ends with one footer.
                                            If (footerrow.Item(0) = HeaderArray(UBound(HeaderArray))) Then
                                                footerrow_1 = footerta_1.NewRow
                                                For z = 0 To footerta_1.Columns.Count - 1
                                                    footerrow_1(z) = footerrow(z)
                                                Next
                                                footerrow_1(0) = HeaderArray(1)
                                                footerta_1.Rows.Add(footerrow_1)
                                            End If
                                        End If
                                    Else
                                        ' Without merging, every header in the group brings its
                                        ' own footers unchanged.
                                        If (fhrow(0) = footerrow(0)) Then
                                            footerrow_1 = footerta_1.NewRow
                                            For z = 0 To footerta_1.Columns.Count - 1
                                                footerrow_1(z) = footerrow(z)
                                            Next
                                            footerta_1.Rows.Add(footerrow_1)
                                        End If
                                    End If
                                Next
                                SourceDataSet.AcceptChanges()
                            End If
                        Next
                        ' The group is written with its schema to a work file in InputFiles named
                        ' with RndVal, so column types survive the reload below.
                        newCustomersFilename = RootDirectory & "\InputFiles\tmpdataset" & RndVal & ".xml"
                        SourceDataSet.WriteXml(newCustomersFilename, XmlWriteMode.WriteSchema)
                        SourceDataSet.Dispose()

                        FInterim_Src = ""

                        FileOpen(3, newCustomersFilename, OpenMode.Input)

                        ' The loop reads one line before testing EOF, and rejoins each line with a
                        ' CRLF.
                        Do
                            New_Interim_File = LineInput(3)
                            FInterim_Src = FInterim_Src & New_Interim_File & vbCrLf
                        Loop Until EOF(3)

                        FileClose(3)
                        Kill(newCustomersFilename)
                        If Not GetFSISetting("Encoding") = "" Then
                            ' Only the first occurrence of standalone, the one in the declaration
                            ' WriteXml writes, gets the setting placed before it: Encoding UTF-8
                            ' gives encoding="UTF-8" standalone.
                            FInterim_Src = Replace(FInterim_Src, "standalone", "encoding=" & Chr(34) & GetFSISetting("Encoding") & Chr(34) & " standalone", 1, 1)
                        End If

                        ' The edited text goes back to the same work path, is read into a fresh
                        ' dataset and the file is deleted again, so only in-memory data reaches
                        ' the report.
                        New_RndVal = RootDirectory & "\InputFiles\tmpdataset" & RndVal & ".xml"
                        FileOpen(4, New_RndVal, OpenMode.Output)
                        PrintLine(4, FInterim_Src)
                        FileClose(4)

                        Dim filedataset As New DataSet("NewDataSet")
                        filedataset.ReadXml(New_RndVal)
                        Kill(New_RndVal)

                        ' Each file is named from the current header row's doc_nbr, addr_code,
                        ' fs_field1 and fs_field2 through CleanFileName, such as A_S1_X_Y.pdf in
                        ' FSOutput.
                        CrystalSource_File = FSOutput & "\" & CleanFileName(Key1 & "_" & site & "_" & foval1 & "_" & kfoval1)

                        If UCase(output_type) = "PDF" Then
                            CrystalSource_File = CrystalSource_File & ".pdf"
                        End If
                        If UCase(output_type) = "EXCEL" Then
                            CrystalSource_File = CrystalSource_File & ".xls"
                        End If
                        If UCase(output_type) = "WORD" Then
                            CrystalSource_File = CrystalSource_File & ".doc"
                        End If

                        ' The existence result dates from before the loop, so a missing report
                        ' logs once per group and writes no file.
                        If CrystalSource_Info.Exists Then
                            cr.Load(CrystalSource)
                            cr.SetDataSource(filedataset)
                            cr.Refresh()
                            diskOpt.DiskFileName = CrystalSource_File
                            Dim crFormatOpt3 As CrystalDecisions.Shared.ExportOptions
                            crFormatOpt3 = cr.ExportOptions
                            crFormatOpt3.DestinationOptions = diskOpt
                            crFormatOpt3.ExportDestinationType = CrystalDecisions.Shared.ExportDestinationType.DiskFile
                            If UCase(output_type) = "PDF" Then
                                crFormatOpt3.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.PortableDocFormat
                            End If
                            If UCase(output_type) = "EXCEL" Then
                                crFormatOpt3.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.Excel
                            End If
                            If UCase(output_type) = "WORD" Then
                                crFormatOpt3.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.WordForWindows
                            End If
                            cr.Export()
                            ' Closing after each export lets the next group load the report
                            ' afresh; the Finally closes it once more.
                            cr.Close()
                        Else
                            If GenerateLog Then
                                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                                PrintLine(12, "Create Multiple PDF Reports")
                                PrintLine(12, Now)
                                PrintLine(12, "Crystal Report: " & CrystalSource & " does not exist")
                                FileClose(12)
                            End If
                        End If
                        filedataset.Dispose()

                    End If
                    'Ends Nos-0039
                Next
            End If
            ds.Dispose()
            ' Reached only when no exception occurred, so a failed run leaves the data file in
            ' place.
            Kill(DataSourceFile)
        Catch ex As Exception
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "CreatePDF")
                PrintLine(12, Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
            ' The error still reaches the caller after logging, and the Finally closes and
            ' disposes the report document on every path.
            Throw
        Finally
            cr.Close()
            cr.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Sets VersionFSI from the last character of the third column of the Val_100 row in
    ''' Res_FSI.xml: C gives FSIClient, D gives StdClient and E gives Server. Any other letter, a
    ''' missing file or any error leaves VersionFSI as it was, because the Catch is empty.
    ''' </summary>
    Public Sub FSI_Version()
        Dim ds As New DataSet
        Dim c_fsidataset As String
        Dim Set_Ds As DataSet = New DataSet
        Dim ts As DataRow
        Dim tb As DataTable
        Try
            c_fsidataset = RootDirectory & "\SetFiles\Res_FSI.xml"
            ds.ReadXml(c_fsidataset)
            tb = ds.Tables("Set_Row")
            ts = tb.NewRow
            For Each ts In tb.Rows
                If ts(0) = "Val_100" Then
                    If Right(ts(2), 1) = "C" Then
                        VersionFSI = "FSIClient"
                    End If
                    If Right(ts(2), 1) = "D" Then
                        VersionFSI = "StdClient"
                    End If
                    If Right(ts(2), 1) = "E" Then
                        VersionFSI = "Server"
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns the value of the column named par_name from the Parameters rows whose Parameters_Use
    ''' is Runtime; when several rows match, the last one wins. When the file is missing, nothing
    ''' matches or reading fails, the result is Nothing, which VB compares equal to "", so callers
    ''' testing for an empty string treat the setting as unset.
    ''' </summary>
    Public Function GetFSISetting(ByVal par_name As String) As String
        Dim Mi_row As DataRow
        Dim Mi_src As DataSet
        Dim ta As DataTable
        Dim Fi As Integer
        Dim Exi_File
        Try
            Exi_File = New System.IO.FileInfo(FSI_Parameters)
            If Exi_File.Exists = True Then
                Mi_src = New DataSet
                Mi_src.ReadXml(FSI_Parameters)
                ta = Mi_src.Tables("Parameters")
                Mi_row = ta.NewRow
                For Each Mi_row In ta.Rows
                    If Mi_row("Parameters_Use") = "Runtime" Then
                        For Fi = 0 To ta.Columns.Count - 1
                            If ta.Columns(Fi).ColumnName = par_name Then
                                GetFSISetting = Mi_row(Fi)
                            End If
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
        End Try


    End Function
End Module
