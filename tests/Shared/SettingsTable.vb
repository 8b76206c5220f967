''' <summary>
''' An empty layout file as ZenneNor saves it for the converters: data set Settings_XML, table
''' Settings_Row, 13 columns read by position. Compiled into the SolmeVio, SolmeVio_DB and
''' SolmeVio_DB_TB tests.
''' </summary>
Public Module LayoutFile
    Public Function SettingsTable() As DataTable
        Dim ds As New DataSet("Settings_XML")
        Dim t As DataTable = ds.Tables.Add("Settings_Row")
        For Each c As String In {"Report_Title", "Report_MyTitle", "Sel_Type", "Sel_Text", "Sel_Row", "Sel_Col", "Sel_Len",
                                 "Nbr_Char", "Sel_Label", "List_Name", "Sel_Ref", "Ref_Rows", "Ord_Nbr"}
            t.Columns.Add(c)
        Next
        Return t
    End Function
End Module
