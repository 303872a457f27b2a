Namespace Arguments

    ''' <summary>
    ''' The liens to release and the document that terminates them.
    ''' </summary>
    Public Class LienTerminationArguments
        Public Property Liens As List(Of POCO.Lien)
        Public Property TerminationDocumentId As Integer?
    End Class

End Namespace
