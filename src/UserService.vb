Imports DocuProCommon.Core
Imports DocuProCommon.Criteria
Imports DocuProCommon.POCO
Imports DocuProCommon.POCO.Lookups
Imports Processors

Public Class UserService
    Private _userProcessor As Lazy(Of UserProcessor)
    Private ReadOnly _connectionString As String = String.Empty

    Sub New()

        'this constructor will take advantage of the default connection string
        'that's supplied the application...
        _InitializeProcessors()

    End Sub


    Sub New(connectionString As String)

        'this constructor is used to pass the newly provided connection string to the processor...
        _connectionString = connectionString
        _InitializeProcessors()

    End Sub

    ''' <summary>
    ''' Initializes the processors.
    ''' </summary>
    Private Sub _InitializeProcessors()

        ' Created once, on the first call that reads .Value; any exception from the processor
        ' constructor is cached and rethrown on later calls.
        _userProcessor = New Lazy(Of UserProcessor)(Function() _LoadUserProcessor)

    End Sub

    ''' <summary>
    ''' Loads the processor.
    ''' </summary>
    Private Function _LoadUserProcessor() As UserProcessor

        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return New UserProcessor
        Else
            Return New UserProcessor(_connectionString)
        End If

    End Function

    ''' <summary>
    ''' get whether the provided user is assigned to the public printing
    ''' role since this user has to be treated special.  returns TRUE if they are,
    ''' FALSE if otherwise.
    ''' </summary>
    Public Function IsPublicPrintingUser(userID As Long) As Boolean

        Return _userProcessor.Value.IsPublicPrintingUser(userID)

    End Function


    Public Function GetUserDepartments(userId As Integer) As List(Of Integer)

        Return _userProcessor.Value.GetUserDepartments(userId)

    End Function


    Public Function GetUserEmailAddressListing(userID As Integer) As List(Of EmailAddress)

        Return _userProcessor.Value.GetUserEmailAddressListing(userID)

    End Function


    Public Function GetUsersForSelection(userCriteria As UserCriteria) As List(Of StandardComboBoxItem)

        Argument.IsNotNull(userCriteria, "User Criteira")

        Return _userProcessor.Value.GetUsersForSelection(userCriteria)

    End Function


    Public Function GetUsersWithRoles() As List(Of UserWithRoles)

        Return _userProcessor.Value.GetUsersWithRoles()

    End Function


    ''' <summary>
    ''' Removes the user email address.
    ''' </summary>
    Public Sub RemoveUserEmailAddress(userId As Integer, emailAddressToRemove As String)

        _userProcessor.Value.RemoveUserEmailAddress(userId, emailAddressToRemove)

    End Sub


    Public Sub SaveUserRole(userId As Integer, roleId As Long, hasRole As Boolean)

        Argument.IsNumericAndGreaterThanZero(userId, "userId")
        ' roleId is narrowed to Integer for the check, so a value outside the Integer range raises
        ' an OverflowException here before the processor is reached.
        Argument.IsNumericAndGreaterThanZero(CInt(roleId), "roleId")

        _userProcessor.Value.SaveUserRole(userId, roleId, hasRole)

    End Sub


    Public Sub UpdateUserEmailAddressList(usedAddresses As List(Of String), userId As Integer)

        Argument.IsNumericAndGreaterThanZero(userId, "userId")
        ' Every address is checked before anything is handed on, so one blank entry rejects the
        ' whole list. An empty list passes straight through, while a Nothing list fails in this
        ' loop with a NullReferenceException rather than an argument error.
        For Each emailAddress As String In usedAddresses
            Argument.IsNotNullOrWhiteSpace(emailAddress, "emailAddress")
        Next

        _userProcessor.Value.UpdateUserEmailAddressList(usedAddresses, userId)

    End Sub

End Class
