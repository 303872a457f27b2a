Namespace POCO

    ''' <summary>
    ''' A document's id and number, with a record date that may be Nothing.
    ''' </summary>
    Public Class DocumentIdNumberRecordDate
        Public Property DocumentId As Int32
        Public Property DocumentNumber As String
        Public Property RecordDate As Date?
    End Class

End Namespace
