Namespace POCO

    ''' <summary>
    ''' A user and the ids of the roles the user holds.
    ''' </summary>
    Public Class UserWithRoles
        Public Property UserId As Integer
        Public Property UserName As String
        Public Property RoleIds As New List(Of Integer)
    End Class

End Namespace
