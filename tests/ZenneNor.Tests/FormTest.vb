' Test helper shared by the ZenneNor tests. Windows Forms under Mono wants one UI thread, so every
' job runs on one thread kept for the whole test run. While a job runs, a timer on that thread
' answers each modal MsgBox/MessageBox, InputBox or file dialog it shows (Mono shows them as forms
' in Application.OpenForms), so no test blocks on a dialog under Xvfb, and records their text.
Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module FormTest

    Private ReadOnly Jobs As New BlockingCollection(Of Action)
    Private UiThread As Thread
    ' An exception that a handler let through to the message loop, while a job runs.
    Private Unhandled As Exception

    ''' <summary>
    ''' Runs job on the UI thread and answers the dialogs it shows, in order: a DialogResult or
    ''' MsgBoxResult for a message box, a String for an InputBox or a file dialog (Nothing cancels).
    ''' Past the answers given, a message box gets its default button and an InputBox its OK.
    ''' Returns the text of each dialog (message, or the InputBox prompt). An exception of the job, or one
    ''' that a handler lets through to the message loop, is thrown again here.
    ''' </summary>
    Public Function RunAnswering(ByVal job As Action, ByVal ParamArray answers() As Object) As List(Of String)
        Dim said As New List(Of String)
        Dim failure As Exception = Nothing
        Dim done As New ManualResetEventSlim(False)
        StartUiThread()
        Jobs.Add(Sub()
                     Dim answered As New HashSet(Of Form)
                     Dim nextAnswer As Integer = 0
                     Dim timer As New System.Windows.Forms.Timer With {.Interval = 50}
                     AddHandler timer.Tick, Sub()
                                                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                                    If answered.Contains(f) OrElse Not IsDialog(f) Then Continue For
                                                    answered.Add(f)
                                                    Dim answer As Object = Nothing
                                                    Dim given As Boolean = nextAnswer < answers.Length
                                                    If given Then answer = answers(nextAnswer) : nextAnswer += 1
                                                    said.Add(Reply(f, answer, given))
                                                Next
                                            End Sub
                     timer.Start()
                     Unhandled = Nothing
                     Try
                         job()
                         failure = Unhandled
                     Catch ex As Exception
                         failure = ex
                     Finally
                         timer.Stop()
                         timer.Dispose()
                         done.Set()
                     End Try
                 End Sub)
        done.Wait()
        If failure IsNot Nothing Then Throw New TargetInvocationException(failure)
        Return said
    End Function

    ''' <summary>Runs job on the UI thread with no dialog expected to stay open.</summary>
    Public Sub RunOnUi(ByVal job As Action)
        RunAnswering(job)
    End Sub

    Private Sub StartUiThread()
        If UiThread IsNot Nothing Then Return
        UiThread = New Thread(Sub()
                                  AddHandler Application.ThreadException, Sub(sender, e) If Unhandled Is Nothing Then Unhandled = e.Exception
                                  For Each j As Action In Jobs.GetConsumingEnumerable()
                                      j()
                                  Next
                              End Sub)
        UiThread.IsBackground = True
        UiThread.SetApartmentState(ApartmentState.STA)
        UiThread.Start()
    End Sub

    ' Mono's MessageBoxForm, and the plain forms that InputBox and the file dialogs build.
    Private Function IsDialog(ByVal f As Form) As Boolean
        If Not f.Visible Then Return False
        If f.GetType().Name = "MessageBoxForm" Then Return True
        Return f.Modal AndAlso f.GetType().Namespace = "System.Windows.Forms"
    End Function

    Private Function Reply(ByVal f As Form, ByVal value As Object, ByVal given As Boolean) As String
        If f.GetType().Name = "MessageBoxForm" Then
            Dim text As String = CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
            If given Then
                f.DialogResult = CType(CInt(value), DialogResult)
            ElseIf TypeOf f.AcceptButton Is Button Then
                CType(f.AcceptButton, Button).PerformClick()
            Else
                f.DialogResult = DialogResult.OK
            End If
            Return text
        End If
        Dim prompt As String = String.Join(" ", Controls(f).OfType(Of Label)().Select(Function(l) l.Text).Where(Function(t) t <> ""))
        If given AndAlso value Is Nothing Then
            f.DialogResult = DialogResult.Cancel
            Return prompt
        End If
        ' InputBox: its one TextBox; a file dialog: the file name box, the editable ComboBox.
        Dim box As Control = Controls(f).FirstOrDefault(Function(c) TypeOf c Is TextBox OrElse (TypeOf c Is ComboBox AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown))
        If given AndAlso box IsNot Nothing Then box.Text = CStr(value)
        If TypeOf f.AcceptButton Is Button Then
            CType(f.AcceptButton, Button).PerformClick()
        Else
            f.DialogResult = DialogResult.OK
        End If
        Return prompt
    End Function

    Private Function Controls(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Controls(c)))
    End Function

End Module

''' <summary>
''' The install roots the program computes under Mono (MONO_IOMAP=all maps "\Dorvitia Stream\..."),
''' with the settings files that ship in the repo's SetFiles copied in, as the install step does, and
''' the paths that Sub Main sets before it opens the main window, for tests that open a screen alone.
''' </summary>
Public Module ZenneNorRoot
    Public Const Root As String = "/Dorvitia Stream/ZenneNor"

    Public Sub Install()
        Dim repo As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."))
        For Each d As String In {"bin", "SetFiles", "Log", "InputFiles", "Batch/BatchDetail", "Batch/BatchDB", "Batch/BatchTB"}
            Directory.CreateDirectory(Root & "/" & d)
        Next
        For Each f As String In Directory.GetFiles(Path.Combine(repo, "SetFiles"))
            File.Copy(f, Root & "/SetFiles/" & Path.GetFileName(f), True)
        Next
        ZenneNor.modMain.Prog_folder = ""
        ZenneNor.modMain.RootDirectory = "\Dorvitia Stream\ZenneNor"
        ZenneNor.modMain.LogFilePath = ZenneNor.modMain.RootDirectory & "\Log\ZenneNor.log"
        ZenneNor.modMain.FS_Settings_XML = ZenneNor.modMain.RootDirectory & "\SetFiles\Settings_XML.xml"
        ZenneNor.modMain.XML_ListOfValues = ZenneNor.modMain.RootDirectory & "\SetFiles\ListOfValues.xml"
        ZenneNor.modMain.FileSettings = ZenneNor.modMain.RootDirectory & "\SetFiles\DorvitiaSet.fss"
        ZenneNor.modMain.Certified_Reports = ZenneNor.modMain.RootDirectory & "\SetFiles\Certified_Reports.xml"
        ZenneNor.modMain.FSI_Parameters = ZenneNor.modMain.RootDirectory & "\SetFiles\FSI_Parameters.xml"
        ZenneNor.modMain.XML_BatchList = ZenneNor.modMain.RootDirectory & "\SetFiles\BatchList.xml"
        ZenneNor.modMain.NbrRows = 150
    End Sub
End Module
