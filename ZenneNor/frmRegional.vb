Option Strict On
Option Explicit On 

Imports System.Xml.XPath
''' <summary>
''' Loads each option from the settings store into its text box on open and writes them back one key
''' at a time on Save; the controls and their default texts come from the designer half of this
''' partial class.
''' </summary>
Public Class frmRegional
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks each field on its own and stores only values that pass, so one rejected field never
    ''' blocks the others, except the shared folder check, which can end the method early.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

        Dim dSave As System.Data.DataSet
        Dim dtbDB As System.Data.DataTable
        Dim fsiDB As String
        Dim dRowSave As System.Data.DataRow		'adds rows to a new dataset


        Try


            ' Only a single "." or "," is stored. For example "," is saved, while "..", "" or ";"
            ' only shows a message and the old setting stays in the store.
            If Len(Me.txtDecimal.Text) = 1 And (Me.txtDecimal.Text = "." Or Me.txtDecimal.Text = ",") Then
                SaveFSISetting("DecimalSep", Me.txtDecimal.Text)

            Else
                MsgBox("Decimal Separator value not accepted")

            End If

            ' Only "/", ":", "." or "_" is accepted. A comma is rejected here even though the load
            ' routine puts "," into this box as its starting text.
            If Len(Me.txtDate.Text) = 1 And (Me.txtDate.Text = "/" Or Me.txtDate.Text = ":" Or Me.txtDate.Text = "." Or Me.txtDate.Text = "_") Then
                SaveFSISetting("DateSep", Me.txtDate.Text)

            Else
                MsgBox("Date Separator value not accepted")

            End If

            ' The test runs on the untrimmed text, so a box holding only spaces passes and an
            ' empty string is stored after Trim.
            If Me.txtCsvSep.Text <> "" Then
                SaveFSISetting("CsvSep", Trim(Me.txtCsvSep.Text))

            End If

            ' The comparison is exact and case-sensitive, so "Yes" or "YES" is skipped without any
            ' message and the stored value is left unchanged; the same rule applies to the other
            ' yes/no fields.
            If Me.txtDTD.Text = "yes" Or Me.txtDTD.Text = "no" Then
                SaveFSISetting("CreateDTD", Me.txtDTD.Text)

            End If

            If Me.txtCSV.Text = "yes" Or Me.txtCSV.Text = "no" Then
                SaveFSISetting("LeadingZeroes", Me.txtCSV.Text)

            End If

            If Me.txtXSLTPath.Text <> "" Then
                ' Mid with start Len and length 1 reads the last character. Only one trailing
                ' backslash is removed, so "C:\X\\" becomes "C:\X\". The text box is updated too,
                ' so the row built further down sees the trimmed path.
                If Mid(Me.txtXSLTPath.Text, Len(Me.txtXSLTPath.Text), 1) = "\" Then
                    Me.txtXSLTPath.Text = Mid(Me.txtXSLTPath.Text, 1, CInt(Len(Me.txtXSLTPath.Text)) - 1)

                End If
                SaveFSISetting("XSLT_Path", Me.txtXSLTPath.Text)
            End If


            If Me.txtCreateLog.Text = "yes" Or Me.txtCreateLog.Text = "no" Then
                SaveFSISetting("GenerateLog", Me.txtCreateLog.Text)

            End If


            ' An empty folder box skips both the check and the save; any other value must name a
            ' directory that exists now.
            If Me.txtCrystal.Text <> "" Then
                Dim dirInfo As New System.IO.DirectoryInfo("ffff")
                dirInfo = New System.IO.DirectoryInfo(Me.txtCrystal.Text)
                If dirInfo.Exists Then

                    If Mid(Me.txtCrystal.Text, Len(Me.txtCrystal.Text), 1) = "\" Then
                        Me.txtCrystal.Text = Mid(Me.txtCrystal.Text, 1, CInt(Len(Me.txtCrystal.Text)) - 1)

                    End If
                    SaveFSISetting("Crystal_Folder", Me.txtCrystal.Text)

                Else
                    MsgBox("Crystal Reports Folder does not exist")
                    ' Leaving here means Datagrid_Rows, Encoding and Real_Time are not saved and
                    ' no confirmation appears, while the settings already written above stay
                    ' stored.
                    Exit Sub

                End If

            End If

            If Me.txtDatagridRows.Text <> "" Then
                ' IsNumeric also accepts values such as "1.5" or "-3", and these are stored as
                ' typed. Non-numeric text is not saved; the box is reset to "150" with no message.
                If IsNumeric(Me.txtDatagridRows.Text) Then
                    SaveFSISetting("Datagrid_Rows", Me.txtDatagridRows.Text)

                Else
                    Me.txtDatagridRows.Text = "150"

                End If

            End If

            ' Saved without any check, so an empty box clears the stored encoding.
            SaveFSISetting("Encoding", Me.txtEncoding.Text)

            If Me.txtRealTime.Text = "yes" Or Me.txtRealTime.Text = "no" Then
                SaveFSISetting("Real_Time", Me.txtRealTime.Text)

            End If

            ' Shown even when the decimal or date separator was rejected above, because those
            ' branches only warn and then carry on.
            MsgBox("The options have been saved")

        Catch exp As Exception
            ' Any exception from the settings store stops the remaining saves, but the keys
            ' already written stay written and execution continues after the Try block.
            MessageBox.Show(exp.ToString)
        End Try

   

        ' The block below builds a DataSet named "FSI_Parameters" with a single "Runtime" row
        ' taken from the current box values, after the trimming done above, and writes it as XML.
        dSave = New System.Data.DataSet("FSI_Parameters")
        dtbDB = New System.Data.DataTable("Parameters")

        If fsiDB = "xx" Then

            ' Makes string comparisons in this table, such as Select filters, ignore case.
            dtbDB.CaseSensitive = False

            Dim ColID As New System.Data.DataColumn("SetID", GetType(Int32))
            ColID.AutoIncrement = True
            ColID.AutoIncrementSeed = 1S
            ColID.AllowDBNull = False
            ColID.Unique = True

            dtbDB.Columns.Add("Parameters_Use", GetType(String))
            dtbDB.Columns.Add("Decimal_Separator", GetType(String))
            dtbDB.Columns.Add("Date_Separator", GetType(String))
            dtbDB.Columns.Add("Leading_Zeroes", GetType(String))
            dtbDB.Columns.Add("Create_DTD", GetType(String))
            dtbDB.Columns.Add("Activity_Log", GetType(String))
            dtbDB.Columns.Add("XSLT_Path", GetType(String))
            dtbDB.Columns.Add("Crystal_Folder", GetType(String))
            dtbDB.Columns.Add("Datagrid_Rows", GetType(String))
            dtbDB.Columns.Add("Encoding", GetType(String))
            dtbDB.Columns.Add("Real_Time", GetType(String))
            dtbDB.Columns.Add("CSV_Separator", GetType(String))
            dtbDB.Columns.Add("AdobePath", GetType(String))
            dtbDB.Columns.Add("AdobeExcel", GetType(String))
            dtbDB.Columns.Add("AdobeWord", GetType(String))
            dtbDB.Columns.Add("Save_Settings_Path", GetType(String))
            'Those were general & Runtime settings... Options below are UserProfileOptions
            dtbDB.Columns.Add("Address1", GetType(String))
            dtbDB.Columns.Add("Address2", GetType(String))
            dtbDB.Columns.Add("City", GetType(String))
            dtbDB.Columns.Add("Country", GetType(String))
            dtbDB.Columns.Add("Email", GetType(String))
            dtbDB.Columns.Add("Fax", GetType(String))
            dtbDB.Columns.Add("Licenses", GetType(String))
            dtbDB.Columns.Add("Organization", GetType(String))
            dtbDB.Columns.Add("Phone", GetType(String))
            dtbDB.Columns.Add("PostCode", GetType(String))
            dtbDB.Columns.Add("State", GetType(String))
            dtbDB.Columns.Add("User", GetType(String))

            dSave.Tables.Add(dtbDB)

            dRowSave = dtbDB.NewRow()

            dRowSave("Parameters_Use") = "Runtime"
            dRowSave("Decimal_Separator") = Me.txtDecimal.Text
            dRowSave("Date_Separator") = Me.txtDate.Text
            dRowSave("Leading_Zeroes") = Me.txtCSV.Text
            dRowSave("Create_DTD") = Me.txtDTD.Text
            dRowSave("Activity_Log") = Me.txtCreateLog.Text
            dRowSave("XSLT_Path") = Me.txtXSLTPath.Text
            dRowSave("Crystal_Folder") = Me.txtCrystal.Text
            dRowSave("Datagrid_Rows") = Me.txtDatagridRows.Text
            dRowSave("Encoding") = Me.txtEncoding.Text
            dRowSave("Real_Time") = Me.txtRealTime.Text
            dRowSave("CSV_Separator") = Trim(Me.txtCsvSep.Text)
            ' The Adobe, save-path and user-profile columns are always written as empty strings
            ' from this form.
            dRowSave("AdobePath") = ""
            dRowSave("AdobeExcel") = ""
            dRowSave("AdobeWord") = ""
            dRowSave("Save_Settings_Path") = ""
            dRowSave("Address1") = ""
            dRowSave("Address2") = ""
            dRowSave("City") = ""
            dRowSave("Country") = ""
            dRowSave("Email") = ""
            dRowSave("Fax") = ""
            dRowSave("Licenses") = ""
            dRowSave("Organization") = ""
            dRowSave("Phone") = ""
            dRowSave("PostCode") = ""
            dRowSave("State") = ""
            dRowSave("User") = ""

            dtbDB.Rows.Add(dRowSave)


            dSave.WriteXml(FSI_Parameters)

        End If

        Try


        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try


    End Sub


    ''' <summary>
    ''' Puts starting texts into the boxes first, then overwrites each one with its stored setting.
    ''' An empty or missing setting therefore keeps the default from this routine or from the
    ''' designer.
    ''' </summary>
    Private Sub frmRegional_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strPath As String

        Try

            Me.txtDecimal.Text = "."
            Me.txtDate.Text = ","
            strPath = GetFSISetting("DecimalSep")
            If strPath <> "" Then
                Me.txtDecimal.Text = strPath

            End If
            ' Any value other than "." is labelled "comma", including a stored value that the save
            ' routine would reject.
            If Me.txtDecimal.Text = "." Then

                Me.lbldot.Text = "dot"

            Else
                Me.lbldot.Text = "comma"
            End If

            strPath = GetFSISetting("DateSep")
            If strPath <> "" Then
                Me.txtDate.Text = strPath

            End If

            ' Tests the stored value rather than the box. When no DateSep is stored, or it is not
            ' one of the four cases, lblSlash keeps whatever text it already had.
            Select Case strPath
                Case "/"
                    Me.lblSlash.Text = "slash"

                Case ":"
                    Me.lblSlash.Text = "colon"

                Case "."
                    Me.lblSlash.Text = "dot"

                Case "_"
                    Me.lblSlash.Text = "underscore"

            End Select

            strPath = GetFSISetting("CsvSep")
            If strPath <> "" Then
                Me.txtCsvSep.Text = strPath

            End If
            strPath = GetFSISetting("CreateDTD")
            If strPath <> "" Then
                Me.txtDTD.Text = strPath

            End If

            strPath = GetFSISetting("LeadingZeroes")
            If strPath <> "" Then
                Me.txtCSV.Text = strPath

            End If

            strPath = GetFSISetting("XSLT_Path")
            If strPath <> "" Then
                Me.txtXSLTPath.Text = strPath

            End If

            strPath = GetSetting("Dorvitia Stream", "Startup", "GenerateLog", "")

            strPath = GetFSISetting("GenerateLog")
            If strPath <> "" Then
                Me.txtCreateLog.Text = strPath

            End If

            strPath = GetFSISetting("Crystal_Folder")
            If strPath <> "" Then
                Me.txtCrystal.Text = strPath

            End If

            strPath = GetFSISetting("Datagrid_Rows")
            If strPath <> "" Then
                Me.txtDatagridRows.Text = strPath

            End If


            strPath = GetFSISetting("Encoding")
            If strPath <> "" Then
                Me.txtEncoding.Text = strPath

            End If


            strPath = GetFSISetting("Real_Time")
            If strPath <> "" Then
                Me.txtRealTime.Text = strPath

            End If

        Catch exp As Exception
            MessageBox.Show(exp.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Refreshes the separator's name label using the same rule as the load routine, so the label
    ''' follows what the user typed.
    ''' </summary>
    Private Sub txtDecimal_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.txtDecimal.Text = "." Then

            Me.lbldot.Text = "dot"

        Else
            Me.lbldot.Text = "comma"
        End If

    End Sub


    ''' <summary>
    ''' Text outside the four accepted separators leaves the label as it was, so it can describe an
    ''' earlier value.
    ''' </summary>
    Private Sub txtDate_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Select Case Me.txtDate.Text
            Case "/"
                Me.lblSlash.Text = "slash"

            Case ":"
                Me.lblSlash.Text = "colon"

            Case "."
                Me.lblSlash.Text = "dot"

            Case "_"
                Me.lblSlash.Text = "underscore"

        End Select

    End Sub

    ''' <summary>
    ''' Closes the form without saving; edits made since the last Save are lost.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
