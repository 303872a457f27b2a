Namespace POCO

    ''' <summary>
    ''' The smallest search result: a document's id and number only.
    ''' </summary>
    Public Class MinimalDocumentSearchResult
        Public Property DocumentId As Int32
        Public Property DocumentNumber As String
    End Class

End Namespace
