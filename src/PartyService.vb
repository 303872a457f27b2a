' Returns a document's parties, selected by a PartyCriteria, through a PartyProcessor that is
' built on the first call and reused for later ones. A non-blank connection string given at
' construction is passed on to that processor; otherwise its parameterless constructor is used.
Imports DocuProCommon
Imports DocuProCommon.Criteria
Imports DocuProCommon.POCO
Imports Processors

Public Class PartyService
    Private _partyProcessor As Lazy(Of PartyProcessor)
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
        _partyProcessor = New Lazy(Of PartyProcessor)(AddressOf _LoadPartyProcessor)
    End Sub
    Private Function _LoadPartyProcessor() As PartyProcessor
        ' Whitespace-only strings count as blank here.
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return (New PartyProcessor())
        Else
            Return (New PartyProcessor(_connectionString))
        End If
    End Function
#End Region

#Region "Method Wrappers"
    Public Function GetPartiesByDocumentId(criteria As PartyCriteria) As List(Of Party)
        Return (_partyProcessor.Value).GetPartiesByDocumentId(criteria)
    End Function
#End Region
End Class
