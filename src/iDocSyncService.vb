' Runs iDoc export work: initial logging, initial validation of a filter and file path, and the
' export itself driven by iDocExportCriteria. All three forward to one iDocSyncProcessor created
' on first use, so these calls share that processor on a given service instance. The service
' itself does not enforce any order among the three calls.
Imports DocuProCommon
Imports DocuProCommon.Criteria
Imports Processors

Public Class iDocSyncService
    Private _iDocSyncProcessor As Lazy(Of iDocSyncProcessor)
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
        _iDocSyncProcessor = New Lazy(Of iDocSyncProcessor)(AddressOf _LoadiDocSyncProcessor)
    End Sub
    Private Function _LoadiDocSyncProcessor() As iDocSyncProcessor
        ' A blank or missing connection string selects the processor's parameterless constructor.
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return (New iDocSyncProcessor())
        Else
            Return (New iDocSyncProcessor(_connectionString))
        End If
    End Function
#End Region

#Region "Method Wrappers"
    Public Function DoExport(criteria As iDocExportCriteria) As iDocSync.iDocExportResults
        Return (_iDocSyncProcessor.Value).DoExport(criteria)
    End Function
    Public Sub PerformInitialExportLogging()
        Call (_iDocSyncProcessor.Value).PerformInitialExportLogging()
    End Sub
    ''' <summary>
    ''' Validation returns iDocExportResults, the same type DoExport returns, rather than a Boolean.
    ''' </summary>
    Public Function PerformInitialExportValidation(filter As String, filePath As String) As iDocSync.iDocExportResults
        Return (_iDocSyncProcessor.Value).PerformInitialExportValidation(filter, filePath)
    End Function
#End Region
End Class
