''' <summary>
''' Lets the user pick an XML dataset, reads it, and builds a two-column Field/Type table from the
''' column data types of each table it contains. Where a stored catalogue file for that dataset
''' exists, its types replace the detected ones. The table lives in typeDataSet and is shown in the
''' grid. Saving checks the grid's Type cells and writes typeDataSet back to the catalogue path.
''' FileNM is set when a dataset is opened and reused by save, so a dataset must be opened before
''' save can build its path.
''' </summary>
Public Class frmDatSetFieldsType

    ''' <summary>
    ''' Holds newTable once a dataset is opened; it is the grid's data source and is what save
    ''' writes out.
    ''' </summary>
    Public typeDataSet As New DataSet("DataSet_Type")
    Public newTable As New DataTable("DataSetFile")
    Public myDataRow As DataRow
    ''' <summary>
    ''' File name with its extension, taken after the last backslash (or slash, as a file dialog gives
    ''' it under Mono); for example
    ''' "C:\data\orders.xml" gives "orders.xml", so the catalogue becomes "DataSet_orders.xml".
    ''' </summary>
    Private FileNM As String

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk

    End Sub

    ''' <summary>
    ''' DTD processing is prohibited and no resolver is set, so a file with a DOCTYPE throws instead
    ''' of being parsed, and no external resources are fetched.
    ''' </summary>
    Private Sub ReadXmlSafe(ByVal targetDataSet As DataSet, ByVal xmlPath As String)
        Dim settings As New System.Xml.XmlReaderSettings
        settings.DtdProcessing = System.Xml.DtdProcessing.Prohibit
        settings.XmlResolver = Nothing
        Using reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(xmlPath, settings)
            targetDataSet.ReadXml(reader)
        End Using
    End Sub

    Private Sub cmdOpenDataset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpenDataset.Click
        If OpenFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub

        '----------------------------------------------------
        'this is how to get the name of whatever files or path
        'the user clicked OK on.  Can be one file, multiple
        'or an entire path - depending on what you set the 
        ' dialog up to do
        txtDataSet.Text = OpenFileDialog1.FileName.ToString

        Dim orgDataSetString As String = Me.txtDataSet.Text
        Dim myOrgBuff As String
        Dim orgDataSet As New DataSet("NewDataSet")
        Try
            ReadXmlSafe(orgDataSet, orgDataSetString)
            ' Mid from Len-3 takes the last four characters; for "a.xml" (length 5) it starts at 2
            ' and gives ".xml". The comparison is case-sensitive. If the read throws, the message
            ' is shown and nothing else is done.
            If Mid(orgDataSetString, Len(orgDataSetString) - 3) = ".xml" Then

                FileNM = Mid(orgDataSetString, InStrRev(Replace(orgDataSetString, "/", "\"), "\") + 1)
                myOrgBuff = Mid(FileNM, 1, Len(FileNM) - 4)

                '' Get the DataSet File of Way
            Else
                Exit Sub
            End If
        Catch ex As System.Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try
        Dim licFile As String

        Dim fInfo As System.IO.FileInfo
        licFile = "ffff"

        fInfo = New System.IO.FileInfo(licFile)

        ' The catalogue path is RootDirectory plus a fixed subfolder plus "DataSet_" and the
        ' dataset's own file name.
        Dim typeDataSetString As String = RootDirectory + "\DataType\DatasetType\DataSet_" + FileNM

        Dim fileTypeDataSet As New DataSet("DataSet_Type")
        fInfo = New System.IO.FileInfo(typeDataSetString)

        ' The catalogue is read only when it exists; the same Exists flag later decides whether
        ' stored types are looked up.
        If fInfo.Exists Then
            ReadXmlSafe(fileTypeDataSet, typeDataSetString)
        End If

        Dim typeTable As New DataTable("DataSetFile")
        Dim myTypeString, FldTypeString As String
        Dim myOrgTable As DataTable
        Dim myOrgRow As DataRow
        Dim myOrgColumn As DataColumn
        Dim myTypeRow As DataRow

        Try
            ' The columns are added to newTable, and newTable to typeDataSet, on the first open
            ' only; a later open starts again from an empty list.
            If newTable.Columns.Count = 0 Then
                newTable.Columns.Add("Field", System.Type.GetType("System.String"))
                newTable.Columns.Add("Type", System.Type.GetType("System.String"))
                typeDataSet.Tables.Add(newTable)
            End If
            newTable.Rows.Clear()

            ' The Exit For after the first row gives one entry per column rather than per data
            ' row; a table with no rows adds nothing.
            For Each myOrgTable In orgDataSet.Tables
                For Each myOrgRow In myOrgTable.Rows

                    For Each myOrgColumn In myOrgTable.Columns
                        myTypeString = myOrgColumn.DataType.ToString
                        ' For example, Int32 and Int64 both map to "Integer", and any unlisted
                        ' type such as Decimal falls back to "String".
                        Select Case myTypeString
                            Case "System.String"
                                FldTypeString = "String"
                            Case "System.Int64"
                                FldTypeString = "Integer"
                            Case "System.Int32"
                                FldTypeString = "Integer"
                            Case "System.DateTime"
                                FldTypeString = "Date"
                            Case "System.Double"
                                FldTypeString = "Double"
                            Case Else
                                FldTypeString = "String"
                        End Select
                        myTypeString = FldTypeString
                        ' Every catalogue row is scanned, so when a field name appears more than
                        ' once the last match wins.
                        If fInfo.Exists = True Then
                            '' find the field in the myDataSet catalog
                            'then get the type
                            For Each typeTable In fileTypeDataSet.Tables
                                For Each myTypeRow In typeTable.Rows

                                    If myOrgColumn.ToString = myTypeRow.Item(0) Then
                                        myTypeString = myTypeRow.Item(1)
                                    End If
                                Next
                            Next
                        End If
                        myDataRow = newTable.NewRow

                        myDataRow("Field") = myOrgColumn.ToString

                        myDataRow("Type") = CStr(myTypeString)
                        newTable.Rows.Add(myDataRow)
                    Next
                    Exit For
                Next

            Next

            DataGridSel.DataSource = typeDataSet
            DataGridSel.DataMember = "DataSetFile"

            ' Only the column types were needed, so the loaded rows are discarded.
            orgDataSet.Clear()

        Catch excep As System.Exception

        End Try

    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim i As Integer

        Try
            For i = 0 To newTable.Rows.Count - 1

                ' Item(i, 1) is the Type cell of row i. Exact lowercase spellings are capitalised;
                ' other casings such as "STRING" are left as they are.
                If DataGridSel.Item(i, 1) = "string" Then
                    DataGridSel.Item(i, 1) = "String"
                End If
                If DataGridSel.Item(i, 1) = "integer" Then
                    DataGridSel.Item(i, 1) = "Integer"
                End If
                If DataGridSel.Item(i, 1) = "decimal" Then
                    DataGridSel.Item(i, 1) = "Decimal"
                End If
                If DataGridSel.Item(i, 1) = "double" Then
                    DataGridSel.Item(i, 1) = "Double"
                End If
                If DataGridSel.Item(i, 1) = "date" Then
                    DataGridSel.Item(i, 1) = "Date"
                End If
                ' The first row with a type outside the four allowed ones shows a message and
                ' leaves the handler before anything is written.
                If DataGridSel.Item(i, 1) <> "String" And _
                  DataGridSel.Item(i, 1) <> "Integer" And _
                  DataGridSel.Item(i, 1) <> "Date" And _
                  DataGridSel.Item(i, 1) <> "Double" Then

                    MsgBox("Error. " & DataGridSel.Item(i, 0) & " field Type  must be String, Integer, Date or Double")
                    Exit Sub
                End If
            Next
            typeDataSet.AcceptChanges()
            ' Writes to the same path that the open handler read the catalogue from, replacing its
            ' contents.
            typeDataSet.WriteXml(RootDirectory + "\DataType\DatasetType\DataSet_" + FileNM)
            MsgBox("The Dataset fields types have been saved")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub frmDatSetFieldsType_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The grid has the focus first. Mono's DataGrid ends its list's edit when it loses the focus
        ' and throws when it has no list, so it is bound to the still empty data set from the start.
        DataGridSel.DataSource = typeDataSet
    End Sub

End Class
