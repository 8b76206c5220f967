Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.IO
Imports Microsoft.Win32
Imports System.Xml.XPath
Imports System.Security.Cryptography
Imports System.Text


Imports System.IO.Ports
Imports System.Data
Imports System.Data.SqlClient
Partial Module Module1

    Public Structure SelSt
        'Declaration of structure of ListSel of table
        Dim SelType As String
        Dim SelText As String
        Dim SelCol As Short
        Dim SelLen As Short
        Dim SelRow As Short
        Dim ListName As String
        Dim selRef As String
        Dim RefRows As Short
        Dim selLabel As String
        Dim NbrChar As Short
        Dim OrdNbr As Long
    End Structure

    ''' <summary>
    ''' Drops the first 9 and last 9 characters, then reads the rest as 3-digit groups. Each group
    ''' is halved, and the group count plus 100 is subtracted to give a character code. For example,
    ''' 6 remaining digits make 2 groups, and a group of 408 gives 408/2 - 2 - 100 = 102, so
    ''' Chr(102).
    ''' </summary>
    Public Function Decript(ByVal ValueIn As String) As String
        Dim CharPos, I, J As Integer
        Dim Parte2 As String
        Try
            ' The error text is set first, so it is the result on input that is too short, on a
            ' length that is not a multiple of 3, and on any exception.
            Decript = "Conection file is corupted"
            If Len(ValueIn) <= 18 Then Exit Function
            ' Mid is 1-based, so starting at 10 skips 9 characters, and the length Len - 18 also
            ' leaves off the last 9.
            ValueIn = Mid(ValueIn, 10, Len(ValueIn) - 18)
            CharPos = Len(ValueIn)
            If Not Int(CharPos / 3) * 3 = CharPos Then Exit Function


            'Arma la respuesta seleccionando 3 Caracteres uno por cada vuelta
            For I = 0 To (CharPos / 3 - 1)
                'Decompone el valor en grupos de 3 en 3, divide cada grupo entre 2 y le resta el numero de caracteres y 100 para obtener el ascii
                J = CInt(Mid(ValueIn, I * 3 + 1, 3))
                J = CInt(J / 2 - CharPos / 3 - 100)
                Parte2 = Parte2 & Chr(J)
            Next I

            Decript = Parte2
        Catch ex As Exception
            ' Errors are logged only when logging is on; otherwise the error text set above is
            ' returned silently.
            If GenerateLog = True Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Internal 2 - " & Now())
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Each row of the "Line" table whose first column equals SettingsSet rewrites File_In in place
    ''' through a temporary file, whose name is File_In with the digits 111 appended. Several
    ''' matching rows run one after another on the already rewritten file.
    ''' </summary>
    Public Sub StreamLine(ByVal File_In As String, ByVal SettingsSet As String)
        Dim Data As New DataSet("FS_Streamline")
        Dim File_Out As String = File_In & 111
        Dim T1, T2, T3, T4 As String
        Try
            Data.ReadXml(RootDirectory & "\SetFiles\FS_Streamline.xml")
            Dim Table As DataTable
            Dim Row As DataRow
            Table = Data.Tables("Line")
            Row = Table.NewRow
            Dim TR As DataRow
            For Each TR In Table.Rows
                If TR.Item(0) = SettingsSet Then 'Search result in the table satisfering the condition
                    FileOpen(1, File_In, OpenMode.Input)
                    Try
                    FileOpen(2, File_Out, OpenMode.Output)
                    Try
                    While EOF(1) = False
                        T1 = LineInput(1)
                        ' Padding with 300 spaces keeps the fixed-position Mid reads on short
                        ' lines comparable with the stored texts.
                        T2 = T1 & Space(300)
                        ' T3 is kept between lines, so a value taken from one line is appended to
                        ' every later line that passes the second test, until another line
                        ' replaces it.
                        If CObj(Mid(T2, TR.Item(1), TR.Item(2))) = TR.Item(3) Then
                            'Label=1;Initial=2;Lenght=3;Text=4;IniText=5;LenText=6
                            T3 = Mid(T2, TR.Item(4), TR.Item(5))
                        End If
                        If CObj(Mid(T2, TR.Item(6), TR.Item(7))) = TR.Item(8) Then
                            T4 = Mid(T2, TR.Item(6), TR.Item(7))
                            ' Text is appended only when the line is not longer than column 9's
                            ' value. For example, with a 40-character line and a value of 50, 10
                            ' spaces are added and T3 starts at position 51.
                            If TR.Item(9) - Len(T1) >= 0 Then
                                T1 = T1 & Space(TR.Item(9) - Len(T1)) & T3
                            End If
                        End If
                        PrintLine(2, T1)
                    End While
                    Finally
                    FileClose(2)
                    End Try
                    Finally
                    FileClose(1)
                    End Try
                    ' Copying back and deleting the temporary file leaves File_In holding the
                    ' result.
                    FileCopy(File_Out, File_In)
                    Kill(File_Out)
                End If
            Next
            Data.Clear()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the value of the column named par_name from rows whose Parameters_Use is "Runtime";
    ''' if several rows match, the last one wins. It returns Nothing when the file, the row or the
    ''' column is missing.
    ''' </summary>
    Public Function GetFSISetting(ByVal par_name As String) As String
        Dim I As Integer
        Try
            Dim iFile = New FileInfo(FSI_Parameters)
            If iFile.Exists = True Then
                Dim Set_Par = New DataSet
                Set_Par.ReadXml(FSI_Parameters)
                Dim Table As DataTable
                Dim Row As DataRow
                Table = Set_Par.Tables("Parameters")
                Row = Table.NewRow
                Dim TR As DataRow
                For Each TR In Table.Rows
                    If TR.Item("Parameters_Use") = "Runtime" Then
                        For I = 0 To Table.Columns.Count - 1
                            If Table.Columns(I).ColumnName = par_name Then
                                GetFSISetting = TR.Item(I)
                            End If
                        Next
                    End If
                Next TR
            End If
        Catch ex As Exception
            ' On any error the full exception text is shown and Nothing is returned.
            MsgBox(ex.ToString)
        End Try
    End Function


    ''' <summary>
    ''' Sets the named column in every "Runtime" row. If no column has that name, no value changes,
    ''' but the file is still written back.
    ''' </summary>
    Public Sub SaveFSISetting(ByVal par_name As String, ByVal par_val As String)
        Dim I As Integer
        Try
            Dim iFile = New FileInfo(FSI_Parameters)
            If iFile.Exists = True Then
                Dim Set_Par = New DataSet
                Set_Par.ReadXml(FSI_Parameters)
                Dim Table As DataTable
                Dim Row As DataRow
                Table = Set_Par.Tables("Parameters")
                Row = Table.NewRow
                Dim TR As DataRow
                For Each TR In Table.Rows
                    If TR.Item("Parameters_Use") = "Runtime" Then
                        For I = 0 To Table.Columns.Count - 1
                            If Table.Columns(I).ColumnName = par_name Then
                                TR.Item(I) = par_val
                            End If
                        Next
                    End If
                Next TR
                ' WriteXml writes the whole DataSet back over the parameter file.
                Set_Par.WriteXml(FSI_Parameters)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

End Module
