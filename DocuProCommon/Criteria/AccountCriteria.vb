Namespace Criteria

    ''' <summary>
    ''' Limits accounts to the active ones, with an optional blank first entry.
    ''' </summary>
    Public Class AccountCriteria
        Public Property ActiveOnly As Boolean
        Public Property IncludeBlankEntry As Boolean
    End Class

End Namespace
