Option Strict Off
Option Explicit On
''' <summary>
''' Edits the lists of values (ListOfValues.xml, table ListOfValues: 0 list name, 1 value) that
''' frmSelection offers for a DetailPivot. One row is one value; a list is all rows of one name.
''' </summary>
Public Class frmListValues

    Dim ds As New DataSet("FS_ListOfValues")
    ''' <summary>
    ''' Holds the table "Tmp_LV" shown in the grid: the values of the list being edited. It only
    ''' reaches ds when the user saves.
    ''' </summary>
    Dim ds_temp As DataSet = New DataSet()

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub frmListValues_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ds.ReadXml(XML_ListOfValues)
            If ds.Tables("ListOfValues") Is Nothing Then
                Dim tbl As DataTable = New DataTable("ListOfValues")
                tbl.Columns.Add("List_Name", GetType(System.String))
                tbl.Columns.Add("List_Value", GetType(System.String))
                ds.Tables.Add(tbl)
            End If
            Me.CreateListOfValueTable()
            Me.LoadListCombo()
            If cmbListVal.Items.Count > 0 Then cmbListVal.SelectedIndex = 0
            DataGrid1.DataSource = ds_temp
            DataGrid1.DataMember = "Tmp_LV"
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Public Sub CreateListOfValueTable()
        Dim tbl As DataTable = New DataTable("Tmp_LV")
        Try
            tbl.Columns.Add("Value", GetType(System.String))
            ds_temp.Tables.Add(tbl)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Adds each distinct non-empty list name, in table order.
    ''' </summary>
    Public Sub LoadListCombo()
        Dim p As DataTable = ds.Tables("ListOfValues")
        Dim i As Integer
        Try
            cmbListVal.Items.Clear()
            For i = 0 To p.Rows.Count - 1
                If Not IsDBNull(p.Rows(i)(0)) Then
                    If p.Rows(i)(0) <> "" And Not cmbListVal.Items.Contains(p.Rows(i)(0)) Then
                        cmbListVal.Items.Add(p.Rows(i)(0))
                    End If
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Refills the grid with the values of the list named in the combo; a new name gives an empty
    ''' grid.
    ''' </summary>
    Public Sub LoadListVal()
        Dim p As DataTable = ds_temp.Tables("Tmp_LV")
        Dim rowMulti As DataRow
        Try
            p.Clear()
            For Each rowMulti In ds.Tables("ListOfValues").Rows
                If Not IsDBNull(rowMulti(0)) And Not IsDBNull(rowMulti(1)) Then
                    If rowMulti(0) = Trim(cmbListVal.Text) Then
                        p.Rows.Add(New Object() {rowMulti(1)})
                    End If
                End If
            Next
            p.AcceptChanges()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Picking a list or typing a name shows that list's values; a new name shows an empty grid.
    ''' </summary>
    Private Sub cmbListVal_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbListVal.TextChanged
        Me.LoadListVal()
    End Sub
    ''' <summary>
    ''' Removes the saved rows of the list named in the combo.
    ''' </summary>
    Public Sub DeleteInfo()
        Dim p As DataTable = ds.Tables("ListOfValues")
        Dim i As Integer
        Try
            For i = p.Rows.Count - 1 To 0 Step -1
                If Not IsDBNull(p.Rows(i)(0)) Then
                    If p.Rows(i)(0) = Trim(cmbListVal.Text) Then p.Rows(i).Delete()
                End If
            Next
            ds.AcceptChanges()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the saved rows of the list with the non-blank grid values and writes the file.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim row As DataRow
        Dim p As DataTable = ds.Tables("ListOfValues")
        Dim ListName As String = Trim(cmbListVal.Text)
        Try
            If ListName = "" Then
                MsgBox("Please input the List Name")
                Exit Sub
            End If
            Me.BindingContext(ds_temp, "Tmp_LV").EndCurrentEdit()
            DeleteInfo()
            For Each row In ds_temp.Tables("Tmp_LV").Rows
                If row.RowState <> DataRowState.Deleted Then
                    If Not IsDBNull(row(0)) Then
                        If Trim(row(0)) <> "" Then
                            Dim newRow As DataRow = p.NewRow
                            newRow(0) = ListName
                            newRow(1) = Trim(row(0))
                            p.Rows.Add(newRow)
                        End If
                    End If
                End If
            Next
            ds.AcceptChanges()
            ds.WriteXml(XML_ListOfValues, XmlWriteMode.WriteSchema)
            If Not cmbListVal.Items.Contains(ListName) Then cmbListVal.Items.Add(ListName)
            MsgBox("The list " & ListName & " has been saved")
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Try
            Dim answer As MsgBoxResult = MsgBoxResult.No
            answer = MsgBox("Do you want to delete the list " & cmbListVal.Text & " ?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical)
            If answer = MsgBoxResult.No Then
                Return
            End If
            DeleteInfo()
            ds.WriteXml(XML_ListOfValues, XmlWriteMode.WriteSchema)
            cmbListVal.Text = ""
            LoadListCombo()
            LoadListVal()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
