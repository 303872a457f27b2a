''' <summary>
''' Users' roles, departments and e-mail addresses.
''' </summary>
Public Class UserProcessor
    Inherits BaseProcessor

    ''' <summary>
    ''' Matched with = against roles.role_name, so the stored role name must be exactly this text,
    ''' case included.
    ''' </summary>
    Private Const PublicPrintingRoleName As String = "Public Printing"

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Public Function IsPublicPrintingUser(userID As Long) As Boolean
        ' EXISTS always yields one boolean row, so a user with no roles at all gives false.
        Return ExecuteScalar(Of Boolean)(
            "SELECT EXISTS (SELECT 1 FROM user_roles ur JOIN roles r ON r.role_id = ur.role_id WHERE ur.user_id = @userID AND r.role_name = @PublicPrintingRoleName)",
            New With {userID, PublicPrintingRoleName})
    End Function

    Public Function GetUserDepartments(userId As Integer) As List(Of Integer)
        Return Query(Of Integer)("SELECT department_id FROM user_departments WHERE user_id = @userId ORDER BY department_id", New With {userId})
    End Function

    Public Function GetUsersForSelection(criteria As UserCriteria) As List(Of StandardComboBoxItem)
        ' A null DepartmentId lists every user; otherwise only users linked to that department in
        ' user_departments are listed.
        Return SelectionItems("SELECT user_name AS display_text, user_id AS value FROM users WHERE @DepartmentId::integer IS NULL OR " &
                              "user_id IN (SELECT user_id FROM user_departments WHERE department_id = @DepartmentId) ORDER BY user_name",
                              criteria, criteria.IncludeBlankEntry)
    End Function

    Public Function GetUsersWithRoles() As List(Of UserWithRoles)
        Dim users As List(Of UserWithRoles) = Query(Of UserWithRoles)("SELECT user_id, user_name FROM users ORDER BY user_name")
        ' All role links are read in one query and matched to users in memory, and ordering by
        ' role_id leaves each user's RoleIds ascending: links (1,3), (2,5) and (1,7) give user 1
        ' the roles 3 and 7, and user 2 the role 5.
        Dim userRoles = Query(Of (UserId As Integer, RoleId As Integer))("SELECT user_id, role_id FROM user_roles ORDER BY role_id")
        For Each user As UserWithRoles In users
            ' RoleIds must already be a list here; links whose user id is not among the loaded
            ' users are never added anywhere.
            user.RoleIds.AddRange(From userRole In userRoles Where userRole.UserId = user.UserId Select userRole.RoleId)
        Next
        Return users
    End Function

    ''' <summary>
    ''' Grants the role when hasRole is set, else takes it away.
    ''' </summary>
    Public Sub SaveUserRole(userId As Integer, roleId As Long, hasRole As Boolean)
        ' ON CONFLICT DO NOTHING and a DELETE that may match no row make saving the same grant or
        ' removal twice change nothing.
        Execute(If(hasRole, "INSERT INTO user_roles (user_id, role_id) VALUES (@userId, @roleId) ON CONFLICT DO NOTHING",
                            "DELETE FROM user_roles WHERE user_id = @userId AND role_id = @roleId"), New With {userId, roleId})
    End Sub

#Region "E-mail addresses"

    Public Function GetUserEmailAddressListing(userID As Integer) As List(Of EmailAddress)
        Return Query(Of EmailAddress)("SELECT user_id, email_address AS address FROM user_email_addresses WHERE user_id = @userID ORDER BY email_address", New With {userID})
    End Function

    Public Sub RemoveUserEmailAddress(userId As Integer, emailAddressToRemove As String)
        Execute("DELETE FROM user_email_addresses WHERE user_id = @userId AND email_address = @emailAddressToRemove", New With {userId, emailAddressToRemove})
    End Sub

    ''' <summary>
    ''' Stores each used address that the user does not have yet.
    ''' </summary>
    Public Sub UpdateUserEmailAddressList(usedAddresses As List(Of String), userId As Integer)
        ' Each address becomes its own parameter set with the same userId; rows that would break a
        ' unique constraint, such as an address the user already has, are skipped.
        Execute("INSERT INTO user_email_addresses (user_id, email_address) VALUES (@userId, @emailAddress) ON CONFLICT DO NOTHING",
                usedAddresses.Select(Function(emailAddress) New With {userId, emailAddress}).ToList())
    End Sub

#End Region

End Class
