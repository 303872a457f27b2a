Namespace Criteria

    ''' <summary>
    ''' The images of the listed documents, the private ones only when IncludePrivateImages is set.
    ''' </summary>
    Public Class GetDocumentImagesCriteria
        Public Property DocumentIds As New List(Of Int32)
        Public Property IncludePrivateImages As Boolean
    End Class

End Namespace
