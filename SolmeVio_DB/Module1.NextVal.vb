Option Strict Off
Option Explicit On

Partial Module Module1



    ''' <summary>
    ''' Returns the next field and advances MStr past it. For example, MStr "a,b," gives "a" and
    ''' leaves "b,". An unquoted field must be followed by a comma, because InStr returning 0 makes
    ''' the Mid length -1, which raises an error. A quoted field is read up to its closing quote,
    ''' and then the quote and the comma after it are skipped.
    ''' </summary>
    Public Function NextVal() As String
        If Left(MStr, 1) = """" Then
            'Has a comma in the field - skip quotes
            MStr = Mid(MStr, 2)
            NextVal = Mid(MStr, 1, InStr(MStr, """") - 1)
            ' The remainder is trimmed only when more than two characters are left, so after a
            ' final quoted field MStr still holds its closing quote.
            If Len(MStr) > 2 Then MStr = Mid(MStr, InStr(MStr, """") + 2)
        Else
            NextVal = Mid(MStr, 1, InStr(MStr, ",") - 1)
            If Len(MStr) >= 1 Then MStr = Mid(MStr, InStr(MStr, ",") + 1)
        End If
    End Function

    ''' <summary>
    ''' Loads the key and works out its length and type. It then sets ValidCopy and TrialCopy from
    ''' the key's date, and may rewrite the secondary key with today's date.
    ''' </summary>
    Sub Expire_Date()
        ' Index 0 is filler, so decoded month numbers 1 to 12 index the array directly.
        Dim MyArr(12) As String
        Dim MonthVal, DayVal, HostName, MachineCharOne, MachineCharTwo, MachineCharThree As String
        Dim HostNumVal As Int64
        Dim KeyVar, KeyVarAlt, DateVerVar, NewKey As String

        MyArr(0) = "Null"
        MyArr(1) = "Jan"
        MyArr(2) = "Feb"
        MyArr(3) = "Mar"
        MyArr(4) = "Apr"
        MyArr(5) = "May"
        MyArr(6) = "Jun"
        MyArr(7) = "Jul"
        MyArr(8) = "Aug"
        MyArr(9) = "Sep"
        MyArr(10) = "Oct"
        MyArr(11) = "Nov"
        MyArr(12) = "Dec"

        ' The registry value is the fallback; a readable ResAddress.ini replaces it.
        KeyVar = GetSetting("VB_Winset", "Setup", "Value3", "")
        YearRepVar = Year(Now)
        ' If the file is missing or cannot be read, the error is swallowed and the registry key is
        ' kept.
        Try
            Dim FileVar As String
            Dim ChkStr As String
            FileVar = RootDirectory & "\Bin\ResAddress.ini"
            FileOpen(12, FileVar, OpenMode.Input)
            ChkStr = LineInput(12)
            FileClose(12)
            KeyVar = Decript(ChkStr)
        Catch
        End Try


        Try
            KeyVarAlt = GetSetting("VB_Winset", "Setup", "Value4", "")
            ' Stored keys are 16 digits, which is the real key times 13. Dividing gives 15 digits
            ' only when the division is exact; otherwise the length check below fails. Any other
            ' non-empty length is rejected at once.
            If Len(KeyVar) = 0 Or Len(KeyVar) = 16 Then
                If Len(KeyVar) = 16 Then KeyVar = CLng(KeyVar) / 13
                If Len(KeyVarAlt) = 16 Then KeyVarAlt = CLng(KeyVarAlt) / 13
            Else
                ValidCopy = False
                Exit Sub
            End If

            HostName = System.Environment.MachineName.ToString
            ' Takes the last three characters of the machine name. A name shorter than three
            ' characters makes Mid fail, and the Catch handles it.
            MachineCharOne = Mid(HostName, Len(HostName), 1)
            MachineCharTwo = Mid(HostName, Len(HostName) - 1, 1)
            MachineCharThree = Mid(HostName, Len(HostName) - 2, 1)

            Dim ValidCheck As Boolean
            ValidCheck = False
            If Len(KeyVar) = 15 Then
                ValidCheck = True
            Else
                ValidCheck = False
            End If

            ' Both flags start true, and each failed check clears one of them.
            ValidCopy = True
            TrialCopy = True

            If ValidCheck = True Then
                ' The last three digits choose the key type, and any other ending is rejected.
                If Mid(KeyVar, 13) <> "999" And Mid(KeyVar, 13) <> "888" Then
                    ValidCopy = False
                    Exit Sub
                End If
                If Mid(KeyVar, 13) = "888" Then
                    ' Digits 3-4, 7-8 and 11-12 must equal the character codes of the last,
                    ' second-last and third-last characters of the host name, which binds the key
                    ' to this machine.
                    If Mid(KeyVar, 3, 2) <> CStr(Asc(MachineCharOne)) Or Mid(KeyVar, 7, 2) <> CStr(Asc(MachineCharTwo)) Or Mid(KeyVar, 11, 2) <> CStr(Asc(MachineCharThree)) Then
                        ValidCopy = False
                        Exit Sub
                    End If
                    ' The date pairs are offset by 13. For example, a month of "15" gives 2, which
                    ' is "Feb".
                    MonthVal = Mid(KeyVar, 1, 2)
                    DayVal = Mid(KeyVar, 5, 2)
                    DateVerVar = Mid(KeyVar, 9, 2)
                    YearRepVar = CInt(DateVerVar) - 13
                    DateVar = MyArr(CInt(MonthVal) - 13) & " " & CInt(DayVal) - 13 & ","
                    ' Years below 10 get a "200" prefix. For example, "18" gives 5 and then
                    ' "2005", while "38" gives 25 and then "2025".
                    If Len(CStr(CInt(DateVerVar) - 13)) = 2 Then
                        DateVar = DateVar & "20" & CInt(DateVerVar) - 13
                    Else
                        DateVar = DateVar & "200" & CInt(DateVerVar) - 13
                    End If

                    ' Counts the days from the key date to today. A future date clears TrialCopy,
                    ' and more than 30 days clears ValidCopy.
                    HostNumVal = DateDiff(DateInterval.Day, CDate(DateVar), Date.Today)

                    If HostNumVal < 0 Then TrialCopy = False
                    If HostNumVal > 30 Then ValidCopy = False
                End If


                If Mid(KeyVar, 13) = "999" Then
                    ' Pairs 1, 3 and 5, minus 22, 11 and 33 in turn, must all give the same value.
                    ' For example, 27, 16 and 38 all give 5.
                    If (CInt(Mid(KeyVar, 1, 2)) - 22 <> CInt(Mid(KeyVar, 5, 2)) - 11) Or (CInt(Mid(KeyVar, 1, 2)) - 22 <> CInt(Mid(KeyVar, 9, 2)) - 33) Then
                        ValidCopy = False
                        Exit Sub
                    End If


                    MonthVal = Mid(KeyVar, 3, 2)
                    DayVal = Mid(KeyVar, 7, 2)
                    DateVerVar = Mid(KeyVar, 11, 2)
                    DateVar = MyArr(CInt(MonthVal) - 13) & " " & CInt(DayVal) - 13 & ","
                    If Len(CStr(CInt(DateVerVar) - 13)) = 2 Then
                        DateVar = DateVar & "20" & CInt(DateVerVar) - 13
                    Else
                        DateVar = DateVar & "200" & CInt(DateVerVar) - 13
                    End If

                    HostNumVal = DateDiff(DateInterval.Day, CDate(DateVar), Date.Today)

                    ' The key is valid only from 0 to 30 days after its date.
                    If HostNumVal > 30 Then
                        ValidCopy = False
                    End If
                    If HostNumVal < 0 Then
                        ValidCopy = False
                    End If
                End If

                ' The secondary key is checked the same way. If its date is not in the future, it
                ' is rewritten with today's date, so its age counts from the last run.
                If Mid(KeyVarAlt, 13) = "999" Then
                    If (CInt(Mid(KeyVarAlt, 1, 2)) - 22 <> CInt(Mid(KeyVarAlt, 5, 2)) - 11) Or (CInt(Mid(KeyVarAlt, 1, 2)) - 22 <> CInt(Mid(KeyVarAlt, 9, 2)) - 33) Then
                        ValidCopy = False
                        Exit Sub
                    End If

                    MonthVal = Mid(KeyVarAlt, 3, 2)
                    DayVal = Mid(KeyVarAlt, 7, 2)
                    DateVerVar = Mid(KeyVarAlt, 11, 2)
                    DateVar = MyArr(CInt(MonthVal) - 13) & " " & CInt(DayVal) - 13 & ","
                    If Len(CStr(CInt(DateVerVar) - 13)) = 2 Then
                        DateVar = DateVar & "20" & CInt(DateVerVar) - 13
                    Else
                        DateVar = DateVar & "200" & CInt(DateVerVar) - 13
                    End If

                    HostNumVal = DateDiff(DateInterval.Day, CDate(DateVar), Date.Today)

                    If HostNumVal < 0 Then
                        ValidCopy = False
                    Else
                        DateVar = CStr(Date.Today)
                        MonthVal = Trim(CStr(Month(DateVar)))
                        If Len(MonthVal) = 1 Then MonthVal = "0" & MonthVal
                        DayVal = Trim(CStr(Day(DateVar)))
                        If Len(DayVal) = 1 Then DayVal = "0" & DayVal
                        DateVerVar = CStr(Year(DateVar))
                        DateVerVar = Mid(DateVerVar, 3)

                        ' Builds the key in the same layout. For example, on day 5 of month 3 in a
                        ' year ending 25, it gives 27 16 16 18 38 38 999, which is 15 digits and
                        ' passes the check above.
                        NewKey = CInt(CDbl(DayVal) + 22) & CInt(CDbl(MonthVal) + 13) & CInt(CDbl(DayVal) + 11) & CInt(CDbl(DayVal) + 13) & CInt(CDbl(DayVal) + 33) & CInt(CDbl(DateVerVar) + 13) & 999

                        ' Both copies are stored times 13, which matches the division applied when
                        ' they are read.
                        SaveSetting("Dorvitia Stream", "Startup", "SecondKey2", Trim(CStr(CLng(NewKey) * 13)))

                        SaveSetting("VB_Winset", "Setup", "Value4", Trim(CStr(CLng(NewKey) * 13)))

                    End If
                End If


            Else
                ValidCopy = False
                Exit Sub
            End If
        Catch ex As Exception
            ' Any conversion or date error lands here, and the flags keep whatever values they
            ' held at the moment of failure.
            If GenerateLog = True Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Internal 03 - " & Now())
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        End Try

    End Sub


End Module
