Namespace POCO

    ''' <summary>
    ''' A page image of a document; ImagePath is its relative path and file name.
    ''' </summary>
    Public Class ImageInfo
        Public Property ImageId As Integer
        Public Property PageNumber As Integer
        Public Property IsPrivate As Boolean
        Public Property ImagePath As String
    End Class

End Namespace
