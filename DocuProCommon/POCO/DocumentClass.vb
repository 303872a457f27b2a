Namespace POCO

    ''' <summary>
    ''' A class name assigned to one document.
    ''' </summary>
    Public Class DocumentClass
        Public Property DocumentClassId As Int32
        Public Property DocumentId As Int32
        Public Property ClassName As String
    End Class

End Namespace
