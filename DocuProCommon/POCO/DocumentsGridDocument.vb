Namespace POCO

    ''' <summary>
    ''' A row of a documents grid; RecordTime is the recorded time as text.
    ''' </summary>
    Public Class DocumentsGridDocument
        Public Property DocumentId As Int32
        Public Property DocumentNumber As String
        Public Property Book As String
        Public Property Page As String
        Public Property RecordDate As Date?
        Public Property RecordTime As String
    End Class

End Namespace
