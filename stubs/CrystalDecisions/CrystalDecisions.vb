' Stand-in for the Crystal Reports runtime (CrystalDecisions.*), a report renderer that can't be had here.
' It holds only the members that SolmeVio and ZenneNor call. ReportDocument.Load keeps the report path and
' fails on a missing .rpt as the real engine does; Export does no rendering: it writes the DataSet given to
' SetDataSource, as XML with its schema, to the DiskFileName of the export options, whatever the format.

Namespace Global.CrystalDecisions.Shared

    Public Enum ExportDestinationType
        DiskFile = 1
    End Enum

    Public Enum ExportFormatType
        WordForWindows = 3
        Excel = 4
        PortableDocFormat = 5
        HTML40 = 7
    End Enum

    Public Class DiskFileDestinationOptions
        Public DiskFileName As String
    End Class

    Public Class ExportOptions
        Public DestinationOptions As Object
        Public ExportDestinationType As ExportDestinationType
        Public ExportFormatType As ExportFormatType
    End Class

End Namespace

Namespace Global.CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Private mFileName As String
        Private mDataSource As System.Data.DataSet
        Private ReadOnly mExportOptions As New CrystalDecisions.Shared.ExportOptions

        Public ReadOnly Property ExportOptions() As CrystalDecisions.Shared.ExportOptions
            Get
                Return mExportOptions
            End Get
        End Property

        Public Sub Load(ByVal filename As String)
            If Not System.IO.File.Exists(filename) Then
                Throw New System.IO.FileNotFoundException("Load report failed: " & filename, filename)
            End If
            mFileName = filename
        End Sub

        Public Sub SetDataSource(ByVal dataSet As System.Data.DataSet)
            mDataSource = dataSet
        End Sub

        Public Sub Refresh()
        End Sub

        Public Sub Export()
            If mFileName Is Nothing Then Throw New System.InvalidOperationException("No report loaded")
            Dim dest As CrystalDecisions.Shared.DiskFileDestinationOptions = mExportOptions.DestinationOptions
            mDataSource.WriteXml(dest.DiskFileName, System.Data.XmlWriteMode.WriteSchema)
        End Sub

        ' Unloads the report; Load can take another.
        Public Sub Close()
            mFileName = Nothing
            mDataSource = Nothing
        End Sub

        Public Sub Dispose()
            Close()
        End Sub
    End Class

End Namespace
