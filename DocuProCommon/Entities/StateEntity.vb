Namespace Entities

    ''' <summary>
    ''' A state row; StateCriteria finds one by its id or its abbreviation.
    ''' </summary>
    Public Class StateEntity
        Public Property StateId As Integer
        Public Property StateAbbreviation As String
        Public Property StateName As String
    End Class

End Namespace
