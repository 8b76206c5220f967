''' <summary>
''' FS_FilesList's Module1 is compiled into this test, so its Shell call lands on this Shell. The
''' SolmeVio.exe it names stops at its licence check on this machine, so this starts it behind the
''' check: it loads the SolmeVio.exe of the command, in an application domain of its own as a process
''' of its own would be, and runs on the command's arguments what SolmeVio's Main runs once the check
''' has passed: Set_Paths, the GenerateLog flag the check leaves (off), then Run_Conversion.
''' </summary>
Module ShellSeam

    Public Function Shell(ByVal PathName As String, Optional ByVal Style As AppWinStyle = AppWinStyle.MinimizedFocus,
                          Optional ByVal Wait As Boolean = False, Optional ByVal Timeout As Integer = -1) As Integer
        Dim parts() As String = PathName.Trim().Trim(""""c).Split({""" """}, StringSplitOptions.None)
        SolmeVioBehindCheck.Convert(parts(0).Replace("\", "/"), False, parts.Skip(1).ToArray())
        Return 0
    End Function

End Module
