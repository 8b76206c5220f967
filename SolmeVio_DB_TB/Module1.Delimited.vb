' Converts a delimited text report into CSV, XML or DTD output, driven by the one settings row
' held in STV(1). Each writer reads STV(1).selRef as a ";"-separated list of output positions,
' takes the header line from character 32 of SelText, and maps source field j to output column
' DNum(j). Data lines are split on ListName and written only when their field count equals the
' position count. Results are read from DLbl after each Delim_Lbl call, so those calls must come
' in this order. Output is written to a RndVal-named temp file under InputFiles, closed in
' Finally, then copied to FSOutput and deleted.
Option Strict Off
Option Explicit On

Imports System
Imports System.XMl
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Xml.XPath
Imports System.Xml.Serialization
Partial Module Module1

	''' <summary>
	''' Consumes DLinex, which is ByRef, so the caller's string ends up empty. Fields go into DDet
	''' from slot 1 upward, and slot 0 stays empty.
	''' </summary>
	Sub Delim_Det(ByRef DLinex As String, ByVal Delimiter As String)
		Dim DField As String
		Dim LenStr As String

		ReDim DDet(0)
		Do While DLinex <> ""
			Delim_Get_Field(DLinex, DField, Delimiter)

			ReDim Preserve DDet(UBound(DDet) + 1)
			DDet(UBound(DDet)) = DField
		Loop
	End Sub
	''' <summary>
	''' Removes one field from the front of DLine into DField. Repeated calls walk the line until
	''' DLine is empty.
	''' </summary>
	Sub Delim_Get_Field(ByRef DLine As String, ByRef DField As String, ByVal Dx As String)

		Dim SpecialCharacter As String

		SpecialCharacter = Chr(34)
		' A trailing delimiter gets two spaces appended so the last empty field survives. For
		' example, "a,b," becomes "a,b,  ", which yields "a", "b" and then "" after the Trim.
		' Without the padding, the "" field would be lost. With a space delimiter, the line is
		' trimmed instead so that trailing blanks add no fields.
		If InStr(DLine, Dx) > 0 And Len(DLine) > 1 Then
			If Mid(DLine, Len(DLine)) = Dx Then
				If Dx <> " " Then
					DLine = DLine & "  "
				Else
					DLine = Trim(DLine)
				End If

			End If
		End If
		' A field opening with a quote runs up to the first quote-plus-delimiter pair. For
		' example, "x,y",z gives x,y and leaves z.
		If Mid(DLine, 1, 1) = SpecialCharacter Then
			If InStr(DLine, SpecialCharacter & Dx) > 0 Then
				If InStr(DLine, SpecialCharacter & Dx) > 1 Then
					DField = Mid(DLine, 2, InStr(DLine, SpecialCharacter & Dx) - 2)
					DLine = Mid(DLine, InStr(DLine, SpecialCharacter & Dx) + 2)
				Else
					'----------DLine starts with a quote followed by the delimiter
					DField = ""
					DLine = Mid(DLine, InStr(DLine, SpecialCharacter & Dx) + 2)
				End If
			Else
				' With no quote-plus-delimiter pair, the text up to the next quote is the last
				' field and the rest of the line is dropped.
				If InStr(2, DLine, SpecialCharacter) > 1 Then

					DField = Mid(DLine, 2, InStr(2, DLine, SpecialCharacter) - 2)
					DLine = ""
				Else
					DField = ""
					DLine = ""
				End If
			End If
		Else
			' An unquoted field ends at the first delimiter. A line that starts with the delimiter
			' gives "".
			If InStr(DLine, Dx) >= 1 Then
				If InStr(DLine, Dx) > 1 Then
					DField = Mid(DLine, 1, InStr(DLine, Dx) - 1)
					DLine = Mid(DLine, InStr(DLine, Dx) + 1)
				Else
					'----DLine starts with a Dx character
					DField = ""
					DLine = Mid(DLine, InStr(DLine, Dx) + 1)
				End If
			Else
				' Only this final field is trimmed.
				DField = Trim(DLine)
				DLine = ""
			End If
		End If

	End Sub
	Sub CreateCSV()
		Dim LZ As String
		Dim Counter, UBx1, UBound2 As Integer
		Dim DetLine As String
		Dim LineTmp, line As String
		Dim SelList As String
		Dim DFields() As String
		Dim DNum() As Integer
		Dim DataLine, DataLineTmp As String
		Dim DSLine, DSLineTmp As String
		Dim Lx, j, NumberLine As Integer
		Dim MaxDField As Integer

		' Leading-zero protection below applies only when this setting is exactly "yes".
		LZ = GetFSISetting("LeadingZeroes")
		'change TAB label for TAB delimiter
		If STV(1).ListName = "T" Then
			STV(1).ListName = ControlChars.Tab
		End If

		LineTmp = Mid(STV(1).SelText, 32)
		SelList = STV(1).selRef
		Delim_Lbl(SelList, ";")

		' DNum(j) is the output column for source field j. A value of 0 or less drops that field.
		ReDim DNum(UBound(DLbl))
		For j = 1 To UBound(DLbl)
			DNum(j) = DLbl(j)
		Next

		Delim_Lbl(LineTmp, STV(1).ListName)
		'Find Max Field Value
		MaxDField = 0
		For j = 1 To UBound(DNum)
			If DNum(j) > MaxDField Then
				MaxDField = DNum(j)
			End If
		Next
		'-----------------------
		ReDim Preserve DFields(MaxDField)
		For j = 1 To UBound(DNum)
			If DNum(j) > 0 Then
				DFields(DNum(j)) = DLbl(j)
			End If
		Next
		' The header row applies BlankOff to labels 2 onward but not to the first.
		DSLine = DFields(1)
		For j = 2 To MaxDField
			DSLine = DSLine & "," & BlankOff(DFields(j))
		Next
		'------------------------------------------------
		'*************************************************
		FileOpen(3, filex, OpenMode.Input)
		Try
		CSVFileOutput = RootDirectory & "\InputFiles\" & CleanFileName("Delimited_" & STV(1).selLabel) & RndVal & ".csv"
		CSVFileOutput_Fin = FSOutput & "\" & CleanFileName("Delimited_" & STV(1).selLabel) & FileExtend & ".csv"
		FileOpen(4, CSVFileOutput, OpenMode.Output)
		PrintLine(4, DSLine)
		Lx = 0
		Do
			line = LineInput(3)
			' Within the first 20 reads, a line containing the title marker (SelText characters 11
			' to 30) is skipped. So is a line equal to the header text. Both tests run in turn, so
			' a marker line followed by the header line skips both.
			If Lx < 20 Then
				Lx = Lx + 1
				If InStr(line, Trim(Mid(STV(1).SelText, 11, 20))) > 0 Then
					line = LineInput(3)
				End If
				If line = Mid(STV(1).SelText, 32) Then
					line = LineInput(3)
				End If
			End If

			Delim_Lbl(line, STV(1).ListName)
			' Rows with a different field count, such as blank or page lines, are not written.
			If UBound(DLbl) = UBound(DNum) Then
				For UBx1 = 1 To UBound(DNum)
					If DNum(UBx1) > 0 Then
						DFields(DNum(UBx1)) = DLbl(UBx1)
					End If
				Next

				For UBound2 = 1 To MaxDField
					' Numeric text starting with "0" gets an apostrophe so spreadsheets keep the
					' zeros. For example, "007" becomes "'007", while "0", "0.5" and "0,5" are
					' left unchanged.
					If Not IsDate(DFields(UBound2)) And IsNumeric(DFields(UBound2)) And Left(DFields(UBound2), 1) = "0" And Not (Mid(DFields(UBound2), 2, 1) = ",") And Not (Mid(DFields(UBound2), 2, 1) = ".") And Not (Trim(DFields(UBound2)) = "0") And LZ = "yes" Then
						DFields(UBound2) = "'" & DFields(UBound2)
					End If
					' Values containing a comma are quoted. Inner quotes are doubled unless the
					' source delimiter is itself a comma.
					If InStr(1, DFields(UBound2), ",") > 0 Then
						DFields(UBound2) = Chr(34) & If(STV(1).ListName = ",", DFields(UBound2), Replace(DFields(UBound2), Chr(34), Chr(34) & Chr(34))) & Chr(34)
					End If
				Next
				DataLine = DFields(1)
				For j = 2 To MaxDField
					DataLine = DataLine & "," & DFields(j)
				Next

				PrintLine(4, DataLine)
			End If
		Loop Until EOF(3) = True
		Finally
		FileClose(4)
		FileClose(3)
		End Try

		' A failed copy is logged when GenerateLog is set and then rethrown to the caller.
		Try
			FileCopy(CSVFileOutput, CSVFileOutput_Fin)
			Kill(CSVFileOutput)
		Catch ex As Exception
			If GenerateLog = True Then
				FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
				PrintLine(12, "Create CSV - " & Now)
				PrintLine(12, ex.Message)
				FileClose(12)
			End If
			Throw
		End Try
	End Sub
	''' <summary>
	''' Writes the same mapping as XML: a labels block, then one detail_values block per accepted
	''' row. Element names come from BlankOff of each label.
	''' </summary>
	Sub CreateCSV_XML()
		Dim LineTmp As String
		Dim SelList As String
		Dim line As String
		Dim j As Integer
		Dim MaxDField As Integer
		Dim DNum() As Integer
		Dim DFields() As String
		Dim DFieldsV() As String
		Dim Lx, UBx1, k As Integer
		Dim DetLine As String
		Dim CSVXMLExtF As String

		LineTmp = Mid(STV(1).SelText, 32)
		SelList = STV(1).selRef
		If STV(1).ListName = "T" Then
			STV(1).ListName = ControlChars.Tab
		End If
		Delim_Lbl(SelList, ";")
		ReDim DNum(UBound(DLbl))
		For j = 1 To UBound(DLbl)
			DNum(j) = DLbl(j)
		Next


		Delim_Lbl(LineTmp, STV(1).ListName)
		'Find Max Field Value
		MaxDField = 0
		For j = 1 To UBound(DNum)
			If DNum(j) > MaxDField Then
				MaxDField = DNum(j)
			End If
		Next
		'-----------------------
		ReDim DFieldsV(MaxDField)
		ReDim DFields(MaxDField)
		' Column statistics kept alongside the XML: DAlign starts at "right" and switches to
		' "left" once any value is non-numeric, and DSize holds the longest value length seen.
		ReDim DAlign(MaxDField)
		ReDim DSize(MaxDField)
		For k = 1 To MaxDField
			DAlign(k) = "right"
			DSize(k) = 0
		Next
		For j = 1 To UBound(DNum)
			If DNum(j) > 0 Then
				DFields(DNum(j)) = DLbl(j)
			End If
		Next
		XMLFileOutput = RootDirectory & "\InputFiles\" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & RndVal & ".xml"
		XMLFileOutput_Fin = FSOutput & "\" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & FileExtend & ".xml"
		DataSetOutput_Fin = FSOutput & "\DataSet_" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & FileExtend & ".xml"
		FileOpen(5, XMLFileOutput, OpenMode.Output)
		Try

		PrintLine(5, "<?xml version=" & Chr(34) & "1.0" & Chr(34) & "?>")
		' The DOCTYPE refers to the DTD base name without FileExtend, which matches the final name
		' CreateCSV_DTD gives it.
		If filetype = "XMLDTD" Then
			PrintLine(5, "<!DOCTYPE report SYSTEM " & Chr(34) & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & ".dtd" & Chr(34) & ">")
		End If
		If filetype = "XMLXSL" Then
			PrintLine(5, "<?xml-stylesheet type=" & Chr(34) & "text/xsl" & Chr(34) & " href=" & Chr(34) & ".\XSLT\" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & ".xslt" & Chr(34) & "?>")

		End If
		PrintLine(5, "<report>")
		PrintLine(5, Space(5) & "<subreport>")
		PrintLine(5, Space(10) & "<detail_labels>")
		For j = 1 To MaxDField
			PrintLine(5, Space(15) & "<" & BlankOff(DFields(j)) & "_Lbl>" & CleanChar(DFields(j)) & "</" & BlankOff(DFields(j)) & "_Lbl>")
		Next
		PrintLine(5, Space(10) & "</detail_labels>")
		Lx = 0
		FileOpen(3, filex, OpenMode.Input)
		Do
			line = LineInput(3)
			' Same header-skipping rule as CreateCSV.
			If Lx < 20 Then
				Lx = Lx + 1
				If InStr(line, Trim(Mid(STV(1).SelText, 11, 20))) > 0 Then
					line = LineInput(3)
				End If
				If line = Mid(STV(1).SelText, 32) Then
					line = LineInput(3)
				End If


			End If

			Delim_Lbl(line, STV(1).ListName)
			If UBound(DLbl) = UBound(DNum) Then
				For UBx1 = 1 To UBound(DNum)
					If DNum(UBx1) > 0 Then
						DFieldsV(DNum(UBx1)) = DLbl(UBx1)
					End If
				Next

				Dim i As Integer
				For i = 1 To MaxDField
					If Not IsNumeric(DFieldsV(i)) Then
						DAlign(i) = "left"
					End If

					If Len(DFieldsV(i)) > DSize(i) Then
						DSize(i) = Len(DFieldsV(i))
					End If
				Next
				PrintLine(5, Space(10) & "<detail_values>")
				For j = 1 To MaxDField
					PrintLine(5, Space(15) & "<" & BlankOff(DFields(j)) & ">" & CleanChar(DFieldsV(j)) & "</" & BlankOff(DFields(j)) & ">")
				Next
				PrintLine(5, Space(10) & "</detail_values>")

			End If

		Loop Until EOF(3) = True
		PrintLine(5, Space(5) & "</subreport>")
		PrintLine(5, "</report>")
		Finally
		FileClose(3)
		FileClose(5)
		End Try
		' As in CreateCSV, a failed copy is logged and rethrown.
		Try
			FileCopy(XMLFileOutput, XMLFileOutput_Fin)
			Kill(XMLFileOutput)
		Catch ex As Exception
			If GenerateLog = True Then
				FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
				PrintLine(12, "CreateCSV_XML - " & Now)
				PrintLine(12, ex.Message)
				FileClose(12)
			End If
			Throw
		End Try
	End Sub
	''' <summary>
	''' Writes a DTD whose element names match what CreateCSV_XML emits: a label element X_Lbl and a
	''' value element X for each output column.
	''' </summary>
	Sub CreateCSV_DTD()
		Dim LineTmp As String
		Dim SelList As String
		Dim XMLFileOutputDTD As String
		Dim Lx, UBx1, UBound2 As Int16
		Dim j As Integer
		Dim MaxDField As Integer
		Dim DNum() As Integer
		Dim DFields() As String
		Dim DFieldsV() As String
		Dim Dflds As String
		LineTmp = Mid(STV(1).SelText, 32)
		SelList = STV(1).selRef
		If STV(1).ListName = "T" Then
			STV(1).ListName = ControlChars.Tab
		End If
		Delim_Lbl(SelList, ";")
		ReDim DNum(UBound(DLbl))
		For Lx = 1 To UBound(DLbl)
			DNum(Lx) = DLbl(Lx)
		Next

		Delim_Lbl(LineTmp, STV(1).ListName)
		'Find Max Field Value
		MaxDField = 0
		For Lx = 1 To UBound(DNum)
			If DNum(Lx) > MaxDField Then
				MaxDField = DNum(Lx)
			End If
		Next
		'--------------------------
		ReDim DFieldsV(MaxDField)
		ReDim DFields(MaxDField)
		For Lx = 1 To UBound(DNum)
			If DNum(Lx) > 0 Then
				DFields(DNum(Lx)) = DLbl(Lx)
			End If
		Next
		'Create DTD here/////////////////////
		XMLFileOutputDTD = RootDirectory & "\InputFiles\" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & RndVal & ".dtd"
		' The final DTD name has no FileExtend, so it keeps the name the XML DOCTYPE refers to.
		DTDFileOutput_Fin = FSOutput & "\" & Trim(CleanFileName("Delimited_" & STV(1).selLabel)) & ".dtd"
		FileOpen(13, XMLFileOutputDTD, OpenMode.Output)
		Try
		PrintLine(13, "<!ELEMENT report (subreport+)>")
		PrintLine(13, Space(3) & "<!ELEMENT subreport (detail_labels?,detail_values+)>")
		Print(13, Space(6) & "<!ELEMENT detail_labels (")
		Dflds = ""
		For UBound2 = 1 To UBound(DFields)
			Dflds = Dflds & BlankOff(DFields(UBound2)) & "_Lbl,"
		Next
		' Drops the trailing comma from the joined element list.
		PrintLine(13, Mid(Dflds, 1, Len(Dflds) - 1) & ")>")
		For UBound2 = 1 To UBound(DFields)
			PrintLine(13, Space(9) & "<!ELEMENT " & BlankOff(DFields(UBound2)) & "_Lbl (#PCDATA)>")
			PrintLine(13, Space(9) & "<!ATTLIST " & BlankOff(DFields(UBound2)) & "_Lbl id ID #IMPLIED>")
		Next
		Print(13, Space(6) & "<!ELEMENT detail_values (")
		Dflds = ""
		For UBound2 = 1 To UBound(DFields)
			Dflds = Dflds & BlankOff(DFields(UBound2)) & ","
		Next
		PrintLine(13, Mid(Dflds, 1, Len(Dflds) - 1) & ")>")
		For UBound2 = 1 To UBound(DFields)
			PrintLine(13, Space(9) & "<!ELEMENT " & BlankOff(DFields(UBound2)) & " (#PCDATA)>")
			PrintLine(13, Space(9) & "<!ATTLIST " & BlankOff(DFields(UBound2)) & " id ID #IMPLIED>")
		Next
		Finally
		FileClose(13)
		End Try
		' Unlike the other writers, a failed copy here is only logged, so the caller carries on.
		Try
			FileCopy(XMLFileOutputDTD, DTDFileOutput_Fin)
			Kill(XMLFileOutputDTD)
		Catch ex As Exception
			If GenerateLog = True Then
				FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
				PrintLine(12, "Create CSV_DTD - " & Now)
				PrintLine(12, ex.Message)
				FileClose(12)
			End If
		End Try

	End Sub

End Module
