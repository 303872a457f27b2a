Namespace Entities

    ''' <summary>
    ''' Stored race, with the two keys MarriageRaceCriteria can match: the id and the description.
    ''' </summary>
    Public Class MarriageRaceEntity
        Public Property MarriageRaceId As Integer
        Public Property RaceDescription As String
    End Class

End Namespace
