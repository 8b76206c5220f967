' Stand-in for Visual Basic's Shell under Mono (stubs/Shell), compiled into each part that calls
' Shell: a module of the part's root namespace is found before the Microsoft.VisualBasic import.
' Mono's Interaction.Shell finds a program path written with backslashes only when it starts with
' "/"; this maps the backslashes of the program path (the quoted first part of the line, or the
' part before the first space) to "/" and hands the line on to the real Shell unchanged otherwise.
Module ShellStandIn

    Public Function Shell(ByVal PathName As String, Optional ByVal Style As AppWinStyle = AppWinStyle.MinimizedFocus, _
                          Optional ByVal Wait As Boolean = False, Optional ByVal Timeout As Integer = -1) As Integer
        '
        Dim Line As String = LTrim(PathName)
        Dim PathEnd As Integer
        '
        If Left(Line, 1) = """" Then
            PathEnd = InStr(2, Line, """")
        Else
            PathEnd = InStr(Line, " ") - 1
        End If
        If PathEnd <= 0 Then PathEnd = Len(Line)
        '
        Line = Replace(Left(Line, PathEnd), "\", "/") & Mid(Line, PathEnd + 1)
        '
        Return Microsoft.VisualBasic.Interaction.Shell(Line, Style, Wait, Timeout)
        '
    End Function

End Module
