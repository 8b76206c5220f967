Option Strict Off
Option Explicit On

Public Class frmImport
    Inherits System.Windows.Forms.Form

#Region "Declaration"
    ''' <summary>
    ''' Path picked in the dialog, which the second pass reads as the source of the imported
    ''' definitions.
    ''' </summary>
    Dim File_imp As String
    ''' <summary>
    ''' Filtered copy of the current settings, written by the first pass. The merge copies it to
    ''' the front of the rebuilt settings file and rescans it for every imported Title.
    ''' </summary>
    Dim Keep_settings As String
    ''' <summary>
    ''' Filtered copy of the chosen file, written by the second pass and read record by record
    ''' during the merge.
    ''' </summary>
    Dim Temp_settings As String

#End Region

#Region "New"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call 

    End Sub
#End Region

#Region "Click"

    ''' <summary>
    ''' Runs three passes: filter the current settings into Keep_settings, filter the chosen
    ''' file into Temp_settings, then rebuild FileSettings from both. File numbers 8, 9 and 13
    ''' are reused across passes, so each pass closes its handles before the next one opens
    ''' them. Any exception silently ends the pass it happens in, except during the merge,
    ''' where the backup is copied back over FileSettings and the user is told.
    ''' </summary>
    Private Sub cmdImport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdImport.Click
        Dim wait_frm As New frmWait
        Dim Import_ok, Dorvitia_file As Boolean
        Dim I, cpt As Integer
        Dim cpt_setting As Integer
        ' Slot 0 stays empty because both keyword loops run from 1 to UBound, which is 10.
        Dim Key_words(10) As String
        Dim Same_label As Boolean
        Dim buf As String
        Dim Rec_Already As Boolean
        Dim X As SelSt
        Dim Backup_file As String = ""
        Dim Merging As Boolean = False

        Import_ok = True
        Dorvitia_file = False
        Same_label = False
        Try
            CommonDialog2.InitialDirectory = RootDirectory
            CommonDialog2.ShowDialog()
            Key_words(1) = "ColumnsLabels"
            Key_words(2) = "DetailColumn"
            Key_words(3) = "DetailPivot"
            Key_words(4) = "DetailRowRef"
            Key_words(5) = "FooterPivot"
            Key_words(6) = "FooterRef"
            Key_words(7) = "HeaderPivot"
            Key_words(8) = "HeaderRef"
            Key_words(9) = "Title"
            Key_words(10) = "DelSelectedRow"
            ' Open File and Delete unrelevant parts
            lblImportFile.Text = CommonDialog2.FileName
            File_imp = CommonDialog2.FileName
            CommonDialog2.Dispose()
            Refresh()
            Keep_settings = RootDirectory & "\SetFiles\DorvitiaSet_Keep.fss"
            Temp_settings = RootDirectory & "\SetFiles\FS_Temp.fss"
            ' Backs up the current settings by replacing the last four characters with a
            ' number from 1 to 1000, moved up past any backup already present, plus ".fss",
            ' so "Set.fss" becomes, for example, "Set537.fss".
            cpt = CInt(Int(1000 * Rnd() + 1))
            Do While System.IO.File.Exists(Mid(FileSettings, 1, Len(FileSettings) - 4) & cpt & ".fss")
                cpt = cpt + 1
            Loop
            Backup_file = Mid(FileSettings, 1, Len(FileSettings) - 4) & cpt & ".fss"
            FileCopy(FileSettings, Backup_file)
            FileOpen(8, FileSettings, OpenMode.Input)
            FileOpen(9, Keep_settings, OpenMode.Output)
            ' A line is kept only if it has at least nine commas (ten or more fields) and a
            ' keyword appears within its first 15 characters. Dorvitia_file records that at
            ' least one line was kept.
            Do Until EOF(8)
                buf = LineInput(8)
                If Len(buf) > 0 Then
                    ' The flag is reset for each line here, so a short line in the current
                    ' settings is only dropped and does not stop the import.
                    Import_ok = True
                    cpt = 0
                    For I = 1 To Len(buf)
                        If Mid(buf, I, 1) = "," Then cpt = cpt + 1
                    Next
                    If cpt < 9 Then Import_ok = False
                    For I = 1 To UBound(Key_words)
                        If InStr(Mid(buf, 1, 15), Key_words(I)) > 0 And Import_ok Then
                            PrintLine(9, buf)
                            Dorvitia_file = True
                        End If
                    Next I
                End If
            Loop
            FileClose(9)
            FileClose(8)
        Catch ex As Exception
        End Try

        ' Disabled so the import can run only once while the form stays open.
        cmdImport.Enabled = False
        Try
            wait_frm.Show()
            FileOpen(8, File_imp, OpenMode.Input)
            FileOpen(9, Temp_settings, OpenMode.Output)
            ' Set once for the whole file rather than per line. After the first non-empty line
            ' with fewer than nine commas, no later line is written and the file is rejected
            ' at the check below.
            Import_ok = True
            Do Until EOF(8)
                buf = LineInput(8)
                If Len(buf) > 0 Then
                    cpt = 0
                    For I = 1 To Len(buf)
                        If Mid(buf, I, 1) = "," Then cpt = cpt + 1
                    Next
                    If cpt < 9 Then Import_ok = False
                    For I = 1 To UBound(Key_words)
                        If InStr(Mid(buf, 1, 15), Key_words(I)) > 0 And Import_ok Then
                            PrintLine(9, buf)
                            Same_label = True
                        End If
                    Next
                End If
            Loop
            FileClose(9)
            FileClose(8)
        Catch ex As Exception
        End Try

        ' Only the second pass decides this, because the flag was reset before the chosen file
        ' was read.
        If Not Import_ok Then
            wait_frm.Hide()
            MsgBox("This File does not have a correct format")
            Exit Sub
        End If

        Try
            ' The merge runs only when both filtered files kept at least one line. Otherwise
            ' FileSettings is left as it was and the count shown is 0.
            If Same_label And Dorvitia_file Then
                Merging = True
                FileOpen(9, FileSettings, OpenMode.Output)
                FileOpen(8, Temp_settings, OpenMode.Input)
                FileOpen(13, Keep_settings, OpenMode.Input)
                ' Existing records come first. Each record is eleven comma-separated fields,
                ' read with Input and written back with WriteLine, which quotes the string
                ' fields again.
                Do Until EOF(13)
                    Input(13, VarSTY.SelType)
                    Input(13, VarSTY.SelText)
                    Input(13, VarSTY.SelRow)
                    Input(13, VarSTY.SelCol)
                    Input(13, VarSTY.SelLen)
                    Input(13, VarSTY.NbrChar)
                    Input(13, VarSTY.selLabel)
                    Input(13, VarSTY.ListName)
                    Input(13, VarSTY.selRef)
                    Input(13, VarSTY.RefRows)
                    Input(13, VarSTY.OrdNbr)
                    WriteLine(9, VarSTY.SelType, VarSTY.SelText, VarSTY.SelRow, VarSTY.SelCol, VarSTY.SelLen, VarSTY.NbrChar, VarSTY.selLabel, VarSTY.ListName, VarSTY.selRef, VarSTY.RefRows, VarSTY.OrdNbr)
                Loop
                FileClose(13)
                cpt_setting = 0
                ' cpt_setting counts only the Title records actually written. For example,
                ' three imported Titles where one matches an existing Title on both SelText
                ' and selLabel gives 2.
                Do Until EOF(8)
                    Input(8, VarSTY.SelType)
                    Input(8, VarSTY.SelText)
                    Input(8, VarSTY.SelRow)
                    Input(8, VarSTY.SelCol)
                    Input(8, VarSTY.SelLen)
                    Input(8, VarSTY.NbrChar)
                    Input(8, VarSTY.selLabel)
                    Input(8, VarSTY.ListName)
                    Input(8, VarSTY.selRef)
                    Input(8, VarSTY.RefRows)
                    Input(8, VarSTY.OrdNbr)

                    ' Keep_settings is reopened on number 13 and scanned from the start for
                    ' each imported Title, while 8 and 9 stay open.
                    If VarSTY.SelType = "Title" Then
                        FileOpen(13, Keep_settings, OpenMode.Input)
                        Rec_Already = False
                        Do Until EOF(13)
                            Input(13, X.SelType)
                            Input(13, X.SelText)
                            Input(13, X.SelRow)
                            Input(13, X.SelCol)
                            Input(13, X.SelLen)
                            Input(13, X.NbrChar)
                            Input(13, X.selLabel)
                            Input(13, X.ListName)
                            Input(13, X.selRef)
                            Input(13, X.RefRows)
                            Input(13, X.OrdNbr)

                            If X.SelType = "Title" Then
                                If VarSTY.SelText = X.SelText And VarSTY.selLabel = X.selLabel Then
                                    Rec_Already = True
                                End If
                            End If
                        Loop
                        FileClose(13)
                    End If
                    ' Rec_Already changes only at Title records, so each non-Title record
                    ' follows the decision made for the last Title before it. Rows under a
                    ' duplicate Title are dropped along with it, and rows before the first
                    ' Title are written.
                    If Not Rec_Already Then
                        WriteLine(9, VarSTY.SelType, VarSTY.SelText, VarSTY.SelRow, VarSTY.SelCol, VarSTY.SelLen, VarSTY.NbrChar, VarSTY.selLabel, VarSTY.ListName, VarSTY.selRef, VarSTY.RefRows, VarSTY.OrdNbr)
                        If VarSTY.SelType = "Title" Then
                            cpt_setting = cpt_setting + 1
                        End If
                    End If
                Loop
                FileClose(8)
                FileClose(9)
                Merging = False
            End If
            wait_frm.Hide()
            ' Shown after the merge, or with 0 when the merge was skipped.
            lblComment.Text = cpt_setting & " Dorvitia Stream Reports Settings have been loaded"
            ' Settings_XML runs again when the form closes, through OnClosing.
            Settings_XML()
        Catch ex As Exception
            If Merging Then
                FileClose(8, 9, 13)
                FileCopy(Backup_file, FileSettings)
                wait_frm.Hide()
                MsgBox("This File does not have a correct format")
            End If
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()

    End Sub
#End Region

#Region "Load"
    Private Sub frmImport_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        lblComment.Text = "Please select a file containing Dorvitia Stream Reports Settings"
    End Sub

    ''' <summary>
    ''' Runs Settings_XML on every close, whether or not an import happened, and ignores any
    ''' exception it throws.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)

        Try
            Settings_XML()

        Catch ex As Exception

        End Try

    End Sub
#End Region

End Class
