Namespace POCO

    ''' <summary>
    ''' A lien on a title; IsReleased and TerminationDocumentId record its release.
    ''' </summary>
    Public Class Lien
        Public Property LienId As Integer
        Public Property TitleId As Integer
        Public Property LienHolder As String
        Public Property DocumentId As Integer
        Public Property IsReleased As Boolean
        ''' <summary>
        ''' Stays Nothing until a terminating document is set.
        ''' </summary>
        Public Property TerminationDocumentId As Integer?
    End Class

End Namespace
