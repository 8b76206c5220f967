Imports System
Imports System.IO
Imports System.Data

''' <summary>
''' Module1 holds the paths and data sets that Main shares while it lists files, runs the companion
''' tool and writes the page.
''' </summary>
Module Module1

    ' ------------------------------------------------------------
    '  Module variables and properties
    ' ------------------------------------------------------------

    Public Prog_folder As String
    ''' <summary>
    ''' Base folder for every other path the program uses: SetFiles for configuration, InputFiles
    ''' for temporary files, and bin for the companion tool.
    ''' </summary>
    Public RootDirectory As String
    '
    Public DirDataset As String
    ''' <summary>
    ''' Full path of the plain-text listing that Main writes and then passes to the companion tool;
    ''' it is deleted at the end of every run that matched a page key.
    ''' </summary>
    Public DirFile As String
    ''' <summary>
    ''' Only the name of the data file the companion tool is asked to save under InputFiles; Main
    ''' reads that file back into ds to build the folder tables.
    ''' </summary>
    Public DirFileXML As String
    '
    Public ListHTML As String
    Public ListPath As String
    Public ListPathVal As String


    ''' <summary>
    ''' Receives the companion tool's data file, whose HeaderTable rows describe folders and whose
    ''' DetailTable rows describe files.
    ''' </summary>
    Private ds As New DataSet("FS_BatchList")
    Private ds_temp As New Dataset
    ''' <summary>
    ''' Loaded from HtmlPages.xml; its PageLines table says which folders and file patterns belong
    ''' to each page key.
    ''' </summary>
    Private ds_batch As New DataSet("FS_HTMLPages")


    ''' <summary>
    ''' The arguments are used by position: 0 is the page key, 1 is the HTML page path, and the
    ''' optional 2 is stored in ListPath. With fewer than two arguments the run ends before any file
    ''' is read.
    ''' </summary>
    Sub Main(ByVal CmdArgs() As String)

        Prog_folder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFiles)
        ' The special-folder path is fetched first, because every later path is built on this
        ' root.
        RootDirectory = Prog_folder & "\Dorvitia Stream\Dorvitia Stream Integration"
        '
        Dim StartupFile As String
        '
        Dim InputDir_Params As String
        '
        Dim TimeSeed As Integer = 1 + System.DateTime.Now.Millisecond
        ' FileSuffix becomes the numeric suffix of the temporary file names. For example, 499 ms gives TimeSeed
        ' = 500; minute 9, second 19 and Rnd 0.5 then give Int(500 * 10 * 20 * 1.5) = 150000, so
        ' the listing is Dir_Files_List_150000.txt. The largest product, 1000 * 60 * 60 * 2, still
        ' fits in an Integer.
        Dim FileSuffix As Integer
        '
        Dim PageKey As String
        '
        Dim dt_statup As Date
        ' dt ends up holding the newest LastWriteTime among all listed files, and dt_statup holds
        ' the existing page's LastWriteTime; the page is rewritten only when dt is later.
        Dim dt As Date
        '
        Dim PageOpen As Boolean = False
        '
        FileSuffix = Int(TimeSeed * (System.DateTime.Now.Minute + 1) * (System.DateTime.Now.Second + 1) * (Rnd() + 1))
        '
        StartupFile = RootDirectory & "\SetFiles\HtmlPages.xml"
        '
        Try
            '
            If CmdArgs.Length >= 2 Then
                ' An empty page key ends the program at once; a non-empty key is matched against
                ' column 1 of PageLines.
                If CmdArgs(0) <> "" Then
                    PageKey = CmdArgs(0)
                Else
                    Exit Sub
                End If
            End If
            '
        Catch ex As Exception
            '
        End Try
        '
        '  NEED TO GET DATE START UP OF THE PROCESS
        '
        Try
            '
            ListHTML = ""
            ' Both dates start at the same baseline. When the page file does not exist yet, any
            ' listed file newer than the baseline therefore causes the page to be written.
            dt = CDate("01/01/1970")
            dt_statup = CDate("01/01/1970")
            '
            If CmdArgs.Length >= 2 Then
                ' The second argument is taken as the page path only if it contains ".html";
                ' otherwise ListHTML stays empty and dt_statup keeps its baseline.
                If InStr(CmdArgs(1), ".html") <> 0 Then
                    '
                    ListHTML = CmdArgs(1)
                    '
                    Dim NewFile As New FileInfo(ListHTML)
                    '
                    If NewFile.Directory.Exists = False Then
                        ' If the page's folder is missing, nothing is listed or written.
                        Exit Sub
                    End If
                    '
                    '  File already exist
                    '
                    If NewFile.Exists = True Then
                        '
                        dt_statup = NewFile.LastWriteTime
                        '
                    End If
                    '
                End If
                '
            Else
                '
                Exit Sub
                '
            End If
            '
        Catch ex As Exception
            '
        End Try
        '
        Try
            '
            ListPath = ""
            '
            If CmdArgs.Length = 3 Then
                ListPath = CmdArgs(2)
            End If
            '
        Catch ex As Exception
            '
        End Try
        '
        '  READ DIRECTORY FOR BATCH
        '
        Try

            ' PageLines columns are read by position: 1 is the page key, 3 is the file pattern, 4
            ' is the folder, 7 is the page colour and 8 is the page title.
            ds_batch.ReadXml(RootDirectory & "\SetFiles\HtmlPages.xml")

            Dim PagesList As DataTable = ds_batch.Tables("PageLines")
            Dim PagesListRow As DataRow
            '
            PagesListRow = PagesList.NewRow
            '
            DirFile = RootDirectory & "\InputFiles\Dir_Files_List_" & FileSuffix & ".txt"
            DirFileXML = "Files_List_" & FileSuffix & ".xml"
            '
            Dim Parameter_Val As Boolean = False
            '
            For Each PagesListRow In PagesList.Rows
                '
                If PagesListRow.Item(1) = PageKey Then
                    ' The key is checked before the listing file is opened, so an unmatched key
                    ' creates no temporary files.
                    Parameter_Val = True
                End If
                '
            Next
            '
            If Parameter_Val Then
                '
                FileOpen(4, DirFile, OpenMode.Output)
                ' The listing layout the companion tool reads is one header line, then a
                ' "Directory:" block for each matched row, then three lines per file: "*** name",
                ' the date and the size.
                PrintLine(4, "Files List ")
                '
                Dim strHtmlColor As String
                Dim strTitleHTML As String
                '
                For Each PagesListRow In PagesList.Rows
                    '
                    '  READ RECORD BY RECORD
                    '
                    If PagesListRow.Item(1) = PageKey Then
                        '
                        '  TITLE PAGE
                        '
                        PrintLine(4, "Directory: " & PagesListRow.Item(4))
                        PrintLine(4, "           " & PagesListRow.Item(5))
                        PrintLine(4, "           " & PagesListRow.Item(7))
                        PrintLine(4, "           " & PagesListRow.Item(8))
                        '
                        '  SET COLOR PROPERTIES
                        '
                        strHtmlColor = PagesListRow.Item(7)
                        ' These values are overwritten by each matching row, so when several rows
                        ' share the key, the last row's colour and title style the page.
                        strTitleHTML = PagesListRow.Item(8)
                        '
                        Dim xDir As String  '  DIRECTORY PARAMETERS
                        ' xDir joins the folder and the pattern, for example C:\Out and *.csv give
                        ' C:\Out\*.csv. Dir(xDir) returns the first matching name, each Dir() call
                        ' returns the next one, and "" ends the loop.
                        Dim xVal As String
                        '
                        xDir = PagesListRow.Item(4) & "\" & PagesListRow.Item(3)
                        '
                        xVal = Dir(xDir)
                        '
                        ' Loop through each file in the directory.
                        Do While xVal <> ""
                            PrintLine(4, "*** " & xVal)
                            ' Dir returns only the file name, so the full path is rebuilt from the
                            ' folder column before the date and size are read.
                            Dim xFile As New FileInfo(PagesListRow.Item(4) & "\" & xVal)
                            '
                            PrintLine(4, "    " & xFile.LastWriteTime)
                            ' Keeps the latest write time seen across every folder of the page,
                            ' not just the current one.
                            If dt < xFile.LastWriteTime Then
                                dt = xFile.LastWriteTime
                            End If
                            PrintLine(4, "    " & xFile.Length)
                            '
                            xVal = Dir()  '  Get next file.
                        Loop
                        '
                    End If
                    '
                Next
                '
                FileClose(4)
                '
                Dim strTitle As String
                ' The organization title comes from the registry through GetSetting, which returns
                ' "" when no value is stored.
                Dim StrMessage As String
                '
                strTitle = GetSetting("Dorvitia Stream", "Startup", "Organization", "")
                '
                StrMessage = """" & RootDirectory & "\bin\SolmeVio.exe"" ""DATASET"""
                ' The quoted arguments passed to SolmeVio.exe are the DATASET mode, the listing
                ' path, a log XML, the InputFiles folder, an empty argument, "Save_As" and the
                ' data file name.
                StrMessage = StrMessage & " """ & DirFile & """"
                StrMessage = StrMessage & " """ & RootDirectory & "\SetFiles\FSI_Log_Dir.xml"""
                StrMessage = StrMessage & " """ & RootDirectory & "\InputFiles"" """""
                StrMessage = StrMessage & " ""Save_As"""
                ' Any old data file with this name is deleted before the tool runs, so if the file
                ' exists afterwards, this run's tool wrote it.
                StrMessage = StrMessage & " """ & DirFileXML & """"
                '
                Dim NewFile As New FileInfo(RootDirectory & "\InputFiles\" & DirFileXML)
                '
                '  File already exist
                '
                If NewFile.Exists Then
                    '
                    Kill(RootDirectory & "\InputFiles\" & DirFileXML)
                    '
                End If
                '
                If dt_statup < dt AndAlso ListHTML <> "" Then
                    '
                    Shell(StrMessage, AppWinStyle.MinimizedFocus, True, 100000)
                    '
                    Dim NewFileXML As New FileInfo(RootDirectory & "\InputFiles\" & DirFileXML)
                    '
                    If NewFileXML.Exists = False Then
                        '
                        Dim HtmlContent As String       '  HTML Page Line
                        '
                        FileOpen(5, ListHTML, OpenMode.Output)
                        PageOpen = True
                        '
                        HtmlContent = "<HTML><HEAD><TITLE> FSI - " & strTitleHTML & "</TITLE></HEAD>"
                        ' This branch runs when the tool left no data file, either because it
                        ' failed or because it was still running when the 100000 ms wait given to
                        ' Shell ran out. The page then gets only its header and titles, with no
                        ' folder tables.
                        PrintLine(5, HtmlContent)
                        HtmlContent = "<BODY link=#0000ff bgColor=" & strHtmlColor & ">"
                        PrintLine(5, HtmlContent)
                        HtmlContent = "<FONT style= "" font-family: Verdana, Geneva, Arial, Helvetica,sans-serif; font-size: 12px;"">"
                        PrintLine(5, HtmlContent)
                        HtmlContent = "<TABLE bgcolor=""" & strHtmlColor & """ border=""0""" & _
                                      "bordercolor=""#D7D7D7"" cellpadding=""1"" width=""100%"" cellspacing=""1""" & _
                                      "style="" border-collapse: collapse; font-size: 12px;"">"
                        PrintLine(5, HtmlContent)
                        PrintLine(5, "  <tr>")
                        ' The header always shows the time the page was written, not the files'
                        ' dates.
                        PrintLine(5, "       <th width=""23%"" align=""left""><B> Date: " & Now & "</B></th>")
                        PrintLine(5, "       <th width=""67%"" align=""right"">HTML Page generated by Dorvitia Stream Integration</th>")
                        PrintLine(5, "  </tr>")
                        PrintLine(5, "</TABLE>")
                        '
                        PrintLine(5, "<P><H3><FONT style="" font-size: 12px;"" color=#000080><B>" & strTitle & "</B></FONT></H3></P>")
                        PrintLine(5, "<P></P>")
                        PrintLine(5, "<P><H2><FONT style="" font-size: 12px;"" color=#000080><B><I>" & strTitleHTML & "</I></B></FONT></H2></P>")
                        '
                        PrintLine(5, "</FONT>")
                        PrintLine(5, "</BODY>")
                        PrintLine(5, "</HTML>")
                        '
                        FileClose(5)
                        PageOpen = False
                        '
                    Else
                        '
                        ds.ReadXml(RootDirectory & "\InputFiles\" & DirFileXML)
                        '
                        Dim Del_Content As DataTable = ds.Tables("DetailTable")
                        Dim Del_Row As DataRow
                        '
                        Dim Header_Content As DataTable = ds.Tables("HeaderTable")
                        Dim Header_Row As DataRow
                        '
                        Header_Row = Header_Content.NewRow
                        ' These new rows are never added to their tables; the For Each loops below
                        ' reassign both variables.
                        Del_Row = Del_Content.NewRow
                        '
                        '  THE FILE EXIST
                        '
                        Dim HtmlContent As String       '  HTML Page Line
                        '
                        FileOpen(5, ListHTML, OpenMode.Output)
                        PageOpen = True
                        '
                        HtmlContent = "<HTML><HEAD><TITLE> FSI - " & strTitleHTML & "</TITLE></HEAD>"
                        ' This branch builds the same header as the empty-data branch, then adds
                        ' one table for each folder in HeaderTable.
                        PrintLine(5, HtmlContent)
                        HtmlContent = "<BODY link=#0000ff bgColor=""" & strHtmlColor & """>"
                        PrintLine(5, HtmlContent)
                        HtmlContent = "<FONT style= "" font-family: Verdana, Geneva, Arial, Helvetica,sans-serif; font-size: 12px;"">"
                        PrintLine(5, HtmlContent)
                        HtmlContent = "<TABLE bgcolor=""" & strHtmlColor & """ border=""0""" & _
                                      "bordercolor=""#D7D7D7"" cellpadding=""1"" width=""100%"" cellspacing=""1""" & _
                                      "style="" border-collapse: collapse; font-size: 12px;"">"
                        PrintLine(5, HtmlContent)
                        PrintLine(5, "  <tr>")
                        PrintLine(5, "       <th width=""23%"" align=""left""><B> Date: " & Now & "</B></th>")
                        PrintLine(5, "       <th width=""67%"" align=""right"">HTML Page generated by Dorvitia Stream Integration</th>")
                        PrintLine(5, "  </tr>")
                        PrintLine(5, "</TABLE>")
                        '
                        PrintLine(5, "<P><FONT style="" font-size: 18px;"" color=#000080><B>" & strTitle & "</B></FONT></P>")
                        PrintLine(5, "<P></P>")
                        PrintLine(5, "<P><H2><FONT style="" font-size: 12px;"" color=#000080><B><I>" & strTitleHTML & "</I></B></FONT></H2></P>")
                        '
                        For Each Header_Row In Header_Content.Rows
                            '
                            PrintLine(5, "<P><FONT style="" font-size: 14px;"" color=#000080><B> Folder: " & _
                                      Header_Row.Item(1) & "</B></FONT></P>")
                            '
                            PrintLine(5, "<TABLE bgcolor=""" & strHtmlColor & """ border=""1""" & _
                                                     "bordercolor=""#D7D7D7"" cellpadding=""1"" width=""90%"" cellspacing=""1""" & _
                                                     "style="" border-collapse: collapse; font-size: 12px;"">")
                            PrintLine(5, "  <tr>")
                            PrintLine(5, "       <th width=""23%"" align=""left"">Date</th>")
                            PrintLine(5, "       <th width=""10%"" align=""left"">File Size</th>")
                            PrintLine(5, "       <th width=""67%"" align=""left"">File Name</th>")
                            PrintLine(5, "  </tr>")
                            ' Detail rows are joined to their folder by comparing column 0, so
                            ' every folder scans all detail rows. Files whose column 0 matches no
                            ' header row never appear.
                            For Each Del_Row In Del_Content.Rows
                                '
                                If Header_Row.Item(0) = Del_Row.Item(0) Then
                                    '
                                    PrintLine(5, "  <tr>")
                                    ' DetailTable column 2 is the file date and column 3 is its
                                    ' size, matching the header cells above.
                                    PrintLine(5, "       <th width=""23%"" align=""left"">" & Del_Row.Item(2) & "</th>")
                                    PrintLine(5, "       <th width=""10%"" align=""left"">" & Del_Row.Item(3) & "</th>")
                                    ' The link target is HeaderTable column 2 joined to the file
                                    ' name from DetailTable column 1 with a backslash. For
                                    ' example, C:\Out and a.csv give C:\Out\a.csv.
                                    PrintLine(5, "       <th width=""67%"" align=""left"">" & "<a href=""" & Header_Row.Item(2) & "\" & Del_Row.Item(1) & """>" & Del_Row.Item(1) & "</a>" & "</th>")
                                    PrintLine(5, "  </tr>")
                                    '
                                End If
                                '
                            Next
                            '
                            PrintLine(5, "</TABLE>")
                            ' Closes the folder's table and adds spacing before the next folder
                            ' heading.
                            PrintLine(5, "<P></P>")
                            '
                        Next
                        '
                        PrintLine(5, "</FONT>")
                        PrintLine(5, "</BODY>")
                        PrintLine(5, "</HTML>")
                        ' The page is closed only after every folder table has been written, so a
                        ' failure partway leaves an incomplete page, which is then removed.
                        FileClose(5)
                        PageOpen = False
                        '
                    End If
                End If
                '
                Dim NewFileXML1 As New FileInfo(RootDirectory & "\InputFiles\" & DirFileXML)
                '
                '  File already exist
                '
                If NewFileXML1.Exists Then
                    '
                    Kill(RootDirectory & "\InputFiles\" & DirFileXML)
                    '
                End If
                '
                Kill(DirFile)
                '
            End If
            '
        Catch ex1 As Exception
            '
            Try
                FileClose(4, 5)
                If File.Exists(DirFile) Then Kill(DirFile)
                If File.Exists(RootDirectory & "\InputFiles\" & DirFileXML) Then Kill(RootDirectory & "\InputFiles\" & DirFileXML)
                If PageOpen Then Kill(ListHTML)
            Catch
            End Try
            '
        End Try
        '
        ds.Clear()
        ' Clearing both data sets empties the rows loaded during this run; by this point the data
        ' file and the listing have already been deleted on the normal path.
        ds_batch.Clear()
        '
    End Sub

End Module
