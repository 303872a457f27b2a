Namespace Entities

    ''' <summary>
    ''' Pairs a document with a related document, both given by id.
    ''' </summary>
    Public Class RelatedDocumentEntity
        Public Property DocumentId As Int32
        Public Property RelatedId As Int32
    End Class

End Namespace
