Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports System

Partial Module modMain

    ''' <summary>
    ''' Scans ST once to see which sections exist, then writes each present section: first its
    ''' content model, then a PCDATA element with an optional ID attribute for every matching item,
    ''' in ST order.
    ''' </summary>
    Public Sub Create_DTD()
        Dim TF As Boolean
        Dim HP As Boolean
        Dim hD As Boolean
        Dim FL As Boolean
        Dim j As Short
        'UPGRADE_WARNING: Array has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0EED7236-3CA5-479A-9CE2-5EF59E7F8AE8"'
        Dim myOptions() As Integer
        Dim HLst As String
        Dim myFileName As String
        Dim TTitle As SelSt
        Dim HL As Short
		
        ' A section is written only when its flag is set, which also keeps each name list built
        ' below from being empty.
        TF = False
        HP = False
        hD = False
        FL = False
		
		'checks to see if there are anymore items which shouldn't already be in the dtd have like a header reference or detail
		
		
		For j = 1 To UBound(ST)
			' Only the display text becomes "XXX"; element names come from selLabel, so they are
			' unaffected.
			If ST(j).SelType = "HeaderRef" Or ST(j).SelType = "DetailColumn" Or ST(j).SelType = "DetailRowRef" Or ST(j).SelType = "FooterRef" Then
				ST(j).SelText = "XXX"
			End If
		Next j
		
		For j = 1 To UBound(ST)
			' If several Title items exist, the last one names the file.
			If ST(j).SelType = "Title" Then
				TTitle = ST(j)
			End If
			If ST(j).SelType = "HeaderRef" Then
				HP = True
			End If
			If ST(j).SelType = "DetailColumn" Then
				TF = True
			End If
			If ST(j).SelType = "DetailRowRef" Then
				hD = True
				TF = True
			End If
			If ST(j).SelType = "FooterRef" Then
				FL = True
			End If
		Next j
        ' Example: title text "Sales" and label "Q1/Q2" give "Sales Q1_Q2.dtd"; inner spaces stay,
        ' and only leading and trailing ones are trimmed.
        myFileName = RootDirectory & "\XMLOutput\" & VB.Trim(CleanFileName(TTitle.SelText & " " & TTitle.selLabel)) & ".dtd"
		
		' Output mode creates or overwrites the file, and the number 10 is shared by every Print
		' and PrintLine below until it is closed.
		FileOpen(10, myFileName, OpenMode.Output)
		
		PrintLine(10, "<!ELEMENT report (subreport+)>")
		
		' Print adds no line break, so the opening parenthesis, the section names and the closing
		' ")>" from PrintLine form one line.
		Print(10, Space(3) & "<!ELEMENT subreport (")
		
		' The comma is written only when another section follows, e.g. heading plus detail gives
		' "(heading?,detail_labels?,detail_values+)".
		If HP Then
			If TF Or FL Then
				Print(10, "heading?,")
			Else
				Print(10, "heading?")
			End If
		End If
		
		If TF Then
			If FL Then
				Print(10, "detail_labels?,detail_values+,footer?")
			Else
				Print(10, "detail_labels?,detail_values+")
			End If
		ElseIf FL Then
			Print(10, "footer?")
		End If
		
		PrintLine(10, ")>")
		
		If HP Then
			Print(10, Space(6) & "<!ELEMENT heading (")
			
			HLst = ""
			For HL = 1 To UBound(ST)
				If ST(HL).SelType = "HeaderRef" Then
					' Each header item adds a label element and a value element; items named A and
					' B give "A_Lbl,A,B_Lbl,B,".
					HLst = HLst & BlankOff(ST(HL).selLabel) & "_Lbl," & BlankOff(ST(HL).selLabel) & ","
				End If
			Next HL
			
			' Cuts the trailing comma; HLst cannot be empty here because HP is set only when a
			' HeaderRef exists.
			PrintLine(10, VB.Mid(HLst, 1, Len(HLst) - 1) & ")>")
			
			For HL = 1 To UBound(ST)
				If ST(HL).SelType = "HeaderRef" Then
					PrintLine(10, Space(9) & "<!ELEMENT " & BlankOff(ST(HL).selLabel) & "_Lbl (#PCDATA)>")
					PrintLine(10, Space(9) & "<!ATTLIST " & BlankOff(ST(HL).selLabel) & "_Lbl id ID #IMPLIED>")
					PrintLine(10, Space(9) & "<!ELEMENT " & BlankOff(ST(HL).selLabel) & " (#PCDATA)>")
					PrintLine(10, Space(9) & "<!ATTLIST " & BlankOff(ST(HL).selLabel) & " id ID #IMPLIED>")
				End If
			Next HL
		End If
		
		If TF Then
			
			
			Print(10, Space(6) & "<!ELEMENT detail_labels (")
			
			
			HLst = ""
			' DetailColumn and DetailRowRef items are merged in ST order, so labels and values
			' list the columns in the same sequence.
			For HL = 1 To UBound(ST)
				If ST(HL).SelType = "DetailColumn" Then
					HLst = HLst & BlankOff(ST(HL).selLabel) & "_Lbl,"
				End If
				If ST(HL).SelType = "DetailRowRef" Then
					HLst = HLst & BlankOff(ST(HL).selLabel) & "_Lbl,"
				End If
			Next HL
			
			
			PrintLine(10, VB.Mid(HLst, 1, Len(HLst) - 1) & ")>")
			
			
			For HL = 1 To UBound(ST)
				If ST(HL).SelType = "DetailColumn" Then
					PrintLine(10, Space(9) & "<!ELEMENT " & BlankOff(ST(HL).selLabel) & "_Lbl (#PCDATA)>")
					PrintLine(10, Space(9) & "<!ATTLIST " & BlankOff(ST(HL).selLabel) & "_Lbl id ID #IMPLIED>")
				End If
				If ST(HL).SelType = "DetailRowRef" Then
					PrintLine(10, Space(9) & "<!ELEMENT " & BlankOff(ST(HL).selLabel) & "_Lbl (#PCDATA)>")
					PrintLine(10, Space(9) & "<!ATTLIST " & BlankOff(ST(HL).selLabel) & "_Lbl id ID #IMPLIED>")
				End If
			Next HL
			
			
			' The same names as the labels but without the suffix, so each label pairs with its
			' value by position.
			Print(10, Space(6) & "<!ELEMENT detail_values (")
			
			
			HLst = ""
			For HL = 1 To UBound(ST)
				If ST(HL).SelType = "DetailColumn" Then
					HLst = HLst & BlankOff(ST(HL).selLabel) & ","
				End If
				If ST(HL).SelType = "DetailRowRef" Then
					HLst = HLst & BlankOff(ST(HL).selLabel) & ","
				End If
			Next HL
			
			
			PrintLine(10, VB.Mid(HLst, 1, Len(HLst) - 1) & ")>")
			
			
			For HL = 1 To UBound(ST)
				If ST(HL).SelType = "DetailColumn" Then
					PrintLine(10, Space(9) & "<!ELEMENT " & BlankOff(ST(HL).selLabel) & " (#PCDATA)>")
					PrintLine(10, Space(9) & "<!ATTLIST " & BlankOff(ST(HL).selLabel) & " id ID #IMPLIED>")
				End If
				If ST(HL).SelType = "DetailRowRef" Then
					PrintLine(10, Space(9) & "<!ELEMENT " & BlankOff(ST(HL).selLabel) & " (#PCDATA)>")
					PrintLine(10, Space(9) & "<!ATTLIST " & BlankOff(ST(HL).selLabel) & " id ID #IMPLIED>")
				End If
			Next HL
			
		End If
		
		If FL Then
			' The footer follows the heading layout, with a label and then a value for each
			' FooterRef.
			Print(10, Space(6) & "<!ELEMENT footer (")
			HLst = ""
			For HL = 1 To UBound(ST)
				If ST(HL).SelType = "FooterRef" Then
					HLst = HLst & BlankOff(ST(HL).selLabel) & "_Lbl," & BlankOff(ST(HL).selLabel) & ","
				End If
			Next HL
			PrintLine(10, VB.Mid(HLst, 1, Len(HLst) - 1) & ")>")
			For HL = 1 To UBound(ST)
				If ST(HL).SelType = "FooterRef" Then
					PrintLine(10, Space(9) & "<!ELEMENT " & BlankOff(ST(HL).selLabel) & "_Lbl (#PCDATA)>")
					PrintLine(10, Space(9) & "<!ATTLIST " & BlankOff(ST(HL).selLabel) & "_Lbl id ID #IMPLIED>")
					PrintLine(10, Space(9) & "<!ELEMENT " & BlankOff(ST(HL).selLabel) & " (#PCDATA)>")
					PrintLine(10, Space(9) & "<!ATTLIST " & BlankOff(ST(HL).selLabel) & " id ID #IMPLIED>")
				End If
			Next HL
		End If
		
		' FileClose takes its file numbers as a parameter array, so a one-element array holding 10
		' closes only the file opened above.
		ReDim myOptions(0)
		myOptions(0) = 10
		FileClose(myOptions)
	End Sub
    ''' <summary>
    ''' No return type is declared, so the String result comes back as Object.
    ''' </summary>
    Public Function CleanFileName(ByVal TextfileN As String)
        Dim vTempstring As String
        Dim i As Integer
        vTempstring = ""
        For i = 1 To Len(TextfileN)
            ' Each character that is not a space, digit or ASCII letter becomes one underscore, so
            ' the length is kept: "Q1/Q2" becomes "Q1_Q2".
            If InStr(" 0123456789qwertyuiopasdfghjklzxcvbnmQWERTYUIOPASDFGHJKLZXCVBNM", VB.Mid(TextfileN, i, 1)) = 0 Then
                vTempstring = vTempstring & "_"
            Else
                vTempstring = vTempstring & VB.Mid(TextfileN, i, 1)
            End If
        Next i
        CleanFileName = vTempstring
    End Function

End Module
