Namespace Criteria

    ''' <summary>
    ''' Finds documents by number (a prefix), department and recorded dates (up to the end of EndDate); T is the row the search reads.
    ''' </summary>
    Public Class DocumentSearchCriteria(Of T)
        Public Property DocumentNumber As String
        Public Property DepartmentId As Int32?
        Public Property StartDate As Date?
        Public Property EndDate As Date?
        Public Property UseLongTimeFormat As Boolean
    End Class

End Namespace
