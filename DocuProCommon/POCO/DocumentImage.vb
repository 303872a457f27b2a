Namespace POCO

    ''' <summary>
    ''' Page image of a document with the same fields as ImageEntity; RelativePath and FileName
    ''' together locate the file.
    ''' </summary>
    Public Class DocumentImage
        Public Property ImageId As Int32
        Public Property DocumentId As Int32
        Public Property PageNumber As Int32
        Public Property IsPrivate As Boolean
        Public Property RelativePath As String
        Public Property FileName As String
    End Class

End Namespace
