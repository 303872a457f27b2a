''' <summary>
''' The parties (grantors and grantees) of documents.
''' </summary>
Public Class PartyProcessor
    Inherits BaseProcessor

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    ''' <summary>
    ''' A null PartyType in the criteria turns the type filter off, giving every party of the
    ''' document; results come grouped by party type, then in id order.
    ''' </summary>
    Public Function GetPartiesByDocumentId(criteria As PartyCriteria) As List(Of Party)
        Return Query(Of Party)("SELECT party_id, document_id, party_type, party_name FROM parties WHERE document_id = @DocumentId " &
                               "AND (@PartyType::integer IS NULL OR party_type = @PartyType) ORDER BY party_type, party_id", criteria)
    End Function

End Class
