Namespace POCO

    ''' <summary>
    ''' Where a new document goes: its book and first page, the page after it, and whether the book rolled over.
    ''' </summary>
    Public Class AutoRollInfo
        Public Property BookNumber As String
        Public Property PageNumber As Int32
        Public Property NextAvailablePage As Int32
        Public Property RolledToNewBook As Boolean
    End Class

End Namespace
