Option Strict Off
Option Explicit On 
Public Class frmDbConnection

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Holds every saved entry in its "Connections" table, whose columns are read by position: 0
    ''' name, 1 description, 2 encrypted flag, 3 stored connection string. Load, Save and Delete all
    ''' share this one copy.
    ''' </summary>
    Private ds_connect As New DataSet("FSI_Connections")
    Private ds_temp As New DataSet
    ''' <summary>
    ''' Path of the XML file that is read at load and rewritten in full by every save and delete.
    ''' RootDirectory is defined outside this class.
    ''' </summary>
    Dim XML_Connection As String = RootDirectory + "\SetFiles\FSI_Connection.xml"
    Private Sub frmConnections_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' If the file is missing or unreadable, the message is shown and the list stays empty;
            ' the Connections table is then made empty, so a first connection can be saved.
            ds_connect.ReadXml(XML_Connection)
            LoadCombo()
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If ds_connect.Tables("Connections") Is Nothing Then
                Dim tblNew As DataTable = ds_connect.Tables.Add("Connections")
                For Each colName As String In New String() {"Connection_Name", "Description", "Encrypted", "Connection_String"}
                    tblNew.Columns.Add(colName, GetType(System.String))
                Next
            End If
        End Try


    End Sub
    Sub LoadCombo()
        Dim value As String
        Dim Row As DataRow
        Dim dt As DataTable
        Try
            dt = ds_connect.Tables("Connections")
            Row = dt.NewRow
            ' Fills the list with column 0 of each row in file order, so the list and the table
            ' start in step.
            For Each Row In dt.Rows
                value = CStr(Row(0))
                cmbConnections.Items.Add(value)
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub cmbConnections_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbConnections.SelectedIndexChanged
        Dim DT As DataTable = ds_connect.Tables("Connections")
        Dim Row As DataRow
        Row = DT.NewRow
        Dim stop_ As Boolean = False
        ' Option Strict Off lets the cell be compared with the text directly. Every row with a
        ' matching name is applied, so the last match wins.
        For Each Row In DT.Rows
            If Row(0) = cmbConnections.Text Then
                txtConDesc.Text = CStr(Row(1))

                CheckEncrypt.Checked = CBool(Row(2))
                ' An encrypted entry shows placeholder text instead of its stored value. That
                ' placeholder is 20 characters long, so saving again without retyping fails the
                ' 25-character check in Save.
                If (Row(2) = True) Then
                    txtConString.Text = "ENCRYPTED CONNECTION"
                Else
                    txtConString.Text = CStr(Row(3))
                End If
                stop_ = True
            End If
        Next

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Frees the shared data set when the form closes, and ignores any error.
    ''' </summary>
    Private Sub frmDbConnection_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            ds_connect.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim DT As DataTable = ds_connect.Tables("Connections")
        Dim Row As DataRow
        Dim i As Integer
        Dim cm_exist As Boolean
        Row = DT.NewRow
        Dim b As Boolean = False
        Dim x As OleDb.OleDbConnection
        Dim string_db As String
        Try

            If Len(cmbConnections.Text) > 0 Then

                ' Strings shorter than 25 characters are rejected before any connection is tried.
                If Len(txtConString.Text) < 25 Then
                    MsgBox("The connection string is not valid")
                    Exit Sub
                End If
                ' Opening and then closing a connection proves the string works. If Open throws,
                ' the catch shows the error and nothing is written.
                x = New OleDb.OleDbConnection(txtConString.Text)
                x.Open()
                x.Close()

                'check if cnn string before exist
                cm_exist = False
                ' Adds the name to the list only if no item already equals it, so saving again
                ' does not duplicate it.
                For i = 0 To cmbConnections.Items.Count - 1
                    If cmbConnections.Items.Item(i) = cmbConnections.Text Then cm_exist = True
                Next
                If Not (cm_exist) Then
                    cmbConnections.Items.Add(cmbConnections.Text)
                End If

                b = False
                ' Updates every row with the same name in place, encrypting through
                ' modMain.Encript when the box is ticked. b records whether any row matched.
                For Each Row In DT.Rows
                    If Row(0) = cmbConnections.Text Then
                        Row(1) = txtConDesc.Text
                        Row(2) = CheckEncrypt.Checked
                        If CheckEncrypt.Checked Then
                            string_db = modMain.Encript(txtConString.Text)
                        Else
                            string_db = txtConString.Text
                        End If
                        Row(3) = string_db
                        b = True
                    End If
                Next
                ' No row matched, so a new one is appended with the same encrypted or plain value.
                If Not b Then
                    If CheckEncrypt.Checked Then
                        string_db = modMain.Encript(txtConString.Text)
                    Else
                        string_db = txtConString.Text
                    End If
                    AddRowLV(cmbConnections.Text, txtConDesc.Text, CheckEncrypt.Checked, string_db)
                End If
            End If
            ' Runs even when the name is empty, and then rewrites the whole file from the table.
            ds_connect.AcceptChanges()
            ds_connect.WriteXml(XML_Connection)
            ds_connect.Dispose()
            MsgBox("The connection has been saved")
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Builds a row in column order (name, description, flag, string) and appends it to the table.
    ''' The caller writes the file.
    ''' </summary>
    Sub AddRowLV(ByVal Value0 As String, ByVal Value1 As String, ByVal Value2 As Boolean, ByVal Value3 As String)
        Dim DT As DataTable = ds_connect.Tables("Connections")
        Dim Row As DataRow
        Row = DT.NewRow
        Try
            Row(0) = Value0
            Row(1) = Value1
            Row(2) = Value2
            Row(3) = Value3
            DT.Rows.Add(Row)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim DT As DataTable = ds_connect.Tables("Connections")
        Dim Row As DataRow
        Dim i As Integer
        Dim c_name As String
        Row = DT.NewRow
        Try
            Dim msg_result As MsgBoxResult = MsgBoxResult.No
            ' Only a No answer stops the delete. Yes continues.
            msg_result = MsgBox("Do you want to delete the connection string " + cmbConnections.Text + " ?", _
                  MsgBoxStyle.Critical + MsgBoxStyle.YesNo)
            If msg_result = MsgBoxResult.No Then Exit Sub

            If Len(cmbConnections.Text) > 0 Then
                ' Walks backwards so removing a row does not shift the indexes still to be
                ' visited.
                For i = (DT.Rows.Count - 1) To 0 Step -1
                    If DT.Rows(i)(0) = cmbConnections.Text Then
                        c_name = cmbConnections.Text
                        DT.Rows(i).Delete()
                    End If
                Next
                ' Commits the deletions so the marked rows are dropped before the file is
                ' rewritten.
                ds_connect.AcceptChanges()
                ds_connect.WriteXml(XML_Connection)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        ' Kept in its own Try so the fields are cleared even when the delete failed.
        Try

            cmbConnections.Text = ""
            txtConDesc.Text = ""
            ' Option Strict Off turns 0 into False.
            CheckEncrypt.Checked = 0
            txtConString.Text = ""
            cmbConnections.Items.Remove(c_name)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub



    Private Sub frmDbConnection_MdiChildActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MdiChildActivate

    End Sub


End Class
