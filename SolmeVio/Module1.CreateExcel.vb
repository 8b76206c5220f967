Option Strict Off
Option Explicit On

Partial Module Module1
	''' <summary>
	''' Reads the report file opened as channel 3 one line at a time. Each surviving line is
	''' classified and held in the sliding window Pro, and CSV rows are written to channel 4. The
	''' method reads module-level ST, filex, RootDirectory, FSOutput, RndVal and FileExtend, and
	''' never validates them.
	''' </summary>
	Public Sub Create_Excel()

        Dim i As Integer
        Dim cooly As Boolean
		Dim X1 As String
        Dim SumOmadot As SelSt
		Dim LenSum As Short
		Dim KotrtM As Boolean
		Dim FootOpen As Boolean
		Dim ColumnOpen As Boolean
		Dim FooterSelSt() As SelSt
		Dim RefFooterSelSt() As SelSt
		Dim HederSum As Boolean
        Dim ListOpen As Boolean
		Dim UnderSum As String
		Dim RefHederSelSt() As SelSt
        ' Reused by every bubble sort below as the "no swap in this pass" flag, so each While loop
        ' ends after a full pass with no exchange.
        Dim foot As Boolean
		Dim RefHeadMaxRef, RefHeadMinRef As Short
		Dim PivotIncluedHead As Boolean
		Dim FooterMaxRef, FooterMinRef As Short
		Dim Galil As Short
		Dim DetailMaxRef As Short
		Dim HedPivot As New SelSt
		Dim LenHead As Short
		Dim PivotIncluedFoot As Boolean
		Dim ChekCloum As New SelSt
		Dim CloumeSelSt() As SelSt
		Dim FooterPivot As New SelSt
		Dim TitlePivot As New SelSt
		Dim RefHed As String
        ' Buffer of detail rows waiting for their footer when a FooterPivot selection exists. Each
        ' row is a run of CSV fields ending in "#@".
        Dim RefHedForOutput As String
		Dim FooterTitle() As String
		Dim TotalColumn As Long
		Dim AllPivot() As String
		Dim FooterAmount As Long
		Dim HeaderAmount As Long
		Dim Firstonly As Boolean
		Dim HederLabel() As String
		Dim LeadOn As String
		Dim LenPro As Short
		Dim ReffFoot() As String
		Dim ReffHead() As String
		Dim ReffFooterHeder() As SelSt
		Dim SavailColumn As String
		' Footer reference fields, already CSV-quoted, that are appended to every buffered detail
		' row when the footer is flushed.
		Dim FooterToPrintBefor As String
		Dim DelRowHas As String
		Dim DeletedRow() As SelSt
		Dim RowDeleted As Boolean
		Dim IsDeleteRow As Boolean
		DetailMaxRef = 0
		RefHeadMinRef = 0
		RefHeadMaxRef = 0
		FooterMinRef = 0
		FooterMaxRef = 0
		ReDim FooterSelSt(0)
		ReDim RefFooterSelSt(0)
		ReDim RefHederSelSt(0)
		ReDim CloumeSelSt(0)
		ReDim DeletedRow(0)
		ReDim ReffFooterHeder(0)
		HederSum = False
		KotrtM = False
		FootOpen = False
		ColumnOpen = False
		' Fifty spaces appended to referenced rows, so length tests and Mid extractions have extra
		' room past the end of the text.
		DelRowHas = Space(50)
		HeaderAmount = 0
		FooterAmount = 0
		Firstonly = False
		' Leading-zero protection below is applied only when this setting is exactly "yes".
		LeadOn = GetFSISetting("LeadingZeroes")

        ' ST is read from index 1, and each entry is routed by SelType. Every collection array
        ' keeps slot 0 unused, so its UBound equals its entry count and loops run from 1.
        For Galil = 1 To UBound(ST)
            If ST(Galil).SelType = "DetailPivot" Then
                ReDim Preserve CloumeSelSt(UBound(CloumeSelSt) + 1)
                CloumeSelSt(UBound(CloumeSelSt)) = ST(Galil)
                KotrtM = True
                If UBound(CloumeSelSt) = 1 Then ReDim ListOfValues(0)
                ' ListOfValues is reset at the first DetailPivot entry, but only the first
                ' DetailPivot entry with a ListName fills it.
                If ST(Galil).ListName <> "" And UBound(CloumeSelSt) = 1 Then
                    CreateListOfValues(ST(Galil).ListName)
                End If
                ' DetailMaxRef and the Min/Max header and footer refs start at 0. The Max values
                ' can only grow and the Min values can only fall, so a Min stays 0 unless some
                ' RefRows is negative.
                If ST(Galil).RefRows > DetailMaxRef Then DetailMaxRef = ST(Galil).RefRows
            End If
            If ST(Galil).SelType = "DetailRowRef" Then

                If ST(Galil).RefRows > DetailMaxRef Then DetailMaxRef = ST(Galil).RefRows
                If ST(Galil).RefRows < RefHeadMinRef Then RefHeadMinRef = ST(Galil).RefRows
                ReDim Preserve ReffFooterHeder(UBound(ReffFooterHeder) + 1)
                ReffFooterHeder(UBound(ReffFooterHeder)) = ST(Galil)
            End If
            If ST(Galil).SelType = "HeaderPivot" Then
                ' Only the last HeaderPivot, FooterPivot, ColumnsLabels or Title entry in ST is
                ' kept, because each one overwrites the single variable.
                HedPivot = ST(Galil)
                HederSum = True
                If ST(Galil).RefRows > RefHeadMaxRef Then RefHeadMaxRef = ST(Galil).RefRows
                If ST(Galil).RefRows < RefHeadMinRef Then RefHeadMinRef = ST(Galil).RefRows
            End If
            If ST(Galil).SelType = "HeaderRef" Then
                If ST(Galil).RefRows > RefHeadMaxRef Then RefHeadMaxRef = ST(Galil).RefRows
                If ST(Galil).RefRows < RefHeadMinRef Then RefHeadMinRef = ST(Galil).RefRows
                ReDim Preserve RefHederSelSt(UBound(RefHederSelSt) + 1)
                RefHederSelSt(UBound(RefHederSelSt)) = ST(Galil)
            End If
            If ST(Galil).SelType = "FooterPivot" Then
                FooterPivot = ST(Galil)
                FootOpen = True
            End If
            If ST(Galil).SelType = "FooterRef" Then
                If ST(Galil).RefRows > FooterMaxRef Then FooterMaxRef = ST(Galil).RefRows
                If ST(Galil).RefRows < FooterMinRef Then FooterMinRef = ST(Galil).RefRows
                ReDim Preserve RefFooterSelSt(UBound(RefFooterSelSt) + 1)
                RefFooterSelSt(UBound(RefFooterSelSt)) = ST(Galil)
            End If
            If ST(Galil).SelType = "ColumnsLabels" Then
                ChekCloum = ST(Galil)
                ColumnOpen = True
            End If
            If ST(Galil).SelType = "Title" Then TitlePivot = ST(Galil)
            If ST(Galil).SelType = "DetailColumn" Then
                ReDim Preserve FooterSelSt(UBound(FooterSelSt) + 1)
                FooterSelSt(UBound(FooterSelSt)) = ST(Galil)
            End If

            If ST(Galil).SelType = "DelSelectedRow" Then
                ReDim Preserve DeletedRow(UBound(DeletedRow) + 1)
                DeletedRow(UBound(DeletedRow)) = ST(Galil)
            End If
        Next Galil

        ' Header references are sorted by OrdNbr. Their values are concatenated in this index
        ' order into each buffered row, and that must match the column order of the output.
        foot = False
        While foot = False
            foot = True
            For Galil = 1 To UBound(RefHederSelSt) - 1
                If RefHederSelSt(Galil).OrdNbr > RefHederSelSt(Galil + 1).OrdNbr Then
                    SumOmadot = RefHederSelSt(Galil + 1)
                    RefHederSelSt(Galil + 1) = RefHederSelSt(Galil)
                    RefHederSelSt(Galil) = SumOmadot
                    foot = False
                End If
            Next Galil
        End While
        ' Footer references are sorted the same way, because FooterToPrintBefor is built in index
        ' order and appended after the detail fields.
        foot = False
        While foot = False
            foot = True
            For Galil = 1 To UBound(RefFooterSelSt) - 1
                If RefFooterSelSt(Galil).OrdNbr > RefFooterSelSt(Galil + 1).OrdNbr Then
                    SumOmadot = RefFooterSelSt(Galil + 1)
                    RefFooterSelSt(Galil + 1) = RefFooterSelSt(Galil)
                    RefFooterSelSt(Galil) = SumOmadot
                    foot = False
                End If
            Next Galil
        End While
		ReDim HederLabel(UBound(RefHederSelSt))
		ReDim ReffHead(UBound(ReffFooterHeder))
		ReDim FooterTitle(UBound(RefFooterSelSt))
		ReDim ReffFoot(UBound(FooterSelSt))
		' One output column per selection in the four groups. For example, 2 header refs, 3 detail
		' columns, 1 row ref and 1 footer ref give 7 columns. Every OrdNbr must lie in
		' 1..TotalColumn, or AllPivot indexing fails.
		TotalColumn = UBound(RefHederSelSt) + UBound(FooterSelSt) + UBound(ReffFooterHeder) + UBound(RefFooterSelSt)
		ReDim AllPivot(TotalColumn)
		' Channel 3 is the report being read and channel 4 is the working CSV. Both stay open
		' until the main loop ends.
		FileOpen(3, filex, OpenMode.Input)
		Try

		' The working copy is written under InputFiles with the RndVal suffix. The final name in
		' FSOutput reuses the same cleaned title text and label with FileExtend.
		CSVFileOutput = RootDirectory & "\InputFiles\" & CleanFileName((TitlePivot.selText & " " & TitlePivot.selLabel)) & RndVal & ".csv"
		CSVFileOutput_Fin = FSOutput & "\" & CleanFileName((TitlePivot.selText & " " & TitlePivot.selLabel)) & FileExtend & ".csv"
		FileOpen(4, CSVFileOutput, OpenMode.Output)
		IsDeleteRow = False
		ListOpen = False

		' LenHead starts at 0 and becomes the widest row span any selection reaches. For example,
		' header refs from -2 to 3 give 5, a detail max of 4 and a footer span of 1 leave it at 5,
		' so LenPro becomes 25.
		If RefHeadMaxRef - RefHeadMinRef > LenHead Then
			LenHead = RefHeadMaxRef - RefHeadMinRef
		End If
		If DetailMaxRef > LenHead Then
			LenHead = DetailMaxRef
		End If
		If FooterMaxRef - FooterMinRef > LenHead Then
			LenHead = FooterMaxRef - FooterMinRef
		End If
		' LenSum is 2 minus the more negative of the two minimum refs. With a minimum of -3 it is
		' 5, which leaves slots 2..4 for the rows above the one being examined.
		If RefHeadMinRef < FooterMinRef Then
			LenSum = 2 - RefHeadMinRef
		Else
            LenSum = 2 - FooterMinRef
		End If
		' AllPivot is first filled with the selection labels at their OrdNbr positions to form the
		' CSV header line.
		If UBound(RefHederSelSt) >= 1 Then
			For Galil = 1 To UBound(RefHederSelSt)
				AllPivot(RefHederSelSt(Galil).OrdNbr) = RefHederSelSt(Galil).selLabel
			Next Galil
		End If
		If UBound(FooterSelSt) >= 1 Then
			For Galil = 1 To UBound(FooterSelSt)
				AllPivot(FooterSelSt(Galil).OrdNbr) = FooterSelSt(Galil).selLabel
			Next Galil
		End If
		If UBound(ReffFooterHeder) >= 1 Then
			For Galil = 1 To UBound(ReffFooterHeder)
				AllPivot(ReffFooterHeder(Galil).OrdNbr) = ReffFooterHeder(Galil).selLabel
			Next Galil
		End If
		If UBound(RefFooterSelSt) >= 1 Then
			For Galil = 1 To UBound(RefFooterSelSt)
				AllPivot(RefFooterSelSt(Galil).OrdNbr) = RefFooterSelSt(Galil).selLabel
			Next Galil
		End If
		' Embedded quotes are doubled, and a field is wrapped in quotes only when it contains a
		' comma. Every field is followed by a comma, and the trailing comma is removed after the
		' main loop.
		For Galil = 1 To TotalColumn
			If InStr(1, AllPivot(Galil), Chr(34)) > 0 Then
				AllPivot(Galil) = Replace(AllPivot(Galil), Chr(34), Chr(34) & Chr(34))
			End If
			If InStr(1, AllPivot(Galil), ",") Then
				Print(4, Chr(34) & BlankOff(Trim(AllPivot(Galil))) & Chr(34) & ",")
			Else
                Print(4, BlankOff(Trim(AllPivot(Galil))) & ",")
            End If
		Next Galil
		PrintLine(4, "")
		LenPro = LenHead + 20
		' Pro row 1 holds each line's classification and row 2 holds its padded text. Slot LenPro
		' receives the newest line, and slot LenSum is the line being examined, which lags the
		' newest by LenPro - LenSum lines. Later rows are therefore visible at positive offsets.
		ReDim Pro(2, LenPro)
		Do

            'JUST SOME FILE OPERATIONS
            SavailColumn = LineInput(3)
            ' A form-feed page break at either end of the line is stripped, so column positions
            ' are counted from the real text.
            If Right(SavailColumn, 1) = Chr(12) Then SavailColumn = Mid(SavailColumn, 1, Len(SavailColumn) - 1)
            If Left(SavailColumn, 1) = Chr(12) Then SavailColumn = Mid(SavailColumn, 2)
            ' The 150 spaces of padding make Mid past the end of a short line return spaces, and
            ' let the length checks below pass for columns up to 150 past the text.
            SavailColumn = SavailColumn & Space(150)
            RowDeleted = False
            If UBound(DeletedRow) >= 1 Then
                'CHECk that the row is really need to be deleted.
                For Galil = 1 To UBound(DeletedRow)
                    ' The comparison is exact and untrimmed, at the configured column and length.
                    ' A match with any deletion entry drops the line completely. It never enters
                    ' the window, so RefRows offsets count only lines that are kept.
                    If Mid(SavailColumn, DeletedRow(Galil).SelCol, DeletedRow(Galil).SelLen) = DeletedRow(Galil).SelText And DeletedRow(Galil).SelType = "DelSelectedRow" Then RowDeleted = True

                Next Galil
            End If
            If Not RowDeleted Then
                ' The shift at the end of each pass copies slot LenPro down but never clears it,
                ' so both cells are reset before the new line is classified.
                Pro(1, LenPro) = ""
                Pro(2, LenPro) = ""
                ' Later checks override earlier ones, so the order of precedence is DetailPivot,
                ' then HeaderPivot, FooterPivot and ColumnsLabels, and a blank line overrides all
                ' of them.
                If KotrtM = True Then
                    ' Without a value list, every DetailPivot selection must match its column
                    ' exactly. A selection text of "." or "/" is first replaced by the configured
                    ' decimal or date separator.
                    If UBound(ListOfValues) = 0 Then
                        cooly = True
                        For Galil = 1 To UBound(CloumeSelSt)
                            UnderSum = CloumeSelSt(Galil).selText
                            If UnderSum = "." Then UnderSum = GetFSISetting("DecimalSep")
                            If UnderSum = "/" Then UnderSum = GetFSISetting("DateSep")
                            If Mid(SavailColumn, CloumeSelSt(Galil).SelCol, CloumeSelSt(Galil).SelLen) <> UnderSum Then cooly = False
                        Next Galil
                        If cooly = True Then Pro(1, LenPro) = CloumeSelSt(1).SelType
                    Else
                        ' With a value list, only the first DetailPivot column is tested. The
                        ' comparison is trimmed and case-insensitive against each list value.
                        For Galil = 1 To UBound(ListOfValues)
                            If UCase(Trim(Mid(SavailColumn, CloumeSelSt(1).SelCol, CloumeSelSt(1).SelLen))) = UCase(Trim(ListOfValues(Galil))) Then Pro(1, LenPro) = CloumeSelSt(1).SelType
                        Next Galil
                    End If
                End If
                If HederSum = True Then
                    ' Header, footer and column-label pivots compare trimmed text on both sides,
                    ' unlike the untrimmed detail comparison.
                    If Trim(Mid(SavailColumn, HedPivot.SelCol, HedPivot.SelLen)) = Trim(HedPivot.selText) Then Pro(1, LenPro) = HedPivot.SelType
                End If
                If FootOpen = True Then
                    If Trim(Mid(SavailColumn, FooterPivot.SelCol, FooterPivot.SelLen)) = Trim(FooterPivot.selText) Then Pro(1, LenPro) = FooterPivot.SelType
                End If
                If ColumnOpen = True Then
                    If Trim(Mid(SavailColumn, ChekCloum.SelCol, ChekCloum.SelLen)) = Trim(ChekCloum.selText) Then Pro(1, LenPro) = ChekCloum.SelType
                End If
                ' Blank lines are still stored in the window, so they count toward RefRows
                ' offsets.
                If Len(Trim(SavailColumn)) = 0 Then
                    Pro(1, LenPro) = "Blank Row"
                End If
                Pro(2, LenPro) = SavailColumn
                ' The classification is read at LenSum, not at the newest slot, so lines both
                ' above and below the pivot are already in Pro.
                If Pro(1, LenSum) = "HeaderPivot" And UBound(RefHederSelSt) >= 1 Then
                    HeaderAmount = HeaderAmount + 1
                    For Galil = 1 To UBound(RefHederSelSt)
                        HederLabel(Galil) = ""
                        PivotIncluedHead = True
                        ' ArrayRowStatus receives the span between the pivot and the referenced
                        ' row, always as lower index first, so a negative RefRows swaps the
                        ' bounds.
                        If RefHederSelSt(Galil).RefRows > 0 Then
                            PivotIncluedHead = ArrayRowStatus(LenSum, LenSum + RefHederSelSt(Galil).RefRows, "HeaderPivot")
                        Else
                            PivotIncluedHead = ArrayRowStatus(LenSum + RefHederSelSt(Galil).RefRows, LenSum, "HeaderPivot")
                        End If
                        If PivotIncluedHead And Len(Pro(2, LenSum + RefHederSelSt(Galil).RefRows)) >= RefHederSelSt(Galil).SelCol + RefHederSelSt(Galil).SelLen - 1 Then
                            PivotIncluedFoot = True
                            ' For a negative RefRows this loop runs zero times, so the
                            ' ColumnsLabels/DetailPivot exclusion applies only to references below
                            ' the header pivot.
                            For i = LenSum To LenSum + RefHederSelSt(Galil).RefRows
                                If Pro(1, i) = "ColumnsLabels" Or Pro(1, i) = "DetailPivot" Then PivotIncluedFoot = False
                            Next i
                            If PivotIncluedFoot = True Then
                                ' HederLabel values are kept until the next HeaderPivot, so every
                                ' later detail row repeats the most recent header values.
                                HederLabel(Galil) = Mid(Pro(2, LenSum + RefHederSelSt(Galil).RefRows), RefHederSelSt(Galil).SelCol, RefHederSelSt(Galil).SelLen)
                            End If
                        End If

                    Next Galil
                End If
                'THIS IS THE IMPORTANT PART OF EACH ROW

                If Pro(1, LenSum) = "DetailPivot" Then
                    ' DetailColumn values come from the detail row itself. If the row is too
                    ' short, the previous row's value stays in ReffFoot.
                    If UBound(FooterSelSt) >= 1 Then
                        For Galil = 1 To UBound(FooterSelSt)
                            If Len(Pro(2, LenSum)) >= FooterSelSt(Galil).SelCol + FooterSelSt(Galil).SelLen - 1 Then
                                ReffFoot(Galil) = Mid(Pro(2, LenSum), FooterSelSt(Galil).SelCol, FooterSelSt(Galil).SelLen)
                            End If
                        Next Galil
                    End If

                    If UBound(ReffFooterHeder) >= 1 Then

                        For Galil = 1 To UBound(ReffFooterHeder)
                            PivotIncluedHead = True
                            ReffHead(Galil) = ""
                            ' DetailRowRef values come from a row offset from the detail row.
                            ' ArrayRowStatus is consulted only for positive offsets, starting one
                            ' row below the pivot.
                            If ReffFooterHeder(Galil).RefRows > 0 Then
                                PivotIncluedHead = ArrayRowStatus(LenSum + 1, LenSum + ReffFooterHeder(Galil).RefRows, "XX")
                            End If
                            If PivotIncluedHead And Len(Pro(2, LenSum + ReffFooterHeder(Galil).RefRows) & DelRowHas) >= ReffFooterHeder(Galil).SelCol + ReffFooterHeder(Galil).SelLen - 1 Then
                                ' A referenced row whose first 15 characters contain ".p" or
                                ' "Page:" leaves that field empty.
                                If InStr(Mid(Pro(2, LenSum + ReffFooterHeder(Galil).RefRows) & DelRowHas, 1, 15), ".p") = 0 And InStr(Mid(Pro(2, LenSum + ReffFooterHeder(Galil).RefRows) & DelRowHas, 1, 15), "Page:") = 0 Then
                                    ReffHead(Galil) = Mid(Pro(2, LenSum + ReffFooterHeder(Galil).RefRows) & DelRowHas, ReffFooterHeder(Galil).SelCol, ReffFooterHeder(Galil).SelLen)
                                End If
                            End If

                        Next Galil

                    End If
                    Dim RefHeadFootBoth(UBound(FooterSelSt) + UBound(ReffFooterHeder)) As SelSt
                    Dim RefHeadFootBothText(UBound(FooterSelSt) + UBound(ReffFooterHeder)) As String
                    For Galil = 1 To UBound(FooterSelSt)
                        RefHeadFootBoth(Galil) = FooterSelSt(Galil)
                        RefHeadFootBothText(Galil) = ReffFoot(Galil)
                    Next Galil
                    For Galil = 1 To UBound(ReffFooterHeder)
                        RefHeadFootBoth(Galil + UBound(FooterSelSt)) = ReffFooterHeder(Galil)
                        RefHeadFootBothText(Galil + UBound(FooterSelSt)) = ReffHead(Galil)

                    Next Galil
                    'Let's sort the array
                    foot = False
                    While foot = False
                        foot = True
                        For Galil = 1 To UBound(RefHeadFootBoth) - 1
                            If RefHeadFootBoth(Galil).OrdNbr > RefHeadFootBoth(Galil + 1).OrdNbr Then
                                SumOmadot = RefHeadFootBoth(Galil + 1)
                                RefHeadFootBoth(Galil + 1) = RefHeadFootBoth(Galil)
                                RefHeadFootBoth(Galil) = SumOmadot
                                UnderSum = RefHeadFootBothText(Galil + 1)
                                RefHeadFootBothText(Galil + 1) = RefHeadFootBothText(Galil)
                                RefHeadFootBothText(Galil) = UnderSum
                                foot = False
                            End If
                        Next Galil
                    End While
                    ' Without a footer pivot, each detail row is written at once. Header labels,
                    ' detail columns and row references are placed at their OrdNbr positions.
                    If Not FootOpen Then

                        For Galil = 1 To UBound(RefHederSelSt)
                            RefHed = Trim(HederLabel(Galil))
                            ' Leading-zero protection puts an apostrophe before non-date numeric
                            ' text that starts with "0". "00123" becomes "'00123". "0.5", "0,5"
                            ' and a lone "0" are left unchanged.
                            If IsDate(RefHed) = False And IsNumeric(RefHed) = True And Left(RefHed, 1) = "0" And Mid(RefHed, 2, 1) <> "," And Mid(RefHed, 2, 1) <> "." And Trim(RefHed) <> "0" And LeadOn = "yes" Then RefHed = "'" & RefHed
                            AllPivot(RefHederSelSt(Galil).OrdNbr) = RefHed
                        Next Galil
                        For Galil = 1 To UBound(FooterSelSt)
                            RefHed = Trim(ReffFoot(Galil))
                            If IsDate(RefHed) = False And IsNumeric(RefHed) = True And Left(RefHed, 1) = "0" And Mid(RefHed, 2, 1) <> "," And Mid(RefHed, 2, 1) <> "." And Trim(RefHed) <> "0" And LeadOn = "yes" Then RefHed = "'" & RefHed
                            AllPivot(FooterSelSt(Galil).OrdNbr) = RefHed
                        Next Galil
                        For Galil = 1 To UBound(ReffFooterHeder)
                            RefHed = Trim(ReffHead(Galil))
                            If IsDate(RefHed) = False And IsNumeric(RefHed) = True And Left(RefHed, 1) = "0" And Mid(RefHed, 2, 1) <> "," And Mid(RefHed, 2, 1) <> "." And Trim(RefHed) <> "0" And LeadOn = "yes" Then RefHed = "'" & RefHed
                            AllPivot(ReffFooterHeder(Galil).OrdNbr) = RefHed
                        Next Galil
                        'Take care of commas and double quotes
                        For Galil = 1 To TotalColumn
                            If InStr(1, AllPivot(Galil), Chr(34)) > 0 Then
                                AllPivot(Galil) = Replace(AllPivot(Galil), Chr(34), Chr(34) & Chr(34))
                            End If
                            If InStr(1, AllPivot(Galil), ",") > 0 Then
                                Print(4, Chr(34) & AllPivot(Galil) & Chr(34) & ",")
                            Else
                                Print(4, AllPivot(Galil) & ",")
                            End If
                        Next Galil
                        PrintLine(4, "")
                    End If

                    ' With a footer pivot, the same three groups are quoted and appended in index
                    ' order to RefHedForOutput. Each detail row is closed with "#@" and waits for
                    ' the next footer.
                    If FootOpen Then
                        For Galil = 1 To UBound(RefHederSelSt)
                            RefHed = Trim(HederLabel(Galil))
                            If IsDate(RefHed) = False And IsNumeric(RefHed) = True And Left(RefHed, 1) = "0" And Mid(RefHed, 2, 1) <> "," And Mid(RefHed, 2, 1) <> "." And Trim(RefHed) <> "0" And LeadOn = "yes" Then RefHed = "'" & RefHed
                            If InStr(1, RefHed, Chr(34)) > 0 Then
                                RefHed = Replace(RefHed, Chr(34), Chr(34) & Chr(34))
                            End If
                            If InStr(1, RefHed, ",") > 0 Then
                                RefHedForOutput = RefHedForOutput & Chr(34) & RefHed & Chr(34) & ","
                            Else
                                RefHedForOutput = RefHedForOutput & RefHed & ","
                            End If
                        Next Galil
                        For Galil = 1 To UBound(FooterSelSt)
                            RefHed = Trim(ReffFoot(Galil))
                            If IsDate(RefHed) = False And IsNumeric(RefHed) = True And Left(RefHed, 1) = "0" And Mid(RefHed, 2, 1) <> "," And Mid(RefHed, 2, 1) <> "." And Trim(RefHed) <> "0" And LeadOn = "yes" Then RefHed = "'" & RefHed
                            If InStr(1, RefHed, Chr(34)) > 0 Then
                                RefHed = Replace(RefHed, Chr(34), Chr(34) & Chr(34))
                            End If
                            If InStr(1, RefHed, ",") > 0 Then
                                RefHedForOutput = RefHedForOutput & Chr(34) & RefHed & Chr(34) & ","
                            Else
                                RefHedForOutput = RefHedForOutput & RefHed & ","
                            End If
                        Next Galil
                        For Galil = 1 To UBound(ReffFooterHeder)
                            RefHed = Trim(ReffHead(Galil))
                            If IsDate(RefHed) = False And IsNumeric(RefHed) = True And Left(RefHed, 1) = "0" And Mid(RefHed, 2, 1) <> "," And Mid(RefHed, 2, 1) <> "." And Trim(RefHed) <> "0" And LeadOn = "yes" Then RefHed = "'" & RefHed
                            If InStr(1, RefHed, Chr(34)) > 0 Then
                                RefHed = Replace(RefHed, Chr(34), Chr(34) & Chr(34))
                            End If
                            If InStr(1, RefHed, ",") > 0 Then
                                RefHedForOutput = RefHedForOutput & Chr(34) & RefHed & Chr(34) & ","
                            Else
                                RefHedForOutput = RefHedForOutput & RefHed & ","
                            End If
                        Next Galil

                        RefHedForOutput = RefHedForOutput & "#@"
                    End If
                End If
                ' At a footer row, the referenced footer values are extracted and CSV-quoted into
                ' FooterToPrintBefor. A footer row that fails the span or length test contributes
                ' an empty field for that reference.
                If Pro(1, LenSum) = "FooterPivot" And UBound(RefFooterSelSt) >= 1 Then
                    FooterToPrintBefor = ""
                    For Galil = 1 To UBound(RefFooterSelSt)
                        PivotIncluedHead = True
                        If RefFooterSelSt(Galil).RefRows > 0 Then
                            PivotIncluedHead = ArrayRowStatus(LenSum, LenSum + RefFooterSelSt(Galil).RefRows, "FooterPivot")
                        Else
                            PivotIncluedHead = ArrayRowStatus(LenSum + RefFooterSelSt(Galil).RefRows, LenSum, "FooterPivot")
                        End If
                        If PivotIncluedHead And Len(Pro(2, LenSum + RefFooterSelSt(Galil).RefRows) & DelRowHas) >= RefFooterSelSt(Galil).SelCol + RefFooterSelSt(Galil).SelLen - 1 Then
                            FooterTitle(Galil) = Mid(Pro(2, LenSum + RefFooterSelSt(Galil).RefRows), RefFooterSelSt(Galil).SelCol, RefFooterSelSt(Galil).SelLen)

                            RefHed = Trim(FooterTitle(Galil))
                            If IsDate(RefHed) = False And IsNumeric(RefHed) = True And Left(RefHed, 1) = "0" And Mid(RefHed, 2, 1) <> "," And Mid(RefHed, 2, 1) <> "." And Trim(RefHed) <> "0" And LeadOn = "yes" Then RefHed = "'" & RefHed
                            If InStr(1, RefHed, Chr(34)) > 0 Then
                                RefHed = Replace(RefHed, Chr(34), Chr(34) & Chr(34))
                            End If
                            If InStr(1, RefHed, ",") > 0 Then
                                FooterToPrintBefor = FooterToPrintBefor & Chr(34) & RefHed & Chr(34) & ","
                            Else
                                FooterToPrintBefor = FooterToPrintBefor & RefHed & ","
                            End If
                        Else
                            FooterToPrintBefor = FooterToPrintBefor & ","
                        End If
                    Next Galil
                End If

                ' Each buffered detail row is emitted with the footer fields appended. Buffering
                ' "a,b,#@c,d,#@" gives two output lines, "a,b," and "c,d,", each followed by the
                ' footer fields. FooterAmount counts the footers flushed.
                If Pro(1, LenSum) = "FooterPivot" And Len(RefHedForOutput) > 2 Then
                    FooterAmount = FooterAmount + 1
                    While Len(RefHedForOutput) > 2

                        ' MStr holds one buffered row followed by the footer fields.
                        MStr = Mid(RefHedForOutput, 1, InStr(1, RefHedForOutput, "#@") - 1) & FooterToPrintBefor

                        ' NextVal is called once per column, in the same group order (header,
                        ' detail, row reference, footer) in which the fields were concatenated
                        ' into MStr.
                        If UBound(RefHederSelSt) > 0 Then
                            'Replacing the different placeholders with the sequence numbers:
                            For Galil = 1 To UBound(RefHederSelSt)
                                AllPivot(RefHederSelSt(Galil).OrdNbr) = NextVal()
                            Next Galil
                        End If

                        If UBound(FooterSelSt) > 0 Then
                            For Galil = 1 To UBound(FooterSelSt)
                                AllPivot(FooterSelSt(Galil).OrdNbr) = NextVal()
                            Next Galil
                        End If

                        If UBound(ReffFooterHeder) > 0 Then
                            For Galil = 1 To UBound(ReffFooterHeder)
                                AllPivot(ReffFooterHeder(Galil).OrdNbr) = NextVal()
                            Next Galil
                        End If

                        If UBound(RefFooterSelSt) > 0 Then
                            For Galil = 1 To UBound(RefFooterSelSt)
                                AllPivot(RefFooterSelSt(Galil).OrdNbr) = NextVal()
                            Next Galil
                        End If

                        For Galil = 1 To TotalColumn
                            If InStr(1, AllPivot(Galil), Chr(34)) > 0 Then
                                AllPivot(Galil) = Replace(AllPivot(Galil), Chr(34), Chr(34) & Chr(34))
                            End If
                            If InStr(1, AllPivot(Galil), ",") > 0 Then
                                Print(4, Chr(34) & AllPivot(Galil) & Chr(34) & ",")
                            Else
                                Print(4, AllPivot(Galil) & ",")
                            End If
                        Next Galil
                        PrintLine(4, "")
                        ' The row just written, with its "#@", is dropped from the buffer. An
                        ' empty remainder ends the While loop.
                        If Len(RefHedForOutput) > 2 Then
                            RefHedForOutput = Mid(RefHedForOutput, InStr(1, RefHedForOutput, "#@") + 2)
                        Else
                            RefHedForOutput = "#@"
                        End If

                        If HederSum = True And FootOpen = True And Not Firstonly Then
                            If HeaderAmount < FooterAmount Then
                                Firstonly = True
                            End If
                        End If
                    End While
                    FooterToPrintBefor = ""
                    RefHedForOutput = ""
                End If
                ' The window moves up one line. Slot 0 is never used, and slot LenPro keeps its
                ' old value until it is reset at the start of the next kept line.
                For Galil = 2 To LenPro
                    Pro(1, Galil - 1) = Pro(1, Galil)
                    Pro(2, Galil - 1) = Pro(2, Galil)
                Next Galil
            End If
        Loop Until EOF(3)

        Finally
        FileClose(3)
		FileClose(4)
		End Try
        ' Each line of the working CSV is copied to a temporary file under InputFiles without its
        ' final comma, and the result is copied back over the working CSV.
        Dim RootDirectorProvi As String = RootDirectory & "\InputFiles\tmp" & RndVal
		FileOpen(6, RootDirectorProvi, OpenMode.Output)
		FileOpen(9, CSVFileOutput, OpenMode.Input)
		Do Until EOF(9)
			X1 = LineInput(9)
			' Every row was written with a comma after each field, so one trailing comma is
			' removed per line.
			If Mid(X1, Len(X1), 1) = "," Then X1 = Mid(X1, 1, Len(X1) - 1)
			PrintLine(6, X1)
		Loop 
		FileClose(9)
		FileClose(6)
        FileCopy(RootDirectorProvi, CSVFileOutput)
        Kill(RootDirectorProvi)

        ' If the copy to FSOutput throws, Kill is never reached and the CSV stays in InputFiles.
        ' The failure is logged only when GenerateLog is set.
        Try
            FileCopy(CSVFileOutput, CSVFileOutput_Fin)
            Kill(CSVFileOutput)
        Catch ex As Exception
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                ' A log entry is three lines: the routine name, the current time, then the
                ' exception message.
                PrintLine(12, "CreateExcel")
                PrintLine(12, Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        End Try


	End Sub
End Module
