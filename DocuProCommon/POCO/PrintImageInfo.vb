Namespace POCO

    ''' <summary>
    ''' A page to print and the relative path of its image.
    ''' </summary>
    Public Class PrintImageInfo
        Public Property PageNumber As Integer
        Public Property ImagePath As String
    End Class

End Namespace
