Namespace Criteria

    ''' <summary>
    ''' Documents recorded from StartDate up to the end of EndDate.
    ''' </summary>
    Public Class DocumentsRecordedCriteria
        Public Property StartDate As Date
        Public Property EndDate As Date
    End Class

End Namespace
