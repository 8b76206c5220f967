''' <summary>
''' Runs, on the given arguments, what SolmeVio's Main runs once its licence check has passed: the
''' paths Main sets first (Set_Paths), the GenerateLog flag the check leaves, then Run_Conversion.
''' The SolmeVio.exe named is loaded in an application domain of its own, as a process of its own
''' would be (Module1 keeps its state between calls). Compiled into the tests of SolmeVio,
''' FS_FilesList and ZenneNor.
''' </summary>
Public Class SolmeVioBehindCheck
    Inherits MarshalByRefObject

    ''' <summary>Returns what the run wrote to the console.</summary>
    Public Shared Function Convert(ByVal exe As String, ByVal log As Boolean, ByVal args() As String) As String
        Dim d As AppDomain = AppDomain.CreateDomain("SolmeVio", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            Dim r As SolmeVioBehindCheck = CType(d.CreateInstanceAndUnwrap(GetType(SolmeVioBehindCheck).Assembly.FullName,
                                                                           GetType(SolmeVioBehindCheck).FullName), SolmeVioBehindCheck)
            Return r.Run(exe, log, args)
        Finally
            AppDomain.Unload(d)
        End Try
    End Function

    Public Function Run(ByVal exe As String, ByVal log As Boolean, ByVal args() As String) As String
        Dim sw As New IO.StringWriter
        Console.SetOut(sw)
        Dim m As Type = Reflection.Assembly.LoadFrom(exe).GetType("SolmeVio.Module1", True)
        m.GetMethod("Set_Paths").Invoke(Nothing, Nothing)
        m.GetField("GenerateLog").SetValue(Nothing, log)
        m.GetMethod("Run_Conversion").Invoke(Nothing, New Object() {args})
        Return sw.ToString()
    End Function
End Class
