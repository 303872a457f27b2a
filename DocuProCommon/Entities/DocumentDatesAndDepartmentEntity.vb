Namespace Entities

    ''' <summary>
    ''' A narrow view of a document: its id, number and department, and a record date that may be
    ''' Nothing.
    ''' </summary>
    Public Class DocumentDatesAndDepartmentEntity
        Public Property DocumentId As Int32
        Public Property DocumentNumber As String
        Public Property DepartmentId As Int32
        Public Property RecordDate As Date?
    End Class

End Namespace
