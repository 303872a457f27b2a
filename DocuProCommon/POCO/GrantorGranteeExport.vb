Namespace POCO

    ''' <summary>
    ''' A row of the grantor/grantee export; the names are joined with "; ".
    ''' </summary>
    Public Class GrantorGranteeExport
        Public Property DocumentId As Integer
        Public Property DocumentNumber As String
        Public Property RecordDate As Date?
        Public Property InstrumentName As String
        Public Property Grantors As String
        Public Property Grantees As String
    End Class

End Namespace
