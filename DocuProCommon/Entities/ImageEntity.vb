Namespace Entities

    ''' <summary>
    ''' Stored page image of a document; RelativePath and FileName together locate the file, and
    ''' IsPrivate marks a private page.
    ''' </summary>
    Public Class ImageEntity
        Public Property ImageId As Integer
        Public Property DocumentId As Integer
        Public Property PageNumber As Integer
        Public Property IsPrivate As Boolean
        Public Property RelativePath As String
        Public Property FileName As String
    End Class

End Namespace
