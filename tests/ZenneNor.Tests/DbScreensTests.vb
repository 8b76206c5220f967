' Drives the database connection screen and the two field-type screens through their own controls
' and checks the settings files they write. FormTest.RunAnswering answers each dialog the screens
' raise. The constructor rebuilds a private folder tree under a fixed temp path, copies the
' shipped connections file into it and points modMain.RootDirectory there. Dispose puts back the
' value captured before that change, so code that runs later sees the program's root again.
' MakeDatabase and MakeDataset build the inputs on disk, SaveConnection fills and submits the
' connection form, and Connection reads back what was stored.
Imports System.Data.Odbc

''' <summary>
''' Tools > Database Connection, Change Dataset Fields Types and Change Table Fields Types, driven
''' through the forms' own controls on a SQLite database and files made here, under a root of
''' their own (RootDirectory, the one value Sub Main would have set, points there while they run).
''' </summary>
Public Class DbScreensTests
    Implements IDisposable

    ''' <summary>
    ''' Fixed path that the constructor deletes recursively before every test, so nothing written
    ''' here carries over from one test to the next.
    ''' </summary>
    Const Root As String = "/tmp/zennenor_dbscreens"
    ''' <summary>
    ''' Text of the message the connection screen shows after a successful save; several tests
    ''' compare recorded dialog text against it.
    ''' </summary>
    Const Saved As String = "The connection has been saved"
    ''' <summary>
    ''' Field initializers run before the constructor body, so this holds the root as it was before
    ''' the constructor replaces it, ready for Dispose to restore.
    ''' </summary>
    Private ReadOnly SavedRoot As String = ZenneNor.modMain.RootDirectory

    Public Sub New()
        ' Starting empty matters: a shop.db or saved type file left by an earlier test would
        ' change what the screens list or make CREATE TABLE fail.
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
        ' These are the folders the screens read and write under RootDirectory; one test deletes
        ' DatasetType on purpose to see how a save into a missing folder is reported.
        For Each d As String In {"/SetFiles", "/DataType/DatasetType", "/DataType/TableType", "/Dataset"}
            Directory.CreateDirectory(Root & d)
        Next
        Dim repo As String = AppDomain.CurrentDomain.BaseDirectory
        ' Climbs one folder per pass from the test binaries until a SetFiles folder holding the
        ' connections file appears, so the copy works whatever depth the build output sits at.
        Do Until File.Exists(Path.Combine(repo, "SetFiles", "FSI_Connection.xml"))
            repo = Path.GetDirectoryName(repo.TrimEnd("/"c))
        Loop
        ' The shipped file already holds an FSI_DB connection; a later test checks that deleting a
        ' different connection leaves that row in place.
        File.Copy(Path.Combine(repo, "SetFiles", "FSI_Connection.xml"), Root & "/SetFiles/FSI_Connection.xml")
        ' Set last, once the folders and the copy exist, so every path the screens build during
        ' the test resolves under this root.
        ZenneNor.modMain.RootDirectory = Root
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ZenneNor.modMain.RootDirectory = SavedRoot
    End Sub

    ''' <summary>A SQLite database with an Orders table and its append table.</summary>
    Private Shared Function MakeDatabase() As String
        Dim db As String = Root & "/shop.db"
        ' Tables are created through the SQLite3 ODBC driver directly; the string returned at the
        ' end adds the MSDASQL provider prefix, which is the form the connection screen is given.
        Using c As New OdbcConnection("Driver=SQLite3;Database=" & db)
            c.Open()
            ' Orders has one column of each kind the table-type screen maps (text, integer,
            ' decimal, datetime); Orders_APP sits beside it, and the table-type test expects only
            ' Orders in the table list.
            For Each sql As String In {"CREATE TABLE [Orders] ([Code] varchar(255), [Qty] integer, [Amount] decimal(18,6), [Day] datetime)",
                                       "CREATE TABLE [Orders_APP] ([Code] varchar(255))"}
                Using cmd As New OdbcCommand(sql, c)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        Return "Provider=MSDASQL;Driver=SQLite3;Database=" & db
    End Function

    Private Shared Function Connection(ByVal name As String) As DataRow
        Dim ds As New DataSet
        ds.ReadXml(Root & "/SetFiles/FSI_Connection.xml")
        ' FirstOrDefault gives Nothing when no row has that name, which the tests use to prove a
        ' connection was never saved or was deleted.
        Return ds.Tables("Connections").Select("Connection_Name = '" & name & "'").FirstOrDefault
    End Function

    ''' <summary>
    ''' Fills the form as a user would and clicks Save; the message that Save raises is answered by
    ''' the RunAnswering call around it, one answer per save.
    ''' </summary>
    Private Shared Sub SaveConnection(ByVal f As ZenneNor.frmDbConnection, ByVal name As String, ByVal text As String, ByVal encrypted As Boolean)
        f.cmbConnections.Text = name
        f.txtConDesc.Text = name & " database"
        f.txtConString.Text = text
        f.CheckEncrypt.Checked = encrypted
        f.cmdSave.PerformClick()
    End Sub

    <Fact>
    Public Sub ConnectionIsSavedPlainOrEncryptedAndDeleted()
        ' Three dialogs are answered in order: the two save confirmations with Ok, then the delete
        ' question with Yes.
        Dim conn As String = MakeDatabase()
        Dim said As List(Of String) = FormTest.RunAnswering(
            Sub()
                Dim f As New ZenneNor.frmDbConnection
                f.Show()
                SaveConnection(f, "Shop", conn, False)
                SaveConnection(f, "ShopHidden", conn, True)
                ' Putting the name back into the combo's text chooses the connection that Delete
                ' acts on.
                f.cmbConnections.Text = "Shop"
                f.cmdDelete.PerformClick()
                f.Close()
            End Sub, MsgBoxResult.Ok, MsgBoxResult.Ok, MsgBoxResult.Yes)
        Assert.Equal({Saved, Saved, "Do you want to delete the connection string Shop ?"}, said)
        Assert.Null(Connection("Shop"))
        ' FSI_DB came with the copied file, so deleting Shop must leave the other rows alone.
        Assert.NotNull(Connection("FSI_DB"))
        Dim hidden As DataRow = Connection("ShopHidden")
        Assert.Equal("True", hidden("Encrypted"))
        ' An encrypted connection is stored as digits only, with Encrypted holding the text True,
        ' so the plain string never appears in the file.
        Assert.Matches("^[0-9]+$", CStr(hidden("Connection_String")))
    End Sub

    <Fact>
    Public Sub ShortOrFailingConnectionIsNotSaved()
        Dim said As List(Of String) = FormTest.RunAnswering(
            Sub()
                Dim f As New ZenneNor.frmDbConnection
                f.Show()
                ' A string this short is refused with the invalid-string message, the first
                ' recorded text.
                SaveConnection(f, "Short", "Driver=SQLite3", False)
                ' This string is well formed but names a database in a folder that does not exist;
                ' only the absence of the success message is checked, not the exact wording.
                SaveConnection(f, "Broken", "Provider=MSDASQL;Driver=SQLite3;Database=" & Root & "/no folder/x.db", False)
                f.Close()
            End Sub, MsgBoxResult.Ok, MsgBoxResult.Ok)
        ' Exactly one dialog per attempt: neither refusal raises a second message.
        Assert.Equal(2, said.Count)
        Assert.Equal("The connection string is not valid", said(0))
        Assert.NotEqual(Saved, said(1))
        Assert.Null(Connection("Short"))
        Assert.Null(Connection("Broken"))
    End Sub

    ''' <summary>A dataset as a DATASET conversion writes it: typed columns, schema inline.</summary>
    Private Shared Function MakeDataset(ByVal name As String, ByVal ParamArray columns() As Object) As String
        Dim ds As New DataSet("NewDataSet")
        Dim t As DataTable = ds.Tables.Add("DetailTable")
        For i As Integer = 0 To columns.Length - 1 Step 2
            t.Columns.Add(CStr(columns(i)), CType(columns(i + 1), Type))
        Next
        t.Rows.Add(t.NewRow)
        ds.WriteXml(Root & "/Dataset/" & name, XmlWriteMode.WriteSchema)
        Return Root & "/Dataset/" & name
    End Function

    ' The grid has the focus first and loses it before any dataset is read; a second dataset
    ' picked in the same window replaces the first one's fields.
    <Fact>
    Public Sub DatasetFieldTypesAreSaved()
        ' Other.xml is opened first in a run of its own, so the second open in the same window has
        ' a field list to replace.
        Dim other As String = MakeDataset("Other.xml", "Other", GetType(String))
        Dim orders As String = MakeDataset("Orders.xml", "Code", GetType(String), "Qty", GetType(Integer), "Day", GetType(DateTime))
        Dim typesFile As String = Root & "/DataType/DatasetType/DataSet_Orders.xml"
        Dim shown As New List(Of String)
        Dim f As ZenneNor.frmDatSetFieldsType = Nothing
        FormTest.RunAnswering(
            Sub()
                f = New ZenneNor.frmDatSetFieldsType
                f.Show()
                ' Selecting the button moves the focus off the grid before the click reads any
                ' dataset.
                f.cmdOpenDataset.Select()
                f.cmdOpenDataset.PerformClick()
            End Sub, other)
        ' This run answers the open dialog with Orders.xml, then the messages raised by the two
        ' saves.
        Dim said As List(Of String) = FormTest.RunAnswering(
            Sub()
                f.cmdOpenDataset.PerformClick()
                ' The grid is indexed by row then column: column 0 holds the field name, column 1
                ' its type, and a DateTime column is shown as Date.
                For i As Integer = 0 To f.newTable.Rows.Count - 1
                    shown.Add(f.DataGridSel.Item(i, 0) & " " & f.DataGridSel.Item(i, 1))
                Next
                ' Row 2 is Day; Money is not one of the four accepted types, so this save is
                ' refused and no types file appears, which the False recorded next shows.
                f.DataGridSel.Item(2, 1) = "Money"
                f.cmdSave.PerformClick()
                shown.Add(File.Exists(typesFile).ToString)
                ' Both new types are accepted, and the saved file holds Double with a capital even
                ' though double was typed in lower case.
                f.DataGridSel.Item(1, 1) = "double"
                f.DataGridSel.Item(2, 1) = "String"
                f.cmdSave.PerformClick()
                f.Close()
            End Sub, orders, MsgBoxResult.Ok, MsgBoxResult.Ok)
        Assert.Equal({"Code String", "Qty Integer", "Day Date", "False"}, shown)
        ' Skip(1) drops the first recorded text, the open file dialog's prompt; the double space
        ' in the error text is matched exactly.
        Assert.Equal({"Error. Day field Type  must be String, Integer, Date or Double", "The Dataset fields types have been saved"}, said.Skip(1))
        Dim types As New DataSet
        types.ReadXml(typesFile)
        ' DataSetFile rows come out in the dataset's column order.
        Assert.Equal({"Code String", "Qty Double", "Day String"}, types.Tables("DataSetFile").Rows.Cast(Of DataRow).Select(Function(r) r("Field") & " " & r("Type")))
    End Sub

    ' A cancelled dialog does nothing, and a file that is no dataset leaves the fields of the dataset opened before.
    ' (Each dialog is answered in a run of its own: Mono shows the same dialog form again.)
    <Fact>
    Public Sub DatasetFieldTypesStayWhenTheDialogIsCancelledOrTheFileCannotBeRead()
        Dim orders As String = MakeDataset("Orders.xml", "Code", GetType(String), "Qty", GetType(Integer))
        File.WriteAllText(Root & "/Dataset/Broken.xml", "not a dataset")
        Dim f As ZenneNor.frmDatSetFieldsType = Nothing
        Dim said As New List(Of String)
        ' Each answer gets its own run: Nothing cancels, Orders.xml loads two fields and
        ' Broken.xml cannot be parsed. The four texts counted below are the three file dialogs and
        ' one other message.
        For Each answer As String In {Nothing, orders, Root & "/Dataset/Broken.xml"}
            said.AddRange(FormTest.RunAnswering(
                Sub()
                    ' The form is made once and kept across the three runs, so each open acts on
                    ' the same window.
                    If f Is Nothing Then f = New ZenneNor.frmDatSetFieldsType : f.Show()
                    f.cmdOpenDataset.PerformClick()
                End Sub, answer, MsgBoxResult.Ok))
        Next
        Dim shown As Integer
        ' The row count is read on the UI thread; after the failed open it is still the two fields
        ' of Orders.
        FormTest.RunOnUi(Sub()
                             shown = f.newTable.Rows.Count
                             f.Close()
                         End Sub)
        Assert.Equal(4, said.Count)
        Assert.Equal(2, shown)
    End Sub

    <Fact>
    Public Sub DatasetFieldTypesSavedIntoAMissingFolderAreNotReportedAsSaved()
        Dim orders As String = MakeDataset("Orders.xml", "Code", GetType(String))
        Dim said As List(Of String) = FormTest.RunAnswering(
            Sub()
                Dim f As New ZenneNor.frmDatSetFieldsType
                f.Show()
                f.cmdOpenDataset.PerformClick()
                ' The folder goes away after the dataset is open and before Save, so only the save
                ' finds its target missing.
                Directory.Delete(Root & "/DataType/DatasetType")
                f.cmdSave.PerformClick()
                f.Close()
            End Sub, orders, MsgBoxResult.Ok)
        Assert.Equal(2, said.Count)
        ' The second dialog must not be the success message; its exact text is left open.
        Assert.NotEqual("The Dataset fields types have been saved", said(1))
    End Sub

    <Fact>
    Public Sub FirstConnectionIsSavedWhenTheConnectionsFileIsMissing()
        Dim conn As String = MakeDatabase()
        ' With the connections file gone, the first save has to create it; Connection then reads
        ' the newly written file.
        File.Delete(Root & "/SetFiles/FSI_Connection.xml")
        Dim said As List(Of String) = FormTest.RunAnswering(
            Sub()
                Dim f As New ZenneNor.frmDbConnection
                f.Show()
                SaveConnection(f, "Shop", conn, False)
                f.Close()
            End Sub, MsgBoxResult.Ok, MsgBoxResult.Ok)
        ' Two Ok answers are offered, and only the last recorded dialog is pinned to the success
        ' text.
        Assert.Equal(Saved, said.Last())
        ' Saved unencrypted, the string is stored exactly as it was typed.
        Assert.Equal(conn, Connection("Shop")("Connection_String"))
    End Sub

    ' Through an encrypted connection saved by the connection screen, which this screen decrypts itself.
    <Fact>
    Public Sub TableFieldTypesAreSavedAndShownAgain()
        Dim conn As String = MakeDatabase()
        Dim tables As New List(Of String)
        Dim again As New List(Of String)
        Dim said As List(Of String) = FormTest.RunAnswering(
            Sub()
                Dim c As New ZenneNor.frmDbConnection
                c.Show()
                ' Saved encrypted, so the type screen can reach the database only by decrypting
                ' it.
                SaveConnection(c, "ShopHidden", conn, True)
                c.Close()
                Dim f As New ZenneNor.frmDbTableFldTypes
                f.Show()
                ' Focus passes from the grid to the combo before any connection is chosen.
                f.DataGrid1.Select()
                f.cmbDbTable.Select()
                f.cmbDbTable.SelectedItem = "ShopHidden"
                ' The tables listed for the connection; Orders_APP is not among them.
                tables.AddRange(f.cmbTables.Items.Cast(Of String))
                f.cmbTables.SelectedItem = "Orders"
                ' Row 1 is Qty; column 1 is its type.
                f.DataGrid1.Item(1, 1) = "decimal"
                ' Row 0 is Code; setting column 2 makes the third saved value true for Code alone.
                f.DataGrid1.Item(0, 2) = True
                ' The append box is saved as yes on every row, while the append-only box stays no.
                f.CheckAppend.Checked = True
                f.cmdSave.PerformClick()
                f.Close()
                ' A fresh screen reads the saved file back: the typed decimal returns as Decimal,
                ' the untouched datetime column as Date, and the append box checked.
                Dim g As New ZenneNor.frmDbTableFldTypes
                g.Show()
                g.cmbDbTable.SelectedItem = "ShopHidden"
                g.cmbTables.SelectedItem = "Orders"
                again.Add(g.DataGrid1.Item(1, 1) & " " & g.DataGrid1.Item(3, 1) & " " & g.CheckAppend.Checked & " " & g.CheckAppendOnly.Checked)
                g.Close()
            End Sub, MsgBoxResult.Ok, MsgBoxResult.Ok)
        Assert.Equal({Saved, "The Table fields types have been saved"}, said)
        Assert.Equal({"Orders"}, tables)
        Dim types As New DataSet
        types.ReadXml(Root & "/DataType/TableType/Orders.xml")
        ' Each saved row holds field, type, the column 2 flag, append and append-only; Amount's
        ' decimal(18,6) column is stored as String because it was never retyped.
        Assert.Equal({"Code String true yes no", "Qty Decimal false yes no", "Amount String false yes no", "Day Date false yes no"},
                     types.Tables("FS_Table_Row").Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)))
        Assert.Equal({"Decimal Date True False"}, again)
    End Sub
End Class
