Namespace POCO

    ''' <summary>
    ''' An e-mail address a user has used.
    ''' </summary>
    Public Class EmailAddress
        Public Property UserId As Integer
        Public Property Address As String
    End Class

End Namespace
