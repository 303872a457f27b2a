Namespace Criteria

    ''' <summary>
    ''' Finds a race by id when MarriageRaceId has a value, otherwise by its description.
    ''' </summary>
    Public Class MarriageRaceCriteria
        Public Property RaceDescription As String
        Public Property MarriageRaceId As Integer?
    End Class

End Namespace
