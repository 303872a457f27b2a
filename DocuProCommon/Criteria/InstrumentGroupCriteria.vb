Namespace Criteria

    ''' <summary>
    ''' Criteria for listing instrument groups, with an optional blank first entry.
    ''' </summary>
    Public Class InstrumentGroupCriteria
        Public Property IncludeBlankEntry As Boolean
    End Class

End Namespace
