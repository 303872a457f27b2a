''' <summary>
''' Links between related documents.
''' </summary>
Public Class RelatedDocumentProcessor
    Inherits BaseProcessor

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Public Sub AddRelatedDocumentEntity(relatedDocument As RelatedDocumentEntity)
        Execute("INSERT INTO related_documents (document_id, related_id) VALUES (@DocumentId, @RelatedId) ON CONFLICT DO NOTHING", relatedDocument)
    End Sub

    ''' <summary>
    ''' True when the two documents are linked, in either direction.
    ''' </summary>
    Public Function RelatedExists(documentId As Int32, relatedId As Int32) As Boolean
        Return ExecuteScalar(Of Boolean)(
            "SELECT EXISTS (SELECT 1 FROM related_documents WHERE (document_id, related_id) IN ((@documentId, @relatedId), (@relatedId, @documentId)))",
            New With {documentId, relatedId})
    End Function

End Class
