Imports Microsoft.Win32
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Data
Imports System.Runtime.InteropServices

Partial Module Module1

    Public Structure SelSt
        Public SelType As String
        Public SelText As String
        Public SelCol As Short
        Public SelLen As Short
        Public SelRow As Short
        Public ListName As String
        Public selRef As String
        Public RefRows As Short
        Public selLabel As String
        Public NbrChar As Short
        Public OrdNbr As Long
    End Structure

    ''' <summary>
    ''' Reads the data set at infiledt, builds the report as one string and stores it in
    ''' outDtXMLvar. An error is passed on to the caller, and outDtXMLvar is then left unchanged.
    ''' </summary>
    Public Sub DATASET_to_XML(ByVal infiledt As String, ByVal outfiledt As String)
        Dim iCount As Integer
        Dim outDtXML As String
        Dim dataGrid1 As DataSet
        Dim hRow As DataRow
        Dim dRow As DataRow
        Dim fRow As DataRow
        Dim dTable As DataTable
        Dim fTable As DataTable
        Dim dColumn As DataColumn
        Dim hTable As DataTable
        Dim errHanlde As Exception
        Try
        
            dataGrid1 = New DataSet("NewDataSet")
            ' ReadXml fills the tables from the file. A table with no rows leaves no element in a
            ' file written without its schema, so a missing one of the three is added empty.
            dataGrid1.ReadXml(infiledt)
            For Each tableName As String In New String() {"HeaderTable", "DetailTable", "FooterTable"}
                If dataGrid1.Tables(tableName) Is Nothing Then dataGrid1.Tables.Add(tableName)
            Next

            'set up tables
            hTable = dataGrid1.Tables("HeaderTable")
            ' These new rows are never added to their tables; each variable is reassigned by the
            ' For Each loops below before its contents are read.
            hRow = hTable.NewRow
            dTable = dataGrid1.Tables("DetailTable")
            dRow = dTable.NewRow
            fTable = dataGrid1.Tables("FooterTable")
            fRow = fTable.NewRow

           


            outDtXML = ""


            ' vbCrLf ends every written line with a carriage return and line feed.
            outDtXML = outDtXML & "<?xml version=""1.0"" standalone=""yes""?>" & vbCrLf
            outDtXML = outDtXML & "<report>" & vbCrLf
            ' Each header row yields exactly one subreport, in table order, even when no detail or
            ' footer row matches it.
            For Each hRow In hTable.Rows

                outDtXML = outDtXML & "     <subreport>" & vbCrLf

                ' Column 0 is the key that links a header to its detail and footer rows, so a
                ' heading is written only when there is at least one column besides it.
                If hTable.Columns.Count > 1 Then
                    outDtXML = outDtXML & "          <heading>" & vbCrLf

                    ' For every non-key column, a label element holding the column name is
                    ' written, followed by a value element; a column Total with value 5 gives
                    ' <Total_Lbl>Total</Total_Lbl> and then <Total>5</Total>.
                    For iCount = 1 To hTable.Columns.Count - 1


                        outDtXML = outDtXML & Space(15)
                        outDtXML = outDtXML & "<" & hTable.Columns(iCount).ColumnName.ToString() & "_Lbl>"
                        outDtXML = outDtXML & hTable.Columns(iCount).ColumnName.ToString()
                        outDtXML = outDtXML & "</" & hTable.Columns(iCount).ColumnName.ToString() & "_Lbl>"
                        outDtXML = outDtXML & vbCrLf

                        outDtXML = outDtXML & Space(15)
                        outDtXML = outDtXML & "<" & hTable.Columns(iCount).ColumnName.ToString() & ">"
                        outDtXML = outDtXML & System.Security.SecurityElement.Escape(Convert.ToString(hRow(iCount)))
                        outDtXML = outDtXML & "</" & hTable.Columns(iCount).ColumnName.ToString() & ">"
                        outDtXML = outDtXML & vbCrLf


                    Next
                    outDtXML = outDtXML & "          </heading>" & vbCrLf
                End If

                ' This first pass only decides whether any detail row shares the header's key, and
                ' writes the label block once for the subreport.
                For Each dRow In dTable.Rows
                    ' Object values are compared with late binding, so rows match when their first
                    ' columns compare equal under Visual Basic rules.
                    If hRow(0) = dRow(0) Then
                        If dTable.Columns.Count > 1 Then
                            outDtXML = outDtXML & "          <detail_labels>" & vbCrLf

                            ' The label loop starts at 1, so its block covers every detail column
                            ' except the key column.
                            For iCount = 1 To dTable.Columns.Count - 1


                                outDtXML = outDtXML & Space(15)
                                outDtXML = outDtXML & "<" & dTable.Columns(iCount).ColumnName.ToString() & "_Lbl>"
                                outDtXML = outDtXML & dTable.Columns(iCount).ColumnName.ToString()
                                outDtXML = outDtXML & "</" & dTable.Columns(iCount).ColumnName.ToString() & "_Lbl>"
                                outDtXML = outDtXML & vbCrLf
                            Next
                            outDtXML = outDtXML & "          </detail_labels>" & vbCrLf
                        End If
                        ' Exit For stops after the first match, so at most one label block appears
                        ' per subreport however many detail rows match.
                        Exit For
                    End If
                Next


                ' The second pass writes a separate detail_values block for every matching detail
                ' row, in table order; starting at column 1 leaves the key value out.
                For Each dRow In dTable.Rows
                    If (hRow(0) = dRow(0)) Then
                        If dTable.Columns.Count > 1 Then
                            outDtXML = outDtXML & "          <detail_values>" & vbCrLf

                            For iCount = 1 To dTable.Columns.Count - 1


                                outDtXML = outDtXML & Space(15)
                                outDtXML = outDtXML & "<" & dTable.Columns(iCount).ColumnName.ToString() & ">"
                                outDtXML = outDtXML & System.Security.SecurityElement.Escape(Convert.ToString(dRow(iCount)))
                                outDtXML = outDtXML & "</" & dTable.Columns(iCount).ColumnName.ToString() & ">"
                                outDtXML = outDtXML & vbCrLf
                            Next
                            outDtXML = outDtXML & "          </detail_values>" & vbCrLf
                        End If
                    End If
                Next

                ' Every footer row with the same key adds its own footer block, laid out like the
                ' heading with each label element followed by its value element.
                For Each fRow In fTable.Rows
                    If hRow(0) = fRow(0) Then
                        If fTable.Columns.Count > 1 Then
                            outDtXML = outDtXML & "          <footer>" & vbCrLf

                            For iCount = 1 To fTable.Columns.Count - 1


                                outDtXML = outDtXML & Space(15)
                                outDtXML = outDtXML & "<" & fTable.Columns(iCount).ColumnName.ToString() & "_Lbl>"
                                outDtXML = outDtXML & fTable.Columns(iCount).ColumnName.ToString()
                                outDtXML = outDtXML & "</" & fTable.Columns(iCount).ColumnName.ToString() & "_Lbl>"
                                outDtXML = outDtXML & vbCrLf

                                outDtXML = outDtXML & Space(15)
                                outDtXML = outDtXML & "<" & fTable.Columns(iCount).ColumnName.ToString() & ">"
                                outDtXML = outDtXML & System.Security.SecurityElement.Escape(Convert.ToString(fRow(iCount)))
                                outDtXML = outDtXML & "</" & fTable.Columns(iCount).ColumnName.ToString() & ">"
                                outDtXML = outDtXML & vbCrLf
                            Next
                            outDtXML = outDtXML & "          </footer>" & vbCrLf
                        End If
                    End If
                Next
                outDtXML = outDtXML & "     </subreport>" & vbCrLf
            Next
            outDtXML = outDtXML & "</report>" & vbCrLf
            ' Assigning only here means a partly built report is never published.
            outDtXMLvar = outDtXML

        Catch errHanlde
            Throw
        End Try

    End Sub


End Module
