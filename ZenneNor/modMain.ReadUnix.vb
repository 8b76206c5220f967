' Rewrites a text file in place through a temporary copy, and pairs a digit-string encoding with
' its inverse. Encript puts a three-digit code for each character between two copies of a
' nine-digit time-of-day stamp, and Decript strips both stamps and reverses the arithmetic.
' Delim_Det splits a delimited line into the shared DDet array by calling Delim_Get_Field until
' the line is used up.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.IO
Partial Module modMain
	Public Sub ReadUnix(ByRef filex1 As String)
        Try
            Dim Linex, filex2 As String
            Dim a As Integer
            filex2 = RootDirectory & "\InputFiles\" & "tmp"
            FileOpen(5, filex1, OpenMode.Input) 'archivo de entrada
            FileOpen(6, filex2, OpenMode.Output) 'archivo de salida
            Do While Not EOF(5)
                Linex = LineInput(5)
                Linex = Replace(Linex, Chr(10), vbCrLf)
                PrintLine(6, Linex)
            Loop
            ' Each run appends 150 empty lines after the copied text, and FileCopy then replaces
            ' the original with the result.
            For a = 1 To 150
                PrintLine(6, "")
            Next
            FileClose(5)
            FileClose(6)
            FileCopy(filex2, filex1)
        Catch ex As Exception
            FileClose(5, 6)
            MessageBox.Show(ex.ToString())
        End Try
	End Sub
	
	Public Function Encript(ByVal ValueOut As String) As String
        Try
            Dim NuevWord As String
            Dim I, J As Integer
            NuevWord = ""
            Dim num As String = Format(Int((TimeOfDay.ToOADate() Mod 5) * 1000000000), "000000000")
            J = Len(ValueOut)
            NuevWord = num
            For I = 1 To J
                ' Each character becomes (code + 100 + length) * 2. Example: the one-character
                ' string "A" gives (65 + 100 + 1) * 2 = 332.
                NuevWord = NuevWord & (Asc(Mid(ValueOut, I, 1)) + 100 + J) * 2
            Next
            NuevWord = NuevWord & num
            Encript = NuevWord
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
	End Function
	
	Public Function Decript(ByVal ValueIn As String) As String
        Try
            Dim Word As String
            Dim I, J As Integer
            Decript = "Conection file is corupted"

            If Len(ValueIn) > 18 Then
                ' This drops the nine-digit stamp at each end. The three-digit groups then reverse
                ' the formula, so 332 gives 332 / 2 - 1 - 100 = 65.
                ValueIn = Mid(ValueIn, 10, Len(ValueIn) - 18)

                J = Len(ValueIn)
                Word = ""
                If (Int(J / 3) * 3) = J Then
                    For I = 0 To J / 3 - 1
                        Word = Word & Chr((CInt(Mid(ValueIn, (I * 3) + 1, 3)) / 2) - (J / 3) - 100)
                    Next
                    Decript = Word
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
	End Function
	
	'---------Como delim_get_field, pero getiene todos los campos
	Public Sub Delim_Det(ByRef DLinex As String, ByVal Delimiter As String)
		' DDet(0) stays empty, so fields start at index 1, and the caller's DLinex ends empty.
		ReDim DDet(0)
		Dim dfield As String
		Do While DLinex <> ""
			Call Delim_Get_Field(DLinex, dfield, Delimiter)
			ReDim Preserve DDet(UBound(DDet) + 1)
			DDet(UBound(DDet)) = dfield
		Loop 
	End Sub
	
End Module
