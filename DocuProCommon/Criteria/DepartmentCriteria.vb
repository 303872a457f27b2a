Namespace Criteria

    ''' <summary>
    ''' Limits departments to the listed ids (Nothing lists them all), with an optional extra first item.
    ''' </summary>
    Public Class DepartmentCriteria
        Public Property DepartmentIDFilters As List(Of Int32)
        Public Property IncludeAdditionalItemFirst As Boolean
        Public Property AdditionalFirstItemText As String
    End Class

End Namespace
