Namespace Criteria

    ''' <summary>
    ''' Limits rejection reasons to the active ones.
    ''' </summary>
    Public Class ERejectionReasonCriteria
        Public Property ActiveOnly As Boolean
    End Class

End Namespace
