Namespace Entities

    ''' <summary>
    ''' Stored end reason, with the two keys MarriageEndReasonCriteria can match: the id and the
    ''' description.
    ''' </summary>
    Public Class MarriageEndReasonEntity
        Public Property MarriageEndReasonId As Integer
        Public Property EndReasonDescription As String
    End Class

End Namespace
