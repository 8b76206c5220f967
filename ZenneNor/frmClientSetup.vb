Imports stdole
Imports VB = Microsoft.VisualBasic
Public Class frmClientSetup
    ''' <summary>
    ''' Holds the user list read from the plain settings file. The grid binds to this dataset, so
    ''' edits made in the grid land here, and Save writes this same dataset back.
    ''' </summary>
    Dim UserDataset As New DataSet

    ''' <summary>
    ''' Full path of that plain file, set on Load and reused by Save.
    ''' </summary>
    Dim UserFile As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
    Private Sub frmClientSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' ReadXml needs the file to exist and to contain a Users table, or the lines below fail
        ' before the grid is bound.
        UserFile = RootDirectory & "\SetFiles\Usage_FSI.xml"
        UserDataset.ReadXml(UserFile)

        Dim mytable As DataTable
        Dim myrows As DataRow

        mytable = UserDataset.Tables.Item("Users")
        myrows = mytable.NewRow
        ' Binding the whole dataset with DataMember Users lets the grid add, edit and delete rows
        ' in that table directly.
        DataGrid1.DataSource = UserDataset
        DataGrid1.DataMember = "Users"
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim mytable1 As DataTable
        Dim myrows1 As DataRow
        mytable1 = UserDataset.Tables.Item("Users")
        myrows1 = mytable1.NewRow

        Dim NewDataset As New DataSet
        Dim myTable As DataTable
        Dim myCol As DataColumn
        Dim myRow As DataRow
        Dim Count As Integer

        ' Output table for the encrypted copy: five string columns, each filled with a value
        ' passed through Encript for every user row.
        myTable = New DataTable("Set_Fields")
        myCol = New DataColumn
        myCol.DataType = System.Type.GetType("System.String")
        myCol.ColumnName = "FieldType"
        myCol.AutoIncrement = False
        myCol.Caption = "FieldType"
        myTable.Columns.Add(myCol)

        myCol = New DataColumn
        myCol.DataType = System.Type.GetType("System.String")
        myCol.ColumnName = "FieldValue"
        myCol.AutoIncrement = False
        myCol.Caption = "FieldValue"
        myTable.Columns.Add(myCol)


        myCol = New DataColumn
        myCol.DataType = System.Type.GetType("System.String")
        myCol.ColumnName = "FieldSet1"
        myCol.AutoIncrement = False
        myCol.Caption = "FieldSet1"
        myTable.Columns.Add(myCol)

        myCol = New DataColumn
        myCol.DataType = System.Type.GetType("System.String")
        myCol.ColumnName = "FieldSet2"
        myCol.AutoIncrement = False
        myCol.Caption = "FieldSet2"
        myTable.Columns.Add(myCol)

        myCol = New DataColumn
        myCol.DataType = System.Type.GetType("System.String")
        myCol.ColumnName = "FieldSv"
        myCol.AutoIncrement = False
        myCol.Caption = "FieldSv"
        myTable.Columns.Add(myCol)

        NewDataset.Tables.Add(myTable)

        Try
            ' The row count is checked against the licence before anything is written.
            For Each myrows1 In mytable1.Rows
                Count = Count + 1
            Next

            ' With NbrClients 5, up to 7 rows pass, and any NbrClients of 30 or more accepts any
            ' count. A failed check writes nothing, so the edits stay only in memory.
            If Count <= NbrClients + 2 Or NbrClients >= 30 Then
                UserDataset.WriteXml(UserFile)
            Else
                MsgBox("Warning. ZenneNor is licensed for " & NbrClients & " users")
                Exit Sub
            End If

            ' GetSetting reads the VB registry area and returns empty text when a value is
            ' missing, so Set1 and Set2 may go into Encript as empty strings.
            Dim Set1 As String = GetSetting("VB_Winset", "Setup", "Value3", "")
            Dim Set2 As String = GetSetting("VB_Winset", "Setup", "Value4", "")

            Dim gboc_System As String = Environment.MachineName.ToString

            ' Takes the last three characters of the machine name. A name shorter than three
            ' characters makes Mid$ throw, and the Catch below reports it.
            Dim OneChar As String = Mid$(gboc_System, Len(gboc_System), 1)
            Dim TwoChar As String = Mid$(gboc_System, Len(gboc_System) - 1, 1)
            Dim ThreeChar As String = Mid$(gboc_System, Len(gboc_System) - 2, 1)

            ' The three character codes are joined twice and multiplied by 13. For a name ending
            ' "ABC", the codes 67, 66 and 65 give 676665676665, and times 13 that is
            ' 8796653796645.
            Dim MySV As String = CStr(CDbl(Asc(OneChar) & Asc(TwoChar) & Asc(ThreeChar) & Asc(OneChar) & Asc(TwoChar) & Asc(ThreeChar)) * 13)

            ' Each user row becomes one output row, and only columns 0 and 1 are copied. The
            ' machine and registry values repeat on every row. A blank cell makes CStr fail, and
            ' the Catch shows the error.
            For Each myrows1 In mytable1.Rows
                myRow = myTable.NewRow()
                myRow.Item("FieldType") = Encript(CStr(myrows1.Item(0)))
                myRow.Item("FieldValue") = Encript(CStr(myrows1.Item(1)))
                myRow.Item("FieldSet1") = Encript(Set1)
                myRow.Item("FieldSet2") = Encript(Set2)
                myRow.Item("FieldSv") = Encript(MySV)
                myTable.Rows.Add(myRow)
            Next
            ' The local encrypted copy is written first, so it stays saved even when the shared
            ' folder is missing.
            NewDataset.WriteXml(RootDirectory & "\SetFiles\UsersSetup.xml")

            ' Save and Publish take the shared folder from the Crystal_Folder setting.
            Dim SourceFile As String = GetFSISetting("Crystal_Folder")
            Dim SettingsPath As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(SourceFile & "\Settings\")
            If SettingsPath.Exists Then
                NewDataset.WriteXml(SourceFile & "\Settings\UsersSetup.xml")
                MsgBox("The FSI users access has been updated")
            Else
                MsgBox(SourceFile & "\Settings\ folder is not found")
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the local settings file, then every XML file in the local data-type folder, into the
    ''' shared folder. The two steps have their own Try blocks, so a failed first copy still lets
    ''' the second one run.
    ''' </summary>
    Private Sub cmdPublish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPublish.Click
        Try
            Dim SourceFile As String
            Dim DestinFile As String
            Dim MySetFiles As String
            SourceFile = GetFSISetting("Crystal_Folder")
            DestinFile = RootDirectory & "\SetFiles\DorvitiaSet.fss"
            MySetFiles = SourceFile & "\Settings\DorvitiaSet.fss"

            Dim SettingsPath As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(SourceFile & "\Settings")
            Try
                If SettingsPath.Exists Then
                    FileCopy(DestinFile, MySetFiles)
                    MsgBox("The FSI settings file has been transfered to the Shared Folder")
                Else
                    MsgBox(SourceFile & "\Settings folder is not found")
                End If
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try

            Try
                Dim SrcFolderFileNames As String = RootDirectory & "\DataType\DatasetType"
                Dim DestinFolderFileNames As String = SourceFile & "\DataType\DatasetType"
                Dim MyPath As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(DestinFolderFileNames)

                If MyPath.Exists Then
                    Dim SrcFile As String
                    ' Dir with a pattern starts the listing, and Dir() with no argument returns
                    ' the next match, ending with an empty string. If there are no XML files the
                    ' loop is skipped, but the success message still shows.
                    SrcFile = Dir(SrcFolderFileNames & "\*.xml")
                    Do While SrcFile <> ""
                        FileCopy(SrcFolderFileNames & "\" & SrcFile, DestinFolderFileNames & "\" & SrcFile)
                        SrcFile = Dir()
                    Loop
                    MsgBox("The FSI datasets fields type files have been transfered to the Shared Folder")
                Else
                    MsgBox(DestinFolderFileNames & " folder is not found")
                End If
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
End Class
