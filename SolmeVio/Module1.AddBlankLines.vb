Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports System.Net.Mail
Imports System.Data.OleDb

Partial Module Module1

    Structure SelSt
        Dim SelType As String
        Dim SelText As String
        Dim SelCol As Short
        Dim SelLen As Short
        Dim SelRow As Short
        Dim ListName As String
        Dim selRef As String
        Dim RefRows As Short
        Dim selLabel As String
        Dim NbrChar As Short
        Dim OrdNbr As Long
    End Structure

    ''' <summary>
    ''' Sets the column named par_name to par_val in every row whose Parameters_Use is "Runtime",
    ''' then writes the whole DataSet back to FSI_Parameters; a missing file means nothing happens,
    ''' and any exception is swallowed so callers get no failure signal.
    ''' </summary>
    Sub SaveFSISetting(ByVal par_name As String, ByVal par_val As String)
        Try
            'Update Global FSI Setting ParmClass
            Dim fiConn As Object
            fiConn = New System.IO.FileInfo(FSI_Parameters)
            If fiConn.Exists = True Then
                Dim myDataSet As New DataSet

                myDataSet.ReadXml(FSI_Parameters)

                Dim pTable As DataTable
                pTable = myDataSet.Tables("Parameters")
                Dim pRow As DataRow = pTable.NewRow
                Dim i As Integer
                For Each pRow In pTable.Rows
                    If pRow.Item("Parameters_Use") = "Runtime" Then
                        ' Column names are compared exactly with =; if none equals par_name, the
                        ' rows stay unchanged but the file is still rewritten.
                        For i = 0 To pTable.Columns.Count - 1
                            If pTable.Columns.Item(i).ColumnName = par_name Then
                                pRow.Item(i) = par_val
                            End If
                        Next
                    End If
                Next
                myDataSet.WriteXml(FSI_Parameters)
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Acts only when some ST entry has the label doc_nbr; filex1 is then replaced by a copy with
    ''' 15 blank lines before each line holding the title, footer or column-label text.
    ''' </summary>
    Sub AddBlankLines(ByRef filex1 As String)
        Dim f1 As Integer
        Dim h1 As Integer
        Dim label1 As String
        Dim label4 As String
        Dim label2 As String
        Dim scanfile0 As String
        Dim DocNbr As Boolean = False
        'Add Blank Lines
        Dim filex2 As String
        ' When several entries share a SelType, the last one wins, because each match overwrites
        ' the label.
        For f1 = 1 To UBound(ST, 1)
            If ST(f1).selLabel = "doc_nbr" Then
                DocNbr = True
            End If
            If ST(f1).SelType = "Title" Then
                label1 = ST(f1).SelText
            End If
            If ST(f1).SelType = "FooterPivot" Then
                label4 = ST(f1).SelText
            End If
            If ST(f1).SelType = "ColumnsLabels" Then
                label2 = ST(f1).SelText
            End If
        Next

        If DocNbr = True Then
            Try
                filex2 = RootDirectory + "\InputFiles\tmpdoc" + CStr(RndVal) + ".txt"
                FileOpen(5, filex1, OpenMode.Input)
                FileOpen(6, filex2, OpenMode.Output)
                ' The first five lines are copied unchanged, so label text in them never gets
                ' blank lines.
                For f1 = 1 To 5
                    scanfile0 = LineInput(5)
                    PrintLine(6, scanfile0)
                Next
                Do Until EOF(5)
                    scanfile0 = LineInput(5)
                    ' Matching is case-sensitive, and the three checks are independent: a line
                    ' holding both the title and the column-label text gets 15 blanks for each, 30
                    ' in all, before it is written.
                    If InStr(scanfile0, label1, CompareMethod.Binary) > 0 And Len(label1) > 0 Then
                        For h1 = 1 To 15
                            PrintLine(6, "")
                        Next
                    End If
                    If InStr(scanfile0, label4, CompareMethod.Binary) > 0 And Len(label4) > 0 Then
                        For h1 = 1 To 15
                            PrintLine(6, "")
                        Next
                    End If
                    If InStr(scanfile0, label2, CompareMethod.Binary) > 0 And Len(label2) > 0 Then
                        For h1 = 1 To 15
                            PrintLine(6, "")
                        Next
                    End If
                    PrintLine(6, scanfile0)
                Loop
                ' Both handles are closed before FileCopy, so the temp file is fully written and
                ' the source file is released.
                FileClose(5)
                FileClose(6)
                ' The temp file overwrites the original in place and is then deleted.
                FileCopy(filex2, filex1)
                Kill(filex2) 'Kill temp file
            Catch Ex As Exception
                FileClose(5, 6)
                Throw
            End Try
        End If
    End Sub

End Module
