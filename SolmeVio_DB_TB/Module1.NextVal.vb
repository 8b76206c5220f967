Imports System.Data.SqlClient
Imports System.IO
Imports Microsoft.Win32

Partial Module Module1

    ''' <summary>
    ''' A quoted field comes back without its quotes and the cut skips the closing quote and
    ''' following comma. An unquoted field ends at the next comma or at the end of the text. For MStr = "ab",12, the
    ''' calls return ab, then 12, leaving MStr empty.
    ''' </summary>
    Function NextVal() As String
        If Left(MStr, 1) = Chr(34) Then
            MStr = Mid(MStr, 2)
            NextVal = Mid(MStr, 1, InStr(MStr, Chr(34)) - 1)
            If Len(MStr) > 2 Then
                MStr = Mid(MStr, InStr(MStr, Chr(34)) + 2)
            End If
        Else
            If InStr(MStr, ",") = 0 Then MStr = MStr & ","
            NextVal = Mid(MStr, 1, InStr(MStr, ",") - 1)
            If Len(MStr) >= 1 Then
                MStr = Mid(MStr, InStr(MStr, ",") + 1)
            End If
        End If
    End Function


    Public Sub Expire_Date()
        ' Index 0 is a placeholder so that month number n maps straight to NameP(n).
        Dim NameP(12) As String
        NameP(0) = "Null"
        NameP(1) = "Jan"
        NameP(2) = "Feb"
        NameP(3) = "Mar"
        NameP(4) = "Apr"
        NameP(5) = "May"
        NameP(6) = "Jun"
        NameP(7) = "Jul"
        NameP(8) = "Aug"
        NameP(9) = "Sep"
        NameP(10) = "Oct"
        NameP(11) = "Nov"
        NameP(12) = "Dec"

        Dim FSeptVal As String
        ' The registry value is used only if the ini file can't be read.
        FSeptVal = GetSetting("VB_Winset", "Setup", "Value3", "")
        Dim UVal As String
        YearRepVar = Year(Now)

        ' A missing or unreadable ini file is swallowed, leaving the registry value in FSeptVal.
        Try
            Dim FNF As String
            FNF = RootDirectory & "\Bin\ResAddress.ini"
            FileOpen(12, FNF, OpenMode.Input, OpenAccess.Default, OpenShare.Default)
            UVal = LineInput(12)
            FileClose(12)
            FSeptVal = Decript(UVal)
        Catch ex As Exception
        End Try
        Try
            UVal = GetSetting("VB_Winset", "Setup", "Value4", "")


            ' A 16-digit stored value is the key times 13, so dividing restores it:
            ' 1300000000012987 / 13 gives 100000000000999. Any other non-empty length is rejected
            ' at once.
            If Len(FSeptVal) = 0 Or Len(FSeptVal) = 16 Then
                If Len(FSeptVal) = 16 Then
                    FSeptVal = CLng(FSeptVal) / 13
                End If
                If Len(UVal) = 16 Then
                    UVal = CLng(UVal) / 13
                End If
            Else
                ValidCopy = False
                Exit Sub
            End If

            Dim CompName As String
            CompName = Environment.MachineName.ToString

            Dim FirstName As String
            Dim SecondName As String
            Dim ThirduName As String
            ' The last three characters of the machine name; an 888 key must carry their character
            ' codes, such as 65 for A.
            FirstName = Mid(CompName, Len(CompName), 1)
            SecondName = Mid(CompName, Len(CompName) - 1, 1)
            ThirduName = Mid(CompName, Len(CompName) - 2, 1)

            Dim MatchFound As Boolean
            Dim mo As String
            Dim dd As String
            Dim yy As String

            MatchFound = False
            ' Only a 15-character key is examined; any other length reaches the final Else and
            ' clears ValidCopy.
            If Len(FSeptVal) = 15 Then
                MatchFound = True
            Else
                MatchFound = False
            End If
            ' Both flags start true and only the checks below clear them.
            ValidCopy = True
            TrialCopy = True

            If MatchFound = True Then
                If Not Mid(FSeptVal, 13) = "999" And Not Mid(FSeptVal, 13) = "888" Then
                    ValidCopy = False
                    Exit Sub
                End If
                If Mid(FSeptVal, 13) = "888" Then
                    ' In an 888 key, digits 1-2, 5-6 and 9-10 hold month, day and year, and digits
                    ' 3-4, 7-8 and 11-12 hold the codes of the last, second-last and third-last
                    ' characters.
                    If Not Mid(FSeptVal, 3, 2) = CStr(Asc(FirstName)) Or Not Mid(FSeptVal, 7, 2) = CStr(Asc(SecondName)) Or Not Mid(FSeptVal, 11, 2) = CStr(Asc(ThirduName)) Then
                        ValidCopy = False
                        Exit Sub
                    End If
                    mo = Mid(FSeptVal, 1, 2)
                    dd = Mid(FSeptVal, 5, 2)
                    yy = Mid(FSeptVal, 9, 2)
                    YearRepVar = CInt(yy) - 13
                    ' Each date field is stored plus 13: mo 15, dd 20 and yy 37 give Feb 7,2024.
                    DateVar = NameP(CInt(mo) - 13) & " " & CInt(dd) - 13 & ","
                    ' A one-digit year gets a 200 prefix, so yy 18 gives 2005.
                    If Len(CStr(CInt(yy) - 13)) = 2 Then
                        DateVar = DateVar & "20" & CInt(yy) - 13
                    Else
                        DateVar = DateVar & "200" & CInt(yy) - 13
                    End If
                    Dim DiffDays As Long
                    ' Days since the start date; a future date clears TrialCopy and more than 30
                    ' days clears ValidCopy.
                    DiffDays = DateDiff(DateInterval.Day, CDate(DateVar), Date.Today)
                    If DiffDays < 0 Then
                        TrialCopy = False
                    End If
                    If DiffDays > 30 Then
                        ValidCopy = False
                    End If
                    If DiffDays < 30 And DiffDays >= 0 Then
                    End If
                End If


                If Mid(FSeptVal, 13) = "999" Then
                    ' In a 999 key, the digits at 1-2, 5-6 and 9-10 must all reduce to one number
                    ' after subtracting 22, 11 and 33. For example, 25, 14 and 36 all give 3.
                    If Not CInt(Mid(FSeptVal, 1, 2)) - 22 = CInt(Mid(FSeptVal, 5, 2)) - 11 Or Not CInt(Mid(FSeptVal, 1, 2)) - 22 = CInt(Mid(FSeptVal, 9, 2)) - 33 Then
                        ValidCopy = False
                        Exit Sub
                    End If
                    mo = Mid(FSeptVal, 3, 2)
                    dd = Mid(FSeptVal, 7, 2)
                    yy = Mid(FSeptVal, 11, 2)
                    DateVar = NameP(CInt(mo) - 13) & " " & CInt(dd) - 13 & ","
                    If Len(CStr(CInt(yy) - 13)) = 2 Then
                        DateVar = DateVar & "20" & CInt(yy) - 13
                    Else
                        DateVar = DateVar & "200" & CInt(yy) - 13
                    End If
                    Dim DiffDays As Long
                    DiffDays = DateDiff(DateInterval.Day, CDate(DateVar), Date.Today)
                    ' A 999 key stays valid from its date through 30 days after it.
                    If DiffDays > 30 Then
                        ValidCopy = False
                    End If
                    If DiffDays >= -1 And DiffDays <= 30 Then
                    End If
                    If DiffDays < 0 Then
                        ValidCopy = False
                    End If
                End If

                Dim FinalVal As String
                ' If the stored Value4 key is not future-dated, a fresh 999 key is built from
                ' today and saved times 13. On 7 Mar 2024, FinalVal is 291618204037999, which
                ' passes the checks above.
                If Mid(UVal, 13) = "999" Then
                    If Not CInt(Mid(UVal, 1, 2)) - 22 = CInt(Mid(UVal, 5, 2)) - 11 Or Not CInt(Mid(UVal, 1, 2)) - 22 = CInt(Mid(UVal, 9, 2)) - 33 Then
                        ValidCopy = False
                        Exit Sub
                    End If
                    mo = Mid(UVal, 3, 2)
                    dd = Mid(UVal, 7, 2)
                    yy = Mid(UVal, 11, 2)
                    DateVar = NameP(CInt(mo) - 13) & " " & CInt(dd) - 13 & ","
                    If Len(CStr(CInt(yy) - 13)) = 2 Then
                        DateVar = DateVar & "20" & CInt(yy) - 13
                    Else
                        DateVar = DateVar & "200" & CInt(yy) - 13
                    End If
                    Dim DiffDays As Long
                    DiffDays = DateDiff(DateInterval.Day, CDate(DateVar), Date.Today)
                    If DiffDays < 0 Then
                        ValidCopy = False
                    Else

                        DateVar = Date.Today
                        mo = Trim(Month(CDate(DateVar)))
                        If Len(mo) = 1 Then
                            mo = "0" & mo
                        End If
                        dd = Trim(Day(CDate(DateVar)))
                        If Len(dd) = 1 Then
                            dd = "0" & dd
                        End If
                        yy = Year(CDate(DateVar))
                        yy = Mid(yy, 3)
                        FinalVal = CInt(dd + 22) & CInt(mo + 13) & CInt(dd + 11) & CInt(dd + 13) & CInt(dd + 33) & CInt(yy + 13) & 999

                        SaveSetting("Dorvitia Stream", "Startup", "SecondKey2", Trim(CStr(CLng(FinalVal) * 13)))
                        SaveSetting("VB_Winset", "Setup", "Value4", Trim(CStr(CLng(FinalVal) * 13)))

                    End If
                    Exit Sub
                End If

            Else
                ValidCopy = False
            End If

        Catch exp As Exception
            ' Failures are written to LogRuntime only when GenerateLog is true; otherwise they are
            ' dropped.
            If GenerateLog Then
                FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
                PrintLine(12, "Internal 03 - " & Now)
                PrintLine(12, exp.Message)
                FileClose(12)
            End If
        End Try

    End Sub

End Module
