' The start of ZenneNor: Sub Main reads the shipped settings, then runs frmMain, which opens the
' main screen frmStart as its MDI child.
Public Class StartTests

    <Fact>
    Public Sub MainOpensTheMainWindowWithTheStartScreenAsItsChild()
        ZenneNorRoot.Install()
        Dim child As Form = Nothing
        Dim parent As Form = Nothing
        Dim menus As String = ""
        Dim quiet As Integer = 0
        Dim said As List(Of String) = FormTest.RunAnswering(
            Sub()
                Dim watch As New Timer With {.Interval = 200}
                AddHandler watch.Tick,
                    Sub()
                        Dim main As ZenneNor.frmMain = Application.OpenForms.OfType(Of ZenneNor.frmMain)().FirstOrDefault()
                        ' a few quiet ticks in a row: the start is over and no dialog is open
                        If main Is Nothing OrElse Not main.Visible OrElse Application.OpenForms.Cast(Of Form)().Count(Function(f) f.Visible) > 1 + main.MdiChildren.Length Then quiet = 0 : Return
                        quiet += 1
                        If quiet < 3 Then Return
                        watch.Stop()
                        child = main.MdiChildren.FirstOrDefault()
                        parent = child.MdiParent
                        If child.Menu IsNot Nothing Then menus = String.Join(",", child.Menu.MenuItems.Cast(Of MenuItem)().Select(Function(m) m.Text))
                        main.Close()
                    End Sub
                watch.Start()
                ZenneNor.modMain.Main()
            End Sub)
        Assert.IsType(Of ZenneNor.frmStart)(child)
        Assert.Same(ZenneNor.modMain.fMainForm, parent)
        Assert.Equal("&File,&Tools,&Help", menus)
        Assert.DoesNotContain(said, Function(s) s.Contains("Could not find"))
    End Sub

End Class
