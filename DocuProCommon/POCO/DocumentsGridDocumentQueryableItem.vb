Namespace POCO

    ''' <summary>
    ''' A document as the grid search reads it, before its grid row is built.
    ''' </summary>
    Public Class DocumentsGridDocumentQueryableItem
        Public Property DocumentId As Int32
        Public Property DocumentNumber As String
        Public Property Book As String
        Public Property Page As String
        Public Property RecordDate As Date?
    End Class

End Namespace
