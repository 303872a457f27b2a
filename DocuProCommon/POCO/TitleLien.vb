Namespace POCO

    ''' <summary>
    ''' A title and one of its liens.
    ''' </summary>
    Public Class TitleLien
        Public Property TitleId As Integer
        Public Property TitleNumber As String
        Public Property LienId As Integer
        Public Property LienHolder As String
    End Class

End Namespace
