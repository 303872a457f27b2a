Namespace Criteria

    ''' <summary>
    ''' Criteria holding the document number from which the previous document is sought.
    ''' </summary>
    Public Class PreviousDocumentCriteria
        Public Property CurrentDocumentNumber As String
    End Class

End Namespace
