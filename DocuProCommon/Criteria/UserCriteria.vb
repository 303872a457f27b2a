Namespace Criteria

    ''' <summary>
    ''' Limits users to one department (Nothing lists them all), with an optional blank first entry.
    ''' </summary>
    Public Class UserCriteria
        Public Property DepartmentId As Integer?
        Public Property IncludeBlankEntry As Boolean
    End Class

End Namespace
