Namespace Criteria

    ''' <summary>
    ''' Finds a state by id when StateId has a value, otherwise by its abbreviation.
    ''' </summary>
    Public Class StateCriteria
        Public Property StateAbbreviation As String
        Public Property StateId As Integer?
    End Class

End Namespace
