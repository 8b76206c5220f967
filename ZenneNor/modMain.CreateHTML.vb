Option Strict Off
Option Explicit On

Imports System.IO
Partial Module modMain
	
	''' <summary>
	''' Returns True unless some row from StartRowx to StopRowx has a status in Pro(1, row) that is
	''' not empty, not MainStatus and not "Blank Row". The loop never exits early, so every row in
	''' the range is checked. If StartRowx is greater than StopRowx the loop does not run and the
	''' result stays True.
	''' </summary>
	Public Function ArrayRowStatus(ByRef StartRowx As Short, ByRef StopRowx As Short, ByRef MainStatus As String) As Boolean
		Dim row_Renam As Short
		ArrayRowStatus = True
		
		For row_Renam = StartRowx To StopRowx
			If Not (Pro(1, row_Renam) = "") And Not (Pro(1, row_Renam) = MainStatus) And Not (Pro(1, row_Renam) = "Blank Row") Then
				ArrayRowStatus = False
			End If
		Next 
	End Function
	
	
	''' <summary>
	''' Because LblString is ByRef, the caller's variable is trimmed in place. Each remaining
	''' character is tested against all five cases, and at most one can match. Each ampersand is
	''' replaced only once, so no character is escaped twice. Example: "  a&lt;b's " becomes
	''' "a&amp;lt;b s".
	''' </summary>
	Public Function CleanChar(ByRef LblString As String) As String
		Dim i As Short
		Dim TextStr As String
		Dim StrOut As String
		CleanChar = ""
		LblString = Trim(LblString)
		' An empty or all-blank label returns "" here.
		If Len(LblString) < 1 Then Exit Function
		For i = 1 To Len(LblString)
			TextStr = Mid(LblString, i, 1)
			If Mid(LblString, i, 1) = "&" Then
				TextStr = "&amp;"
			End If
			If Mid(LblString, i, 1) = ">" Then
				TextStr = "&gt;"
			End If
			If Mid(LblString, i, 1) = "<" Then
				TextStr = "&lt;"
			End If
			If Mid(LblString, i, 1) = Chr(34) Then
				TextStr = "&quot;"
			End If
			If Mid(LblString, i, 1) = "'" Then
				TextStr = " "
			End If
			CleanChar = CleanChar & TextStr
		Next 
	End Function

    
	''' <summary>
	''' Pass A reads the whole file to size the grid columns, and pass B reads it again to write the
	''' page. File numbers 4, 2 and 3 are fixed, so they must not already be open elsewhere when
	''' this runs.
	''' </summary>
	Public Sub CreateHTML() '(strOutputFile)
		Dim strNewLine As String
		Dim strLblBase As String
		Dim strLblLineCount As Long
		
		Dim width_Detail As Short
		Dim WidthCalc As Boolean
		Dim ErrFound As Boolean
		Dim total_width As Short
		
		Dim TextOut As String
		Dim strReportTitle As String
		Dim loopx As Short
		
		Dim NewAlign As String
		
		Dim ReportName As String
		Dim tempID As Integer
		
		Dim Detail_Values As Boolean
		Dim Detail_Labels As Boolean
		Dim Footer_Values As Boolean
		Dim Heading As Boolean
		Dim Header_Values As Boolean
		Dim i As Short
		Dim row As Short
		Dim strStart As String
		Dim arrayLabels() As String
		Dim arrayValues() As String
		
		Dim arrayDetail() As Short
		' Index 0 is never used, so column widths start at index 1.
		ReDim arrayDetail(1)
		
		
		'UPGRADE_WARNING: Open has been changed to an API function call Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="14CAFE6B-1AD9-476D-98ED-83319779C887"'
		'''''''''''''''''''''''''''''''''''''''''''''''''''''
		'A) Calculate the column widths for the grid
		FileOpen(4, XMLFileOutput, OpenMode.Input)
		' Only the first detail_values block sets the column count. Later blocks can only widen
		' the columns it created.
		WidthCalc = False
		loopx = 0
		
		Do Until EOF(4)
			
			strNewLine = LineInput(4)
			strNewLine = Trim(strNewLine)
			
			'set counters
			If Trim(strNewLine) = "<detail_values>" Then
				Detail_Values = True
				i = 1
			End If
			
			' A value line has its last "/" past position 2, as in "<x>v</x>". The
			' "</detail_values>" line has its "/" at position 2, and opening tags have none, so
			' neither is counted.
			If Detail_Values And (InStrRev(strNewLine, "/") > 2) Then
				If WidthCalc = False Then
					ReDim Preserve arrayDetail(i)
					arrayDetail(i) = 0
				End If
				If arrayDetail(i) < Len(GetXML((strNewLine))) Then
					arrayDetail(i) = Len(GetXML((strNewLine)))
				End If
				i = i + 1
			End If
			
			
			'reset counters
			If Trim(strNewLine) = "</detail_values>" Then
				Detail_Values = False
				WidthCalc = True
				' Scanning stops after the eleventh detail_values block, so widths come only from
				' the first rows.
				loopx = loopx + 1
				If loopx > 10 Then Exit Do
			End If
		Loop 
		
		For row = 1 To UBound(arrayDetail)
			' Each column gets 8 pixels per character, capped at 240. A longest value of 12
			' characters gives 96, and one of 40 characters gives 320, which is cut to 240.
			arrayDetail(row) = arrayDetail(row) * 8
			If arrayDetail(row) > 240 Then arrayDetail(row) = 240
		Next 
		
		' This sum becomes the width attribute of the detail table written in pass B.
		total_width = 0
		For row = 1 To UBound(arrayDetail)
			total_width = total_width + arrayDetail(row)
		Next 
		
		FileClose(4)
		
		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'B) Convert to HTML
		'UPGRADE_WARNING: Open has been changed to an API function call Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="14CAFE6B-1AD9-476D-98ED-83319779C887"'
		Try
		FileOpen(2, XMLFileOutput, OpenMode.Input)
		'UPGRADE_WARNING: Open has been changed to an API function call Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="14CAFE6B-1AD9-476D-98ED-83319779C887"'
		FileOpen(3, HTMLFileOutput, OpenMode.Output)
		
		'get caption
		strNewLine = LineInput(2)
		' The first line is skipped and the second is expected to be the DOCTYPE line. The title
		' starts at character 26 and ends 6 characters before the end of the trimmed line. A line
		' shorter than 31 characters gives a negative length, which Mid rejects.
		strNewLine = LineInput(2)
		If InStr(1, strNewLine, "DOCTYPE") > 0 Then
			strReportTitle = Mid(strNewLine, 26, Len(Trim(strNewLine)) - 31)
		End If
		
		
		'HTML File Start
		
		strStart = "#F5F5F5"
		PrintLine(3, "<HTML><HEAD><TITLE>HTML OUTPUT</TITLE></HEAD>")
		PrintLine(3, "<BODY link=#0000ff bgColor=" & Trim(strStart))
		PrintLine(3, "<FONT style="" font-family: Verdana, Geneva, Arial, Helvetica,sans-serif; font-size: 12px;"">")
		PrintLine(3, "<P align=right><FONT style="" font-size: 9px;""color=#000080><B>HTML Generated by DorvaDex Reports - <A href=""http://www.dorvadex.com ""> www.dorvadex.com </a></B></FONT></P>")
		' Today is converted with the current culture's short date format.
		PrintLine(3, "<P><FONT style="" font-size: 12px;""color=#000080><B> Print Date: " & CStr(Today) & "</B></FONT></P>")
		PrintLine(3, "<P><FONT style="" font-size: 20px;""color=#000080><B><I>" & strReportTitle & "</I></B></FONT></P>")
		
		Header_Values = True
		
		' Copy lines from input file until EOF
		Do Until EOF(2)
			
			' Read new line
			strNewLine = LineInput(2)
			strNewLine = Trim(strNewLine)
			
			'/////////////////////////////////////////////////////////////////////////////
			'Read heading into Heading arrays
			'/////////////////////////////////////////////////////////////////////////////
			
			'Add the register details (ie name, address, Phone Nbr etc)
			If Trim(strNewLine) = "<heading>" Then
				Heading = True
				PrintLine(3, "<table width=""90%""border=""0"" cellpadding=""0"" width=""100%"" cellspacing=""1""style="" font-size: 11px;"">")
				
				' Index 0 stays empty, so heading labels and values pair up by position from 1.
				ReDim arrayLabels(0)
				ReDim arrayValues(0)
			End If
			
			If Heading And (InStrRev(strNewLine, "/") > 2) Then
				' Element names containing "_Lbl" are labels, and all other elements are values.
				If InStr(1, strNewLine, "_Lbl") > 0 Then
					ReDim Preserve arrayLabels(UBound(arrayLabels) + 1)
					arrayLabels(UBound(arrayLabels)) = GetXML((strNewLine))
				Else
					ReDim Preserve arrayValues(UBound(arrayValues) + 1)
					arrayValues(UBound(arrayValues)) = GetXML((strNewLine))
				End If
			End If
			
			
			'reset counters
			If Trim(strNewLine) = "</heading>" Then
				
				' Four or more values are laid out in two columns. An odd count is first padded
				' with one blank pair. Example: 5 values gives Int(2.5) = 2, so the arrays are
				' padded to 6 and three rows are written. Row 1 shows items 1 and 4, and row 3
				' shows items 3 and the blank 6.
				strLblLineCount = Int(UBound(arrayValues) / 2)
				If strLblLineCount >= 2 Then
					
					If strLblLineCount - (UBound(arrayValues) / 2) <> 0 Then
						ReDim Preserve arrayLabels(UBound(arrayLabels) + 1)
						arrayLabels(UBound(arrayLabels)) = ""
						ReDim Preserve arrayValues(UBound(arrayValues) + 1)
						arrayValues(UBound(arrayValues)) = ""
					End If
					
					strLblLineCount = Int(UBound(arrayValues) / 2)
					
					For row = 1 To strLblLineCount
						PrintLine(3, "  <tr>")
						PrintLine(3, "      <td width=""14%"" align=""right""><B>" & arrayLabels(row) & "</B></td>")
						PrintLine(3, "      <td width=""2%"" align=""center""><B>" & ": " & "</B></td>")
						PrintLine(3, "      <td width=""23%""><B>" & arrayValues(row) & "</B></td>")
						
						PrintLine(3, "      <td width=""14%"" align=""right""><B>" & arrayLabels(strLblLineCount + row) & "</B></td>")
						PrintLine(3, "      <td width=""2%"" align=""center""><B>" & ": " & "</B></td>")
						PrintLine(3, "      <td width=""45%""><B>" & arrayValues(strLblLineCount + row) & "</B></td>")
						PrintLine(3, "  </tr>")
					Next 
				Else
					' With three or fewer values, each value gets its own row and the right-hand
					' cells are left blank.
					For row = 1 To UBound(arrayValues)
						PrintLine(3, "  <tr>")
						PrintLine(3, "      <td width=""13%"" align=""right""><B>" & arrayLabels(row) & "</B></td>")
						PrintLine(3, "      <td width=""2%"" align=""center""><B>" & ": " & "</B></td>")
						PrintLine(3, "      <td width=""27%""><B>" & arrayValues(row) & "</B></td>")
						
						PrintLine(3, "      <td width=""13%"" align=""right""><B>" & " " & "</B></td>")
						PrintLine(3, "      <td width=""2%"" align=""center""><B>" & " " & "</B></td>")
						PrintLine(3, "      <td width=""27%""><B>" & "" & "</B></td>")
						PrintLine(3, "  </tr>")
					Next 
				End If
				Heading = False
				PrintLine(3, "</TABLE>")
				PrintLine(3, "<P></P>")
			End If
			
			'/////////////////////////////////////////////////////////////////////////////
			'Add the Detail labels
			'/////////////////////////////////////////////////////////////////////////////
			If Trim(strNewLine) = "<detail_labels>" Then
				Detail_Labels = True
				' ErrFound being False marks the detail table as still open, so "</subreport>"
				' knows it must close it.
				PrintLine(3, "<TABLE bgcolor=""#EFEFEF""" & "border=""1""" & "bordercolor=""#D7D7D7""" & " cellpadding=""1"" width=""" & CStr(total_width) & """" & " cellspacing=""1""" & "style=""border-collapse: collapse; font-size: 10px;"">")
				
				PrintLine(3, "  <tr>")
				
				ErrFound = False
				
				i = 1
			End If
			
			If Detail_Labels And (InStrRev(strNewLine, "/") > 2) Then
				' Header cells take their widths from arrayDetail by position, matching the value
				' columns.
				PrintLine(3, "      <th width=""" & CStr(arrayDetail(i)) & """ align=""center"">" & GetXML((strNewLine)) & "</th>")
				i = i + 1
			End If
			
			If Trim(strNewLine) = "</detail_labels>" Then
				Detail_Labels = False
				PrintLine(3, "  </tr>")
			End If
			
			'''''''''''''''''''''''''''''''''''''''''''''''''''''''
			'Add the Detail values to the output
			If Trim(strNewLine) = "<detail_values>" Then
				Detail_Values = True
				PrintLine(3, "  <tr>")
				i = 1
			End If
			
			NewAlign = "left"
			' NewAlign is reset on every line. IsNumeric follows the current culture, so text such
			' as "1,234.50" is right-aligned.
			If Detail_Values And (InStrRev(strNewLine, "/") > 2) Then
				'numeric values are aligned right, all others left
				If IsNumeric(GetXML((strNewLine))) Then
					NewAlign = "right"
				End If
				PrintLine(3, "      <td width=""" & CStr(arrayDetail(i)) & """" & "align=""" & NewAlign & """" & ">" & GetXML((strNewLine)) & "</td>")
				i = i + 1
			End If
			
			If Trim(strNewLine) = "</detail_values>" Then
				Detail_Values = False
				
				PrintLine(3, "  </tr>")
			End If
			
			'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
			' Footer Elements
			'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
			If Trim(strNewLine) = "<footer>" Then
				
				PrintLine(3, "</TABLE>")
				
				' The footer has just closed the detail table. Setting ErrFound keeps
				' "</subreport>" from closing it a second time.
				ErrFound = True
				Footer_Values = True
				
				PrintLine(3, "<table  border=""0"" cellpadding=""0"" width=""50%"" cellspacing=""1""style="" font-size: 11px;"">")
				
			End If
			
			' A label line opens a row and its value line closes it, so each footer label must
			' come before its value.
			If Footer_Values And (InStrRev(strNewLine, "/") > 2) Then
				If InStr(1, strNewLine, "_Lbl") > 0 Then
					PrintLine(3, "  <tr>")
					PrintLine(3, "      <td width=""32%"" align=""right""><B>" & GetXML(CStr(strNewLine)) & "</B></td>")
					PrintLine(3, "      <td width=""3%"" align=""center""><B>" & ": " & "</B></td>")
				Else
					PrintLine(3, "      <td width=""65%""><B>" & GetXML(CStr(strNewLine)) & "</B></td>")
					PrintLine(3, "  </tr>")
				End If
			End If
			
			
			If Trim(strNewLine) = "</footer>" Then
				Footer_Values = False
				PrintLine(3, "</TABLE>")
			End If
			
			' A subreport with no footer still has its detail table open, so it is closed here
			' before the spacing and rule.
			If Trim(strNewLine) = "</subreport>" Then
				If Not ErrFound Then
					PrintLine(3, "</TABLE>")
				End If
				
				PrintLine(3, "<P></P>")
				PrintLine(3, "<P></P>")
				PrintLine(3, "<P></P>")
				PrintLine(3, "<hr color= #D7D7D7 size=""2"">")
				PrintLine(3, "<P></P>")
				PrintLine(3, "<P></P>")
			End If
			
		Loop 
		
		PrintLine(3, "</FONT>")
		PrintLine(3, "</BODY>")
		PrintLine(3, "</HTML>")
		
		Finally
			FileClose(2)
			FileClose(3)
		End Try
	End Sub
	
	''' <summary>
	''' Returns the text between the first "&gt;" and the "&lt;" before the last "/". Example:
	''' "&lt;Name_Lbl&gt;Customer&lt;/Name_Lbl&gt;" has "&gt;" at 10 and "/" at 20, so Mid takes 8
	''' characters, "Customer". For an empty element such as "&lt;x&gt;&lt;/x&gt;" the length is 0
	''' and the result is "". Callers wrap their argument in parentheses, which passes a copy rather
	''' than the variable.
	''' </summary>
	Public Function GetXML(ByRef TextStr As String) As String
		
		Dim leftbrace, rightbrace As Short
		GetXML = ""
		leftbrace = InStr(1, TextStr, ">")
		rightbrace = InStrRev(TextStr, "/")
		If leftbrace > 0 And rightbrace > 0 And rightbrace - leftbrace > 0 Then
			GetXML = Mid(TextStr, leftbrace + 1, (rightbrace - leftbrace) - 2)
		End If
	End Function
	
   
    ''' <summary>
    ''' Append mode creates the file if it does not exist.
    ''' </summary>
    Public Sub ExtendFile(ByRef filex1 As String)
        'add 150 extra lines at the end of the file
        Dim Res As Short
        Dim A As Short

        'UPGRADE_WARNING: Open has been changed to an API function call Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="14CAFE6B-1AD9-476D-98ED-83319779C887"'
        FileOpen(5, filex1, OpenMode.Append)

        A = 1
        ' A starts at 1 and the loop stops once it passes 150, so exactly 150 blank lines are
        ' written.
        Do
            PrintLine(5, "")
            A = A + 1
        Loop Until A > 150

        FileClose(5)
    End Sub
    
    Public Function NextVal() As String
    	' For a quoted field, the opening quote is removed and the value runs up to the next
    	' quote. The +2 then skips the closing quote and the comma. Example: "ab",cd, gives "ab"
    	' and leaves cd, in MStr.
    	If Left(MStr, 1) = Chr(34) Then
    		MStr = Mid(MStr, 2)
    		NextVal = Mid(MStr, 1, InStr(MStr, Chr(34)) - 1)
    		If Len(MStr) > 2 Then MStr = Mid(MStr, InStr(MStr, Chr(34)) + 2)
    	Else
    		' An unquoted field must end with a comma. Without one, InStr returns 0 and Mid is
    		' given length -1, which it rejects.
    		NextVal = Mid(MStr, 1, InStr(MStr, ",") - 1)
    		If Len(MStr) >= 1 Then MStr = Mid(MStr, InStr(MStr, ",") + 1)
    	End If
    	
    End Function
    ''' <summary>
    ''' Bubble-sorts V by OrdNbr ascending, from index 1. Every swap is also made in W, so W(I)
    ''' stays paired with V(I). SWAP is True when a full pass made no exchange, which ends the loop.
    ''' Example: OrdNbr 3,1,2 becomes 1,2,3 after one pass, and the second pass confirms it. Equal
    ''' OrdNbr values keep their order because the test is strict.
    ''' </summary>
    Public Sub SortVec(ByRef V() As SelSt, ByRef W() As String)
        Dim I As Long
        Dim X As SelSt
        Dim SWAP As Boolean
        Dim S As String

        SWAP = False
        Do While Not SWAP
            SWAP = True
            For I = 1 To UBound(V) - 1
                If V(I).OrdNbr > V(I + 1).OrdNbr Then
                    X = V(I + 1)
                    V(I + 1) = V(I)
                    V(I) = X
                    S = W(I + 1)
                    W(I + 1) = W(I)
                    W(I) = S
                    SWAP = False
                End If
            Next I
        Loop

    End Sub
	
	
End Module
