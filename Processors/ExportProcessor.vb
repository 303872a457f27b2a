''' <summary>
''' Data for exports.
''' </summary>
Public Class ExportProcessor
    Inherits BaseProcessor

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    ''' <summary>
    ''' For each document: its number, recorded date, instruments, grantors and grantees.
    ''' </summary>
    Public Function GetDataForGrantorGranteeCSVExport(documentIds As List(Of Integer)) As List(Of GrantorGranteeExport)
        ' Each correlated subquery joins its rows into one '; '-separated string, instruments in
        ' document_instrument_id order and parties in party_id order; when a document has none,
        ' string_agg yields NULL rather than an empty string. The ids go in as an array for ANY,
        ' so an empty list returns no rows and a repeated id still gives one row; rows are sorted
        ' by document number, not by the order of the ids.
        Return Query(Of GrantorGranteeExport)(
            "SELECT d.document_id, d.document_number, d.record_date, " &
            "(SELECT string_agg(i.instrument_name, '; ' ORDER BY di.document_instrument_id) FROM document_instruments di JOIN instruments i ON i.instrument_id = di.instrument_id " &
            "WHERE di.document_id = d.document_id) AS instrument_name, " &
            "(SELECT string_agg(party_name, '; ' ORDER BY party_id) FROM parties WHERE document_id = d.document_id AND party_type = @Grantor) AS grantors, " &
            "(SELECT string_agg(party_name, '; ' ORDER BY party_id) FROM parties WHERE document_id = d.document_id AND party_type = @Grantee) AS grantees " &
            "FROM documents d WHERE d.document_id = ANY(@documentIds) ORDER BY d.document_number",
            New With {.documentIds = documentIds.ToArray(), .Grantor = PartyTypes.Grantor, .Grantee = PartyTypes.Grantee})
    End Function

End Class
