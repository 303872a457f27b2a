Namespace POCO

    ''' <summary>
    ''' A slim book type for lists, holding only the id, name and auto-book flag.
    ''' </summary>
    Public Class BookTypeListItem
        Public Property BookTypeId As Int32
        Public Property BookTypeName As String
        Public Property IsAutoBook As Boolean
    End Class

End Namespace
