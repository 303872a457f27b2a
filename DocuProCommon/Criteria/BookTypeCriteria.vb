Namespace Criteria

    ''' <summary>
    ''' Criteria for listing book types, with an optional blank first entry.
    ''' </summary>
    Public Class BookTypeCriteria
        Public Property IncludeBlankEntry As Boolean
    End Class

End Namespace
