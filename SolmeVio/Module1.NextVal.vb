Partial Module Module1

    ''' <summary>
    ''' For a quoted field it drops the opening quote, returns text up to the next quote, then skips
    ''' the quote and its comma; e.g. MStr = "ab",cd, gives ab, then cd, leaving MStr empty. A field
    ''' with no following comma or closing quote makes InStr return 0, so Mid gets length -1 and
    ''' throws.
    ''' </summary>
    Public Function NextVal() As String
        If Left(MStr, 1) = Chr(34) Then
            MStr = Mid(MStr, 2)
            NextVal = Mid(MStr, 1, InStr(MStr, Chr(34)) - 1)
            If Len(MStr) > 2 Then MStr = Mid(MStr, InStr(MStr, Chr(34)) + 2)
        Else
            NextVal = Mid(MStr, 1, InStr(MStr, ",") - 1)
            If Len(MStr) >= 1 Then MStr = Mid(MStr, InStr(MStr, ",") + 1)
        End If
    End Function
    Public Sub Expire_Date()
        Dim DexpireDate As Long
        Dim hname1 As String
        Dim hname2 As String
        Dim hname3 As String
        Dim daystr As String
        Dim monthstr As String
        Dim yearstr As String
        Dim LicenseCheck As Boolean
        Dim MonthLookup() As String = New String() {"Null", "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec"}
        Dim ExpireCheck As String
        Dim strLine As String
        Dim FinCheckString As String
        Dim AddrString As String
        Dim SecondKeyFromRegistry As String
        Dim FinCheckStringLoad As String
        ' The registry value is only a fallback: a successful read and Decript of the file's first
        ' line replaces it, and any file error is silently ignored.
        FinCheckString = GetSetting("VB_Winset", "Setup", "Value3", "")
        YearRepVar = Year(Now)
        Try
            AddrString = RootDirectory & "\Bin\ResAddress.ini"
            FileOpen(12, AddrString, OpenMode.Input)
            strLine = LineInput(12)
            FileClose(12)
            FinCheckString = Decript(strLine)
        Catch ex As Exception

        End Try

        Try
            FinCheckStringLoad = GetSetting("VB_Winset", "Setup", "Value4", "")
            ' Stored keys are 16-digit numbers divided by 13; only the exact quotient, 15
            ' characters long, passes the later check at LicenseCheck. An empty key is let through
            ' here but ends with ValidCopy False below. Value4 is divided only when it is 16
            ' characters long.
            If Len(FinCheckString) = 0 Or Len(FinCheckString) = 16 Then
                If Len(FinCheckString) = 16 Then FinCheckString = CStr(CDbl(CLng(FinCheckString) / 13))
                If Len(FinCheckStringLoad) = 16 Then FinCheckStringLoad = CStr(CDbl(CLng(FinCheckStringLoad) / 13))
            Else
                ValidCopy = False
                Exit Sub
            End If

            ExpireCheck = System.Environment.MachineName.ToString()
            ' These are the last, second-last and third-last characters of the machine name, used
            ' by the trial check.
            hname1 = Mid(ExpireCheck, Len(ExpireCheck), 1)
            hname2 = Mid(ExpireCheck, Len(ExpireCheck) - 1, 1)
            hname3 = Mid(ExpireCheck, Len(ExpireCheck) - 2, 1)
            LicenseCheck = False
            If Len(FinCheckString) = 15 Then
                LicenseCheck = True
            Else
                LicenseCheck = False
            End If

            ' Start from valid and trial; each check below can only clear these flags.
            ValidCopy = True
            TrialCopy = True
            If LicenseCheck = True Then

                ' Characters 13 to 15 pick the key type: 888 trial or 999 permanent.
                If Mid(FinCheckString, 13) <> "999" And Mid(FinCheckString, 13) <> "888" Then
                    ValidCopy = False
                    Exit Sub
                End If

                If Mid(FinCheckString, 13) = "888" Then 'SetUp Trial License
                    ' A trial key is tied to this machine: pairs 3-4, 7-8 and 11-12 must equal the
                    ' character codes of the name's last three characters, e.g. a name ending PC1
                    ' needs 49, 67 and 80.
                    If Mid(FinCheckString, 3, 2) <> CStr(Asc(hname1)) Or Mid(FinCheckString, 7, 2) <> CStr(Asc(hname2)) Or Mid(FinCheckString, 11, 2) <> CStr(Asc(hname3)) Then
                        ValidCopy = False
                        Exit Sub
                    End If
                    ' Pairs 1-2, 5-6 and 9-10 hold month, day and year, each plus 13.
                    monthstr = Mid(FinCheckString, 1, 2)
                    daystr = Mid(FinCheckString, 5, 2)
                    yearstr = Mid(FinCheckString, 9, 2)
                    ' YearRepVar becomes the decoded two-digit value, e.g. 7, not a four-digit
                    ' year.
                    YearRepVar = CInt(yearstr) - 13
                    ' For example monthstr 16 gives MonthLookup(3) Mar and daystr 18 gives 5, so
                    ' the text reads Mar 5, before the year.
                    DateVar = MonthLookup(CInt(monthstr) - 13) & " " & (CInt(daystr) - 13) & ","
                    ' A one-digit year such as 7 is written as 2007; a two-digit one such as 22 as
                    ' 2022.
                    If Len(CStr(CInt(yearstr) - 13)) = 2 Then
                        DateVar = DateVar & "20" & CInt(yearstr) - 13
                    Else
                        DateVar = DateVar & "200" & CInt(yearstr) - 13
                    End If
                    ' Days from the key date to today; a negative value means the key date lies
                    ' ahead.
                    DexpireDate = DateDiff(DateInterval.Day, CDate(DateVar), System.DateTime.Today)

                    ' A key dated in the future stays valid but is not counted as a trial; more
                    ' than 30 days past expires it.
                    If DexpireDate < 0 Then TrialCopy = False
                    If DexpireDate > 30 Then ValidCopy = False

                End If

                If Mid(FinCheckString, 13) = "999" Then 'Permanent License
                    ' The checksum: pairs 1-2 minus 22, 5-6 minus 11 and 9-10 minus 33 must all be
                    ' equal; the date then comes from pairs 3-4, 7-8 and 11-12.
                    If ((CInt(Mid(FinCheckString, 1, 2)) - 22) <> (CInt(Mid(FinCheckString, 5, 2)) - 11)) Or ((CInt(Mid(FinCheckString, 1, 2)) - 22) <> (CInt(Mid(FinCheckString, 9, 2)) - 33)) Then
                        ValidCopy = False
                        Exit Sub
                    End If
                    monthstr = Mid(FinCheckString, 3, 2)
                    daystr = Mid(FinCheckString, 7, 2)
                    yearstr = Mid(FinCheckString, 11, 2)
                    DateVar = MonthLookup(CInt(monthstr) - 13) & " " & (CInt(daystr) - 13) & ","
                    If Len(CStr(CInt(yearstr) - 13)) = 2 Then
                        DateVar = DateVar & "20" & CInt(yearstr) - 13
                    Else
                        DateVar = DateVar & "200" & CInt(yearstr) - 13
                    End If
                    DexpireDate = DateDiff(DateInterval.Day, CDate(DateVar), System.DateTime.Today)

                    ' A permanent key only passes within 0 to 30 days of its date; this does not
                    ' exit, so the Value4 refresh below still runs.
                    If DexpireDate > 30 Then ValidCopy = False
                    If DexpireDate < 0 Then ValidCopy = False
                End If

                ' A valid, non-future Value4 key is reissued with today's date; this branch only
                ' clears ValidCopy, never sets it.
                If Mid(FinCheckStringLoad, 13) = "999" Then 'Reset License and Mark As Valid
                    If ((CInt(Mid(FinCheckStringLoad, 1, 2)) - 22) <> (CInt(Mid(FinCheckStringLoad, 5, 2)) - 11)) Or ((CInt(Mid(FinCheckStringLoad, 1, 2)) - 22) <> (CInt(Mid(FinCheckStringLoad, 9, 2)) - 33)) Then
                        ValidCopy = False
                        Exit Sub
                    End If
                    monthstr = Mid(FinCheckStringLoad, 3, 2)
                    daystr = Mid(FinCheckStringLoad, 7, 2)
                    yearstr = Mid(FinCheckStringLoad, 11, 2)
                    DateVar = MonthLookup(CInt(monthstr) - 13) & " " & (CInt(daystr) - 13) & ","
                    If Len(CStr(CInt(yearstr) - 13)) = 2 Then
                        DateVar = DateVar & "20" & CInt(yearstr) - 13
                    Else
                        DateVar = DateVar & "200" & CInt(yearstr) - 13
                    End If
                    DexpireDate = DateDiff(DateInterval.Day, CDate(DateVar), System.DateTime.Today)

                    If DexpireDate < 0 Then
                        ValidCopy = False
                    Else
                        DateVar = CStr(System.DateTime.Today)
                        monthstr = Trim(CStr(Month(CDate(DateVar))))
                        If Len(monthstr) = 1 Then monthstr = "0" & monthstr
                        daystr = Trim(CStr(Day(CDate(DateVar))))
                        If Len(daystr) = 1 Then daystr = "0" & daystr
                        yearstr = CStr(Year(CDate(DateVar)))
                        yearstr = Mid(yearstr, 3)
                        ' Built in the same layout the permanent check reads: day+22, month+13,
                        ' day+11, day+13, day+33, two-digit year+13, then 999.
                        SecondKeyFromRegistry = CStr(CInt(CDbl(daystr) + 22)) & CStr(CInt(CDbl(monthstr) + 13)) & CStr(CInt(CDbl(daystr) + 11)) & CStr(CInt(CDbl(daystr) + 13)) & CStr(CInt(CDbl(daystr) + 33)) & CStr(CInt(CDbl(yearstr) + 13)) & CStr(999)
                        ' Times 13, a key starting 23 to 53 always gives 16 digits, matching the
                        ' length test above.
                        SaveSetting("DorvaDex", "Startup", "SecondKey2", Trim(CStr(CLng(SecondKeyFromRegistry) * 13)))
                        SaveSetting("VB_Winset", "Setup", "Value4", Trim(CStr(CLng(SecondKeyFromRegistry) * 13)))
                    End If
                End If
            Else
                ValidCopy = False
            End If
        Catch ex As Exception
            ' Any conversion or lookup failure in the checks ends here and is only logged;
            ' ValidCopy keeps whatever value it had when the error occurred.
            If GenerateLog = True Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Internal 03 - " & Now)
                PrintLine(12, ex.Message)
                FileClose(12)
            End If
        End Try
    End Sub
End Module
