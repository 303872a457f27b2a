' Supplies grantor/grantee CSV export data for a list of document ids by delegating to an
' ExportProcessor. The processor is created lazily on the first call and reused afterwards. It
' receives the stored connection string only if that string is non-blank.
Imports DocuProCommon.POCO
Imports Processors

Public Class ExportService
    Private _exportProcessor As Lazy(of ExportProcessor)
    Private ReadOnly _connectionString As String = String.Empty

#Region "Constructors"
    Public Sub New()
        _InitializeProcessors()
    End Sub
    Public Sub New(connectionString As String)
        _connectionString = connectionString
        _InitializeProcessors()
    End Sub
#End Region

#Region "Private Methods"
    Private Sub _InitializeProcessors()
        _exportProcessor = New Lazy(Of ExportProcessor)(AddressOf _LoadExportProcessor)
    End Sub
    Private Function _LoadExportProcessor() As ExportProcessor
        ' A whitespace-only string counts as blank here, so it falls back to the parameterless
        ' processor.
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return (New ExportProcessor())
        Else
            Return (New ExportProcessor(_connectionString))
        End If
    End Function
#End Region

#Region "Method Wrappers"
    Public Function GetDataForGrantorGranteeCSVExport(documentIds As List(Of Integer)) As list(Of GrantorGranteeExport)
        Return (_exportProcessor.Value).GetDataForGrantorGranteeCSVExport(documentIds)
    End Function
#End Region

End Class
