' Handles product registration and licence status for the application. On load the form fills the
' address fields from saved settings and runs Expire_Date. Expire_Date reads the stored keys,
' decides between licensed, trial and expired, and creates a fresh trial key when none is usable.
' It also sets the installation paths and builds a product ID from the machine name. The register
' button checks a typed product key against that machine, then stores it in the registry and in a
' file. The registration-file button writes the user's details and product ID to a text file.
Option Strict Off
Option Explicit On
Public Class frmRegister
    ''' <summary>
    ''' ValidCopy and TrialCopy are set only by Expire_Date. DateVar is scratch text that
    ''' Expire_Date uses to build dates for CDate.
    ''' </summary>
    Dim ValidCopy As Boolean, TrialCopy As Boolean, DateVar As String
    ''' <summary>
    ''' Machine-derived number built in form1_Load, shown in txtProdID and printed into the
    ''' registration file.
    ''' </summary>
    Dim ProdID As Double

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' LoadAddress and Expire_Date run before the path globals below are assigned.
        Call LoadAddress()
        Call Expire_Date()
        ' The numeric value is passed to GetFolderPath as a special-folder enumeration value. The
        ' variable is then overwritten with the returned path, and every path below is built from
        ' it.
        Prog_folder = 38
        Prog_folder = Environment.GetFolderPath(Prog_folder)

        RootDirectory = Prog_folder & "\Dorvitia Stream\ZenneNor"
        LogFilePath = RootDirectory & "\Log\ZenneNor.log"
        FS_Settings_XML = RootDirectory & "\SetFiles\Settings_XML.xml"
        XML_ListOfValues = RootDirectory & "\SetFiles\ListOfValues.xml"
        FileSettings = RootDirectory & "\SetFiles\DorvitiaSet.fss"

        Dim strComputerName As String
        Dim String1 As String
        Dim String2 As String
        Dim String3 As String

        strComputerName = System.Environment.MachineName.ToString

        ' Takes the last, second-to-last and third-to-last characters of the machine name. This
        ' assumes the name has at least three characters, because Mid$ raises an error for a start
        ' position below 1.
        String1 = Mid$(strComputerName, Len(strComputerName), 1)
        String2 = Mid$(strComputerName, Len(strComputerName) - 1, 1)
        String3 = Mid$(strComputerName, Len(strComputerName) - 2, 1)

        ' Option Strict Off lets the joined digit string be multiplied as a number. For a name
        ' ending "ABC", the codes are 67, 66 and 65, so "676665676665" × 13 = 8796653796645.
        Me.ProdID = (Asc(String1) & Asc(String2) & Asc(String3) & Asc(String1) & Asc(String2) & Asc(String3)) * 13

        Me.txtProdID.Text = CStr(ProdID)
        ' A client install shows a different caption and disables every registration input and
        ' button.
        If VersionFSI = "FSIClient" Then
            Me.lblIntegration.Text = "Dorvitia Stream Reports - Client"
            Me.lblStatus.Visible = False
            Me.txtStatus.Visible = False
            Me.cmdRegFile.Enabled = False
            Me.lblProdKey.Enabled = False
            Me.txtCode1.Enabled = False
            Me.txtCode2.Enabled = False
            Me.txtCode3.Enabled = False
            Me.txtCode4.Enabled = False
            Me.txtCode5.Enabled = False
            Me.cmdRegister.Enabled = False
        End If
        If VersionFSI = "StdClient" Then
            Me.lblIntegration.Text = "Dorvitia Stream Reports"
        End If
    End Sub

    Private Sub txtCode1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCode1.TextChanged
        ' Moves focus to the next key box once four characters are typed. Each code box also
        ' clears any earlier validation message.
        If Len(txtCode1.Text) = 4 Then
            Me.txtCode2.Focus()
        End If
        Me.lblComment.Text = ""
    End Sub

    Private Sub txtCode2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCode2.TextChanged
        Me.lblComment.Text = ""
        If Len(txtCode2.Text) = 4 Then
            Me.txtCode3.Focus()
        End If
        Me.lblComment.Text = ""
    End Sub

    Private Sub txtCode3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCode3.TextChanged
        Me.lblComment.Text = ""
        If Len(txtCode3.Text) = 4 Then
            Me.txtCode4.Focus()
        End If
        Me.lblComment.Text = ""
    End Sub

    Private Sub txtCode4_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCode4.TextChanged
        Me.lblComment.Text = ""
        If Len(txtCode4.Text) = 4 Then
            Me.txtCode5.Focus()
        End If
    End Sub

    Private Sub txtCode5_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCode5.TextChanged
        Me.lblComment.Text = ""
        ' The last key box holds six characters rather than four before focus jumps to the
        ' Register button.
        If Len(txtCode5.Text) = 6 Then
            Me.cmdRegister.Focus()
        End If
        Me.lblComment.Text = ""
    End Sub

    Private Sub cmdRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRegister.Click
        Try
            Dim INILocation As String, String1 As String, String2 As String, String3 As String, strComputerName As String
            Dim ID_Num As String

            ' This file receives the encoded key after a successful registration. It is opened for
            ' Output, so any earlier contents are replaced.
            INILocation = RootDirectory & "\Bin\ResAddress.ini"


            strComputerName = System.Environment.MachineName.ToString

            ' Recomputes the same three machine-name characters as form1_Load so the key can be
            ' tied to this machine.
            String1 = Mid$(strComputerName, Len(strComputerName), 1)
            String2 = Mid$(strComputerName, Len(strComputerName) - 1, 1)
            String3 = Mid$(strComputerName, Len(strComputerName) - 2, 1)

            If Len(Trim(txtUser.Text)) = 0 Then
                Me.lblComment.Text = "Name field can not be blank"
                Me.txtUser.Focus()
                Exit Sub
            End If
            If Len(Trim(txtOrg.Text)) = 0 Then
                Me.lblComment.Text = "Company field can not be blank"
                Me.txtOrg.Focus()
                Exit Sub
            End If
            ' Each of the first four boxes must hold exactly four numeric characters, and the
            ' fifth must hold six. The fifth box is checked only for shape and is not used
            ' afterwards.
            If Not Len(Trim(txtCode1.Text)) = 4 Or Not IsNumeric(Trim(txtCode1.Text)) Or _
            Not Len(Trim(txtCode2.Text)) = 4 Or Not IsNumeric(Trim(txtCode2.Text)) Or _
            Not Len(Trim(txtCode3.Text)) = 4 Or Not IsNumeric(Trim(txtCode3.Text)) Or _
            Not Len(Trim(txtCode4.Text)) = 4 Or Not IsNumeric(Trim(txtCode4.Text)) Or _
            Not Len(Trim(txtCode5.Text)) = 6 Or Not IsNumeric(Trim(txtCode5.Text)) Then
                Me.lblComment.Text = "Product Key is not valid"
                Me.txtCode1.Focus()
                Exit Sub
            End If
            ' Joins the first four boxes into 16 digits. The quotient after dividing by 12 is kept
            ' as text, so character positions can be read from it.
            ID_Num = Trim$(txtCode1.Text) & Trim$(txtCode2.Text) & Trim$(txtCode3.Text) & Trim$(txtCode4.Text)
            ID_Num = CLng(ID_Num) / 12

            ' Digits 3–4, 7–8 and 11–12 of the quotient must equal the character codes of the
            ' machine name's last three characters. For a name ending "ABC", the quotient must
            ' look like "..67..66..65...". These comparisons only work when each character code
            ' has two digits.
            If Not Mid$(ID_Num, 3, 2) = CStr(Asc(String1)) Or _
            Not Mid$(ID_Num, 7, 2) = CStr(Asc(String2)) Or _
            Not Mid$(ID_Num, 11, 2) = CStr(Asc(String3)) Then
                Me.lblComment.Text = "Product Registration is not valid."
                Exit Sub
            End If
            ' The value is stored multiplied by 13. Expire_Date divides by 13 to get the quotient
            ' back. All four registry values receive the same number.
            SaveSetting("Dorvitia Stream", "Startup", "EnterKey2", Trim(CLng(ID_Num) * 13))
            SaveSetting("Dorvitia Stream", "Startup", "SecondKey2", Trim(CLng(ID_Num) * 13))
            SaveSetting("VB_Winset", "Setup", "Value3", Trim(CLng(ID_Num) * 13))
            SaveSetting("VB_Winset", "Setup", "Value4", Trim(CLng(ID_Num) * 13))
            SaveFSISetting("User", txtUser.Text)
            SaveFSISetting("Organization", txtOrg.Text)
            ' Only a quotient whose digits from position 13 onward are "888" is recorded as a
            ' server licence and shown as registered here. Other suffixes are still saved.
            If Mid(Trim(ID_Num), 13) = "888" Then
                SaveFSISetting("Licenses", "Server License")
                txtStatus.Text = "REGISTERED"
                Me.lblStatusTxt.Text = "The registration code has been accepted"
            End If

            FileOpen(12, INILocation, OpenMode.Output)
            ' File number 12 must not be in use elsewhere at this point. The number is written
            ' through Encript before going to the file.
            PrintLine(12, Encript(Trim(CLng(ID_Num) * 13)))
            FileClose(12)

            ' The address fields are saved only after the key has passed validation. Any earlier
            ' Exit Sub leaves them unsaved.
            SaveFSISetting("User", txtUser.Text)
            SaveFSISetting("Organization", txtOrg.Text)
            SaveFSISetting("Address1", txtAddr1.Text)
            SaveFSISetting("Address2", txtAddr2.Text)
            SaveFSISetting("City", txtCity.Text)
            SaveFSISetting("State", txtState.Text)
            SaveFSISetting("PostCode", txtPostCode.Text)
            SaveFSISetting("Country", txtCountry.Text)
            SaveFSISetting("Phone", txtPhone.Text)
            SaveFSISetting("Fax", txtFax.Text)
            SaveFSISetting("Email", txtEmail.Text)
        Catch ex As Exception
            ' Any failure, including a non-numeric key that slips past IsNumeric into CLng or a
            ' file error, is shown as the full exception text.
            MessageBox.Show(ex.ToString)
        End Try
    End Sub

    Private Sub txtUser_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUser.TextChanged
        Me.lblComment.Text = ""
    End Sub

    Private Sub txtOrg_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOrg.TextChanged
        Me.lblComment.Text = ""
    End Sub
    ''' <summary>
    ''' Key1 is the main key, and its last three digits select the path: "888" for a licence, "999"
    ''' for a trial. Key2 is a second trial-format key that records the date of the last run. Every
    ''' path sets txtStatus and, where needed, clears ValidCopy and TrialCopy.
    ''' </summary>
    Sub Expire_Date()
        Dim Date1 As String, Date2 As String, LinYear As String, LicDate As Long
        Dim MaxMonth() As String = {"Null", "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec"}
        Dim Key1 As String, Key2 As String

        Dim mYear As String, mDay As String

        Dim strComputerName As String, String1 As String, String2 As String, String3 As String
        Try
            Key1 = GetSetting("VB_Winset", "Setup", "Value3", "")
            Key2 = GetSetting("VB_Winset", "Setup", "Value4", "")

            ' A client with a server product ID takes both keys from the server values instead of
            ' the local registry.
            If VersionFSI = "FSIClient" And Not SvrProductID = "" Then
                Key1 = SvrRegCodeMain
                Key2 = SvrRegCodeSec
            End If

            ' A stored key is either empty or 16 digits (the registered value × 13). Any other
            ' length is rejected at once. Dividing by 13 turns the string into the quotient form
            ' that the position checks expect.
            If Len(Key1) = 0 Or Len(Key1) = 16 Then
                If Len(Key1) = 16 Then
                    Key1 = CLng(Key1) / 13
                End If
                If Len(Key2) = 16 Then
                    Key2 = CLng(Key2) / 13
                End If
            Else
                Me.txtStatus.Text = "PLEASE REGISTER FSI"
                ValidCopy = False
                Exit Sub
            End If
            '---Extract a date and Letters
            If VersionFSI = "FSIClient" And Not SvrProductID = "" Then
                ' Dividing the server product ID by 13 reverses the product ID formula. Digit
                ' pairs 1–2, 3–4 and 5–6 are character codes, and Chr turns them back into the
                ' three characters. For 8796653796645 this gives "C", "B" and "A".
                Date1 = SvrProductID / 13
                String1 = Chr(Mid$(Date1, 1, 2))
                String2 = Chr(Mid$(Date1, 3, 2))
                String3 = Chr(Mid$(Date1, 5, 2))
            Else
                strComputerName = System.Environment.MachineName.ToString
                String1 = Mid$(strComputerName, Len(strComputerName), 1)
                String2 = Mid$(strComputerName, Len(strComputerName) - 1, 1)
                String3 = Mid$(strComputerName, Len(strComputerName) - 2, 1)
            End If
            '-----------------------------------------------------------------
            Dim Validate_Key As Boolean
            Validate_Key = False
            ' Only a 15-character quotient is examined. An empty key, or one whose quotient has
            ' another length, goes to the final Else, which writes a brand-new trial key.
            If Len(Key1) = 15 Then
                Validate_Key = True
            Else : Validate_Key = False
            End If

            ValidCopy = True
            TrialCopy = True
            If Validate_Key = True Then
                ' A suffix other than "999" or "888" ends validation with a registration prompt.
                If Not Mid$(Key1, 13) = "999" And Not Mid$(Key1, 13) = "888" Then
                    ValidCopy = False
                    Me.txtStatus.Text = "PLEASE REGISTER FSI"
                    Exit Sub
                End If


                If Mid$(Key1, 13) = "999" Then 'Trial Version
                    Me.txtStatus.Text = "TRIAL VERSION"
                End If
                '---License 888---------------------------------------
                If Mid$(Key1, 13) = "888" Then
                    ' A licence key must carry this machine's character codes at the same
                    ' positions that cmdRegister_Click checks.
                    If Not Mid$(Key1, 3, 2) = CStr(Asc(String1)) Or _
                    Not Mid$(Key1, 7, 2) = CStr(Asc(String2)) Or _
                    Not Mid$(Key1, 11, 2) = CStr(Asc(String3)) Then
                        ValidCopy = False
                        Me.txtStatus.Text = "PLEASE REGISTER FSI"
                        Exit Sub
                    End If

                    ' In a licence key, pairs 1–2, 5–6 and 9–10 hold the month, day and two-digit
                    ' year, each plus 13. For example, "25" gives MaxMonth(12) = "Dec" and "18"
                    ' gives day 5. MaxMonth index 0 is a placeholder, so month 1 maps to "Jan".
                    LinYear = Mid$(Key1, 1, 2)
                    Date1 = Mid$(Key1, 5, 2)
                    mDay = Mid$(Key1, 9, 2)
                    DateVar = MaxMonth(CInt(LinYear) - 13) & " " & CStr(CInt(Date1) - 13) & ","
                    ' A year value of two digits after subtracting 13 gets "20" in front of it. A
                    ' single digit gets "200" so that the year still has four digits.
                    If Len(CStr(CInt(mDay) - 13)) = 2 Then
                        DateVar = DateVar & "20" & CStr(CInt(mDay) - 13)
                    Else : DateVar = DateVar & "200" & CStr(CInt(mDay) - 13)
                    End If
                    ' LicDate is the number of days from the key date to today, and it is negative
                    ' when the key date is in the future.
                    LicDate = DateDiff(DateInterval.Day, CDate(DateVar), CDate(Date.Today))
                    ' A future date means full registration. More than 30 days past means expired.
                    ' 0 to 29 days shows a countdown of 30 − LicDate. Exactly 30 matches none of
                    ' these tests, so the earlier status stays.
                    If LicDate < 0 Then
                        TrialCopy = False
                        Me.txtStatus.Text = "REGISTERED"
                    End If
                    If LicDate > 30 Then
                        ValidCopy = False
                        Me.txtStatus.Text = "FSI REGISTRATION - EXPIRED"
                        Me.lblStatusTxt.Text = ""
                    End If
                    If LicDate < 30 And LicDate >= 0 Then
                        Me.txtStatus.Text = "REGISTERED"
                        Me.lblStatusTxt.Text = "THE FSI REGISTRATION EXPIRES IN:  " & CStr(30 - LicDate) & _
                                               "  DAYS"
                    End If
                End If
                '---Trial License-----------------------------------------
                If Mid$(Key1, 13) = "999" Then
                    ' In a trial key, pairs 1–2, 5–6 and 9–10 must agree once 22, 11 and 33 are
                    ' taken away from them. For example, "27", "16" and "38" all give 5.
                    If Not (CInt(Mid$(Key1, 1, 2)) - 22 = CInt(Mid$(Key1, 5, 2)) - 11) Or _
                    Not (CInt(Mid$(Key1, 1, 2)) - 22 = CInt(Mid$(Key1, 9, 2)) - 33) Then
                        ValidCopy = False
                        Me.txtStatus.Text = "PLEASE REGISTER FSI"
                        Exit Sub
                    End If


                    ' In a trial key the date sits in the other pairs: 3–4 is the month, 7–8 the
                    ' day and 11–12 the year, each plus 13.
                    LinYear = Mid$(Key1, 3, 2)
                    Date1 = Mid$(Key1, 7, 2)
                    mDay = Mid$(Key1, 11, 2)
                    DateVar = MaxMonth(CInt(LinYear) - 13) & " " & CStr(CInt(Date1) - 13) & ","
                    If Len(CStr(CInt(mDay) - 13)) = 2 Then
                        DateVar = DateVar & "20" & CStr(CInt(mDay) - 13)
                    Else : DateVar = DateVar & "200" & CStr(CInt(mDay) - 13)
                    End If
                    LicDate = DateDiff(DateInterval.Day, CDate(DateVar), CDate(Date.Today))
                    If LicDate > 30 Then
                        Me.txtStatus.Text = "TRIAL VERSION - EXPIRED"
                        Me.lblStatusTxt.Text = "Trial version expired. Please register ZenneNor"
                        ValidCopy = False
                    End If
                    ' A trial is valid from day 0 to day 30 inclusive and shows 31 − LicDate days
                    ' remaining. A date in the future or more than 30 days old is treated as
                    ' expired.
                    If LicDate >= 0 And LicDate <= 30 Then
                        Me.txtStatus.Text = "TRIAL VERSION"
                        Me.lblStatusTxt.Text = "THE TRIAL VERSION EXPIRES IN:  " & CStr(31 - LicDate) & _
                                               "  DAYS"
                    End If
                    If LicDate < 0 Then
                        ValidCopy = False
                        Me.txtStatus.Text = "TRIAL VERSION - EXPIRED"
                    End If
                End If
                '--------------------------------------------------------------------
                If Mid$(Key2, 13) = "999" Then
                    If Not (CInt(Mid$(Key2, 1, 2)) - 22 = CInt(Mid$(Key2, 5, 2)) - 11) Or _
                    Not (CInt(Mid$(Key2, 1, 2)) - 22 = CInt(Mid$(Key2, 9, 2)) - 33) Then
                        ValidCopy = False
                        Me.txtStatus.Text = "PLEASE REGISTER FSI"
                        Exit Sub
                    End If


                    LinYear = Mid$(Key2, 3, 2)
                    Date1 = Mid$(Key2, 7, 2)
                    mDay = Mid$(Key2, 11, 2)
                    DateVar = MaxMonth(CInt(LinYear) - 13) & " " & CStr(CInt(Date1) - 13) & ","
                    If Len(CStr(CInt(mDay) - 13)) = 2 Then
                        DateVar = DateVar & "20" & CStr(CInt(mDay) - 13)
                    Else : DateVar = DateVar & "200" & CStr(CInt(mDay) - 13)
                    End If

                    LicDate = DateDiff(DateInterval.Day, CDate(DateVar), CDate(Date.Today))

                    If LicDate < 0 Then
                        Me.txtStatus.Text = "PLEASE REGISTER FSI"
                        Me.lblStatusTxt.Text = ""
                        ValidCopy = False

                    Else
                        '22 13 11 13 33 13 999
                        DateVar = Date.Today
                        Date1 = Trim(Month(DateVar))
                        If Len(Date1) = 1 Then Date1 = "0" & Date1
                        Date2 = Trim(Microsoft.VisualBasic.Day(DateVar))
                        If Len(Date2) = 1 Then Date2 = "0" & Date2
                        mYear = Year(DateVar)
                        mYear = Mid(mYear, 3)
                        ' Builds a trial-format key from today. Because the day, month and year
                        ' are padded and then offset, every pair has two digits, so the key is
                        ' always 15 characters before the "999" suffix. For month 3, day 5, the
                        ' first five pairs are "27", "16", "16", "18" and "38".
                        Key2 = CStr(CInt(Date2 + 22)) & CStr(CInt(Date1 + 13)) & _
                        CStr(CInt(Date2 + 11)) & CStr(CInt(Date2 + 13)) & CStr(CInt(Date2 + 33)) & _
                        CStr(CInt(mYear + 13)) & CStr(999)
                        ' Only the second-key values are refreshed here. The main key stays as it
                        ' was.
                        SaveSetting("Dorvitia Stream", "Startup", "SecondKey2", _
                        Trim(CLng(Key2) * 13))
                        SaveSetting("VB_Winset", "Setup", "Value4", Trim(CLng(Key2) * 13))
                    End If
                    ' Returning here skips the Else branch. Without it, a valid trial would fall
                    ' through to writing a fresh trial key.
                    Exit Sub
                End If
            Else
                ' Reached when there is no usable main key. A new trial key dated today is written
                ' to all four registry values, and the default decimal, date and leading-zero
                ' settings are saved.
                DateVar = Date.Today
                Date1 = Trim(Month(DateVar))
                If Len(Date1) = 1 Then Date1 = "0" & Date1
                Date2 = Trim(Microsoft.VisualBasic.Day(DateVar))
                If Len(Date2) = 1 Then Date2 = "0" & Date2
                mYear = Year(DateVar)
                mYear = Mid(mYear, 3)
                Key1 = CStr(CInt(Date2 + 22)) & CStr(CInt(Date1 + 13)) & _
                CStr(CInt(Date2 + 11)) & CStr(CInt(Date2 + 13)) & CStr(CInt(Date2 + 33)) & _
                   CStr(CInt(mYear + 13)) & CStr(999)


                SaveSetting("Dorvitia Stream", "Startup", "EnterKey2", Trim(CLng(Key1) * 13))
                SaveSetting("Dorvitia Stream", "Startup", "SecondKey2", Trim(CLng(Key1) * 13))
                SaveSetting("VB_Winset", "Setup", "Value3", Trim(CLng(Key1) * 13))
                SaveSetting("VB_Winset", "Setup", "Value4", Trim(CLng(Key1) * 13))

                SaveFSISetting("DecimalSep", ".")
                SaveFSISetting("DateSep", "/")
                SaveFSISetting("LeadingZeroes", "yes")
                Me.txtStatus.Text = "TRIAL VERSION"
            End If
        Catch ex As Exception
            ' Parse failures, such as a non-numeric stored key reaching CLng or CInt, or an
            ' out-of-range MaxMonth index, end here with the full exception shown.
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub LoadAddress()
        Dim strTemp As String

        ' The Windows user name is the default and is replaced only when a saved name exists. For
        ' every field, an empty saved value leaves the control unchanged.
        Me.txtUser.Text = System.Environment.UserName
        strTemp = GetFSISetting("User")
        If strTemp <> "" Then Me.txtUser.Text = strTemp

        strTemp = GetFSISetting("Organization")
        If strTemp <> "" Then Me.txtOrg.Text = strTemp

        strTemp = GetFSISetting("Address1")
        If strTemp <> "" Then Me.txtAddr1.Text = strTemp

        strTemp = GetFSISetting("Address2")
        If strTemp <> "" Then Me.txtAddr2.Text = strTemp

        strTemp = GetFSISetting("City")
        If strTemp <> "" Then Me.txtCity.Text = strTemp

        strTemp = GetFSISetting("State")
        If strTemp <> "" Then Me.txtState.Text = strTemp

        strTemp = GetFSISetting("PostCode")
        If strTemp <> "" Then Me.txtPostCode.Text = strTemp

        strTemp = GetFSISetting("Country")
        If strTemp <> "" Then Me.txtCountry.Text = strTemp

        strTemp = GetFSISetting("Phone")
        If strTemp <> "" Then Me.txtPhone.Text = strTemp

        strTemp = GetFSISetting("Fax")
        If strTemp <> "" Then Me.txtFax.Text = strTemp

        strTemp = GetFSISetting("Email")
        If strTemp <> "" Then Me.txtEmail.Text = strTemp
    End Sub

    Private Sub cmdRegFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRegFile.Click
        Try
            Dim INILocation As String

            If Len(Trim(txtUser.Text)) = 0 Then
                Me.lblComment.Text = "Name field can not be blank"
                Me.txtUser.Focus()
                Exit Sub
            End If
            If Len(Trim(txtOrg.Text)) = 0 Then
                Me.lblComment.Text = "Company field can not be blank"
                Me.txtOrg.Focus()
                Exit Sub
            End If

            ' Saves the entered details before the file is written, so they are kept even if the
            ' file write fails.
            SaveFSISetting("User", txtUser.Text)
            SaveFSISetting("Organization", txtOrg.Text)
            SaveFSISetting("Address1", txtAddr1.Text)
            SaveFSISetting("Address2", txtAddr2.Text)
            SaveFSISetting("City", txtCity.Text)
            SaveFSISetting("State", txtState.Text)
            SaveFSISetting("PostCode", txtPostCode.Text)
            SaveFSISetting("Country", txtCountry.Text)
            SaveFSISetting("Phone", txtPhone.Text)
            SaveFSISetting("Fax", txtFax.Text)
            SaveFSISetting("Email", txtEmail.Text)

            Me.lblRegFile.Text = "Please send following file by email at register@vendor.example"
            ' The registration file is opened for Output on file number 10, so each click replaces
            ' the previous file.
            INILocation = RootDirectory & "\SetFiles\Register_FS_Integration.txt"
            Me.lblRegFilePath.Text = INILocation

            FileOpen(10, INILocation, OpenMode.Output)
            PrintLine(10, "Dorvitia Stream Software Inc.")
            PrintLine(10, "100 Sample Street")
            PrintLine(10, "Sampletown, ST, A0A 0A0")
            PrintLine(10, "Canada")
            PrintLine(10, "Tel: 1 555 010 0100")
            PrintLine(10, "Fax: 1 555 010 0199")
            PrintLine(10, "Email: register@vendor.example")
            PrintLine(10, "")
            PrintLine(10, "")

            ' The product heading depends on VersionFSI, using one title for the "Server" value
            ' and another for all other values.
            If VersionFSI = "Server" Then
                PrintLine(10, "          ZENNENOR")
            Else
                PrintLine(10, "          DORVITIA STREAM REPORTS")
            End If

            PrintLine(10, "             REGISTRATION FILE")
            PrintLine(10, "")
            PrintLine(10, "")

            ' Prints the machine-derived product ID that form1_Load computed.
            PrintLine(10, "  Product ID:      " & ProdID)
            PrintLine(10, "  Version:         C20")
            PrintLine(10, "")
            PrintLine(10, "  Name:            " & txtUser.Text)
            PrintLine(10, "  Company:         " & txtOrg.Text)
            PrintLine(10, "  Street Address1: " & txtAddr1.Text)
            PrintLine(10, "  Street Address2: " & txtAddr2.Text)
            PrintLine(10, "  City:            " & txtCity.Text)
            PrintLine(10, "  State:           " & txtState.Text)
            PrintLine(10, "  Post code        " & txtPostCode.Text)
            PrintLine(10, "  Country:         " & txtCountry.Text)
            PrintLine(10, "  Phone:           " & txtPhone.Text)
            PrintLine(10, "  Fax:             " & txtFax.Text)
            PrintLine(10, "  Email:           " & txtEmail.Text)
            PrintLine(10, "")
            PrintLine(10, "")

            PrintLine(10, "Please send this file by email at: register@vendor.example")
            PrintLine(10, "or by fax at: 1 555 010 0199")

            FileClose(10)

        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub


End Class
