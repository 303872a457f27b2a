Namespace Criteria

    ''' <summary>
    ''' Finds an end reason by id when EndReasonId has a value, otherwise by its description.
    ''' </summary>
    Public Class MarriageEndReasonCriteria
        Public Property EndReasonDescription As String
        Public Property EndReasonId As Integer?
    End Class

End Namespace
