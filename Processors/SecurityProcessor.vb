''' <summary>
''' Answers whether a user holds a permission through any of the user's roles.
''' </summary>
Public Class SecurityProcessor
    Inherits BaseProcessor

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Public Function IsUserAuthorized(userID As Integer, permissionKey As String) As Boolean
        Return ExecuteScalar(Of Boolean)(
            "SELECT EXISTS (SELECT 1 FROM user_roles ur JOIN role_permissions rp ON rp.role_id = ur.role_id " &
            "WHERE ur.user_id = @userID AND rp.permission_key = @permissionKey)",
            New With {userID, permissionKey})
    End Function

End Class
