Imports DocuProCommon.Entities
Imports Processors

''' <summary>
''' Legal description entry point. Each service instance has one LegalsProcessor, built on the first
''' call.
''' </summary>
Public Class LegalsService
    Private _legalsProcessor As Lazy(Of LegalsProcessor)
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
        _legalsProcessor = New Lazy(Of LegalsProcessor)(AddressOf _LoadLegalsProcessor)
    End Sub
    Private Function _LoadLegalsProcessor() As LegalsProcessor
        ' A connection string that is blank or Nothing selects the parameterless constructor.
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return (New LegalsProcessor())
        Else
            Return (New LegalsProcessor(_connectionString))
        End If
    End Function
#End Region

#Region "Method Wrappers"
    Public Function GetCityEntities(includeSubdivisions As Boolean) As List(Of CityEntity)
        Return (_legalsProcessor.Value).GetCityEntities(includeSubdivisions)
    End Function
    Public Function GetSurveyNamesForDropDown() As List(Of String)
        Return (_legalsProcessor.Value).GetSurveyNamesForDropDown()
    End Function
    ''' <summary>
    ''' The documentId parameter is a Long here, while other services take Integer document ids.
    ''' Integer arguments widen to Long without loss.
    ''' </summary>
    Public Function GetDocumentLegals(documentId As Long) As List(Of DocuProCommon.POCO.Legal)
        Return (_legalsProcessor.Value).GetDocumentLegals(documentId)
    End Function
#End Region
End Class
