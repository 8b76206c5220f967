Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.IO
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports System.Reflection.MethodInfo


Partial Module Module1

    Public Sub ReadUnix(ByRef filex1 As String)
        Try
            Dim ctr As Integer
            Dim K As String


            Dim tmpFileName As String = RootDirectory & "\InputFiles\tmp" & RndVal

            FileOpen(5, filex1, OpenMode.Input)
            FileOpen(6, tmpFileName, OpenMode.Output)

            Do While Not EOF(5)
                K = LineInput(5)
                ' Any line feed still inside the line becomes CR LF, and PrintLine then ends each
                ' line with CR LF.
                K = Replace(K, vbLf, vbCrLf)
                PrintLine(6, K)
            Loop
            ' Pads the output with 150 blank lines, as ExtendFile does.
            For ctr = 1 To 150
                PrintLine(6, "")
            Next

            ' Both files must be closed before FileCopy overwrites the input with the temporary
            ' file.
            FileClose(5)
            FileClose(6)

            'now copy new file to pass in file name
            FileCopy(tmpFileName, filex1)
            Kill(tmpFileName)

        Catch ex As Exception
            FileClose(5)
            FileClose(6)
            ' The error is logged only when GenerateLog is set, then passed on to the caller.
            If GenerateLog = True Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Read Unix")
                PrintLine(12, Date.Now)

                PrintLine(12, ex.Message)

                FileClose(12)
            End If
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Appends 150 blank lines to the given file; errors are not caught here and reach the caller.
    ''' </summary>
    Public Sub ExtendFile(ByRef filex1 As String)
        FileOpen(5, filex1, OpenMode.Append)
        Dim ctr As Short
        For ctr = 1 To 150
            PrintLine(5, "")
        Next
        FileClose(5)
    End Sub
End Module
