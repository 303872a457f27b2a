Namespace Criteria

    ''' <summary>
    ''' Instrument list criteria: an optional group id and an optional blank first entry.
    ''' </summary>
    Public Class InstrumentCriteria
        Public Property InstrumentGroupId As Integer?
        Public Property IncludeBlankEntry As Boolean
    End Class

End Namespace
