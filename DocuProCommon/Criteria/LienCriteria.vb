Namespace Criteria

    ''' <summary>
    ''' Limits liens to one title (all when Nothing) and to the unreleased ones.
    ''' </summary>
    Public Class LienCriteria
        Public Property TitleId As Integer?
        Public Property UnreleasedOnly As Boolean
    End Class

End Namespace
