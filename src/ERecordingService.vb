' Exposes e-recording operations on rejection reasons and vendors by forwarding each call
' unchanged to a single ERecordingProcessor. Neither constructor builds the processor. Both only
' wrap _LoadERecordingProcessor in a Lazy, so the first wrapper call creates it and later calls
' reuse it. The optional connection string stored at construction decides which processor
' constructor runs.
Imports DocuProCommon.Criteria
Imports DocuProCommon.POCO
Imports DocuProCommon.POCO.Lookups
Imports Processors

Public Class ERecordingService
    ''' <summary>
    ''' Holds the factory until first use. Lazy's default mode runs the factory once, even under
    ''' concurrent access, and caches any exception it throws. A failed construction is therefore
    ''' rethrown on every later call as well.
    ''' </summary>
    Private _eRecordingProcessor As Lazy(of ERecordingProcessor)
    ''' <summary>
    ''' The parameterless constructor leaves this empty. Null, empty and whitespace values all send
    ''' the loader to the processor's parameterless constructor.
    ''' </summary>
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
        _eRecordingProcessor = New Lazy(Of ERecordingProcessor)(AddressOf _LoadERecordingProcessor)
    End Sub
    Private Function _LoadERecordingProcessor() As ERecordingProcessor
        ' The field is read when the processor is first needed, not at construction. For example,
        ' New ERecordingService("  ") still ends in New ERecordingProcessor().
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return (New ERecordingProcessor())
        Else
            Return (New ERecordingProcessor(_connectionString))
        End If
    End Function
#End Region

#Region "Method Wrappers"
    Public Function DeleteERejectionReason(eRejectionReasonId As Integer) As DeleteModelThatCanBeMadeInactiveResult
        Return (_eRecordingProcessor.Value).DeleteERejectionReason(eRejectionReasonId)
    End Function
    Public Function DeleteEVendor(eVendorID As Integer) As List(Of DocuProCommon.Core.ValidationItem)
        Return (_eRecordingProcessor.Value).DeleteEVendor(eVendorID)
    End Function
    Public Function GetERejectionReasons(criteria As ERejectionReasonCriteria) As List(Of ERejectionReason)
        Return (_eRecordingProcessor.Value).GetERejectionReasons(criteria)
    End Function
    Public Function GetEVendorList() As List(Of EVendor)
        Return (_eRecordingProcessor.Value).GetEVendorList()
    End Function
    Public Function GetStandardEVendorList() As List(Of StringValueComboBoxItem)
        Return (_eRecordingProcessor.Value).GetStandardEVendorList()
    End Function
    Public Function SaveERejectionReason(reason As ERejectionReason, doValidation As Boolean) As List(Of DocuProCommon.Core.ValidationItem)
        Return (_eRecordingProcessor.Value).SaveERejectionReason(reason, doValidation)
    End Function
    Public Function SaveEVendor(eVendorEntity As EVendor, doValidation As Boolean) As List(Of DocuProCommon.Core.ValidationItem)
        Return (_eRecordingProcessor.Value).SaveEVendor(eVendorEntity, doValidation)
    End Function
#End Region
End Class
