Imports DocuProCommon.Email.InitializationInfo

''' <summary>
''' Covers user roles, departments, e-mail addresses, accounts, account groups, checkouts and e-mail
''' settings, each through its service over the shared fixture connection.
''' </summary>
Public Class UserAccountServiceTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _db As DatabaseFixture
    ''' <summary>
    ''' The service objects are built once per test instance and share the fixture's connection
    ''' string.
    ''' </summary>
    Private ReadOnly _users As UserService
    Private ReadOnly _accounts As AccountService

    Public Sub New(db As DatabaseFixture)
        _db = db
        _users = New UserService(db.ConnectionString)
        _accounts = New AccountService(db.ConnectionString)
    End Sub

    <Fact>
    Public Sub UserRoles_AreGrantedAndTakenAway()
        Dim userId As Integer = _db.AddUser("printer")
        ' Single requires the database to already hold exactly one role with this name.
        Dim publicRole As Integer = _db.Query(Of Integer)("SELECT role_id FROM roles WHERE role_name = 'Public Printing'").Single()
        ' The third argument grants the role when True and revokes it when False.
        _users.SaveUserRole(userId, publicRole, True)
        Assert.True(_users.IsPublicPrintingUser(userId))
        ' After the grant, the user's RoleIds hold exactly that one role.
        Assert.Equal({publicRole}, _users.GetUsersWithRoles().Single(Function(user) user.UserId = userId).RoleIds)
        _users.SaveUserRole(userId, publicRole, False)
        Assert.False(_users.IsPublicPrintingUser(userId))
        ' A user id of 0 is refused. ThrowsAny also accepts subclasses of ArgumentException.
        Assert.ThrowsAny(Of ArgumentException)(Sub() _users.SaveUserRole(0, publicRole, True))
    End Sub

    <Fact>
    Public Sub Users_AreSelectedByDepartment()
        Dim userId As Integer = _db.AddUser("recorder")
        ' This user is never linked to a department, so it must not show up in the selection
        ' below.
        _db.AddUser("outsider")
        ' RETURNING yields the three ids in insert order. 'Probate' is never linked, so it checks
        ' that only linked departments come back.
        Dim ids = _db.Query(Of Integer)("INSERT INTO departments (department_name) VALUES ('Land'), ('Vitals'), ('Probate') RETURNING department_id")
        ' The positional insert takes the user id first and the department id second.
        _db.Query(Of Integer)("INSERT INTO user_departments VALUES (@userId, @first), (@userId, @second)", New With {userId, .first = ids(0), .second = ids(1)})

        Assert.Equal({ids(0), ids(1)}, _users.GetUserDepartments(userId))
        ' IncludeBlankEntry adds an item with empty text ahead of the real users, which is why the
        ' expected list starts with "".
        Dim selection = _users.GetUsersForSelection(New UserCriteria With {.DepartmentId = ids(0), .IncludeBlankEntry = True})
        Assert.Equal({"", "recorder"}, selection.Select(Function(item) item.DisplayText))
        ' Here the exact exception type must match, not a subclass.
        Assert.Throws(Of ArgumentNullException)(Sub() _users.GetUsersForSelection(Nothing))
    End Sub

    <Fact>
    Public Sub UserEmailAddresses_AreAddedListedAndRemoved()
        Dim userId As Integer = _db.AddUser("mailer")
        _users.UpdateUserEmailAddressList(New List(Of String) From {"b@county.gov", "a@county.gov"}, userId)
        ' The second update passes only one address, yet the listing still shows both. Updating
        ' adds missing addresses and does not drop ones left out of the list.
        _users.UpdateUserEmailAddressList(New List(Of String) From {"a@county.gov"}, userId)
        ' The listing is sorted by address, so the address added second is listed first.
        Assert.Equal({"a@county.gov", "b@county.gov"}, _users.GetUserEmailAddressListing(userId).Select(Function(address) address.Address))
        _users.RemoveUserEmailAddress(userId, "a@county.gov")
        ' A blank entry rejects the whole list. The next assertion shows the valid address before
        ' it was not stored either.
        Assert.Throws(Of ArgumentException)(Sub() _users.UpdateUserEmailAddressList(New List(Of String) From {"c@county.gov", " "}, userId))
        Assert.Equal({"b@county.gov"}, _users.GetUserEmailAddressListing(userId).Select(Function(address) address.Address))
    End Sub

    <Fact>
    Public Sub Accounts_AreValidatedSavedListedAndDeleted()
        Dim first As New Account With {.AccountName = "First Title"}
        ' AddAccount writes the generated AccountId back onto the object, which the later lookups
        ' and deletes depend on.
        _accounts.AddAccount(first)
        Dim second As New Account With {.AccountName = "Second Title", .IsActive = False}
        ' SaveAccount returns validation messages, and an empty result means the account was saved
        ' and received its id.
        Assert.Empty(_accounts.SaveAccount(second, True))

        ' A whitespace-only name gives exactly one message.
        Assert.Single(_accounts.SaveAccount(New Account With {.AccountName = " "}, True))
        ' A name that differs from an existing one only by letter case is refused, so the
        ' uniqueness check ignores case.
        Assert.Single(_accounts.SaveAccount(New Account With {.AccountName = "first title"}, True))
        first.AccountName = "First Abstract"
        ' Renaming an existing account does not trip the duplicate check against its own row.
        Assert.Empty(_accounts.SaveAccount(first, True))
        Assert.Contains(_accounts.GetAllAccounts(), Function(account) account.AccountName = "First Abstract")
        ' Item values are account ids. The inactive second account must be left out.
        Dim active = _accounts.GetAccountsForSelection(New AccountCriteria With {.ActiveOnly = True}).Select(Function(item) item.Value)
        Assert.Contains(first.AccountId, active)
        Assert.DoesNotContain(second.AccountId, active)

        ' Linking a document to the first account makes its deletion fail with messages instead of
        ' removing it.
        _db.Query(Of Integer)("UPDATE documents SET account_id = @AccountId WHERE document_id = @id", New With {first.AccountId, .id = _db.AddDocuments("A-1")(0)})
        Assert.NotEmpty(_accounts.DeleteAccount(first.AccountId))
        ' The count is taken after the refused delete, so the comparison below measures only the
        ' second account's removal.
        Dim count As Integer = _accounts.GetAccountsCount()
        Assert.Empty(_accounts.DeleteAccount(second.AccountId))
        Assert.Equal(count - 1, _accounts.GetAccountsCount())
    End Sub

    <Fact>
    Public Sub AccountGroups_AreSavedListedCreatedAndDeleted()
        Dim member As New Account With {.AccountName = "Grouped"}
        _accounts.AddAccount(member)
        Dim loner As New Account With {.AccountName = "Loner"}
        _accounts.AddAccount(loner)
        ' A group with no name is refused with one message.
        Assert.Single(_accounts.SaveAccountGroup(New AccountGroup, True))
        Dim group As New AccountGroup With {.AccountGroupName = "Banks", .AccountIds = New List(Of Integer) From {member.AccountId}}
        ' A successful save writes AccountGroupId back onto the group object.
        Assert.Empty(_accounts.SaveAccountGroup(group, True))

        Assert.True(_accounts.DoAnyAccountGroupsExist())
        Assert.Equal({member.AccountId}, _accounts.GetAccountGroup(group.AccountGroupId).AccountIds)
        Assert.Equal(group.AccountGroupId, _accounts.GetAccountGroupAssociatedAccountsList().Single(Function(account) account.AccountId = member.AccountId).AccountGroupId)
        ' A group that still has member accounts cannot be deleted.
        Assert.NotEmpty(_accounts.DeleteAccountGroup(group.AccountGroupId))

        ' Each active account without a group gets one named after itself, for example "Loner".
        ' The account already in "Banks" stays there.
        _accounts.CreateAccountGroupsFromActiveAccounts()
        Assert.Equal("Loner", _accounts.GetAccountGroupNameForAccount(loner.AccountId))
        Assert.Equal("Banks", _accounts.GetAccountGroupNameForAccount(member.AccountId))
        ' Passing True adds exactly one extra entry beyond the real groups.
        Assert.Equal(_accounts.GetAllAccountGroups().Count + 1, _accounts.GetAccountGroupsForSelection(True).Count)

        group.AccountIds.Clear()
        ' Once its member list is saved empty, the group can be deleted, and it can no longer be
        ' found afterwards.
        _accounts.SaveAccountGroup(group, True)
        Assert.Empty(_accounts.DeleteAccountGroup(group.AccountGroupId))
        Assert.Null(_accounts.GetAccountGroup(group.AccountGroupId))
    End Sub

    <Fact>
    Public Sub Checkouts_HoldAnItemForOneUserUntilCheckedIn()
        Dim checkouts As New CheckoutService(_db.ConnectionString)
        Dim holder As Integer = _db.AddUser("holder")
        ' Item 11 of type 1 is checked out by the holder at WS1.
        checkouts.CheckOut(11, 1, holder, "WS1", "app")
        ' A second checkout by another user does not take the item over, as the holder details
        ' read back below show.
        checkouts.CheckOut(11, 1, holder + 1, "WS2", "app")
        ' For a different user the item reports as checked out and names the holder and the
        ' holder's workstation.
        Dim seenByOther = checkouts.IsCheckedOut(11, 1, holder + 1, "WS2", "app")
        Assert.True(seenByOther.IsCheckedOut)
        Assert.Equal(("holder", "WS1"), (seenByOther.UserName, seenByOther.Workstation))
        ' The holder itself does not see its own checkout as blocking.
        Assert.False(checkouts.IsCheckedOut(11, 1, holder, "WS1", "app").IsCheckedOut)

        ' A check-in by someone other than the holder leaves the checkout in place.
        checkouts.CheckIn(11, 1, holder + 1, "WS2", "app")
        Assert.Single(checkouts.GetCheckouts(), Function(item) item.ItemId = 11)
        ' The two-argument CheckIn releases the item whoever holds it. The final empty listing
        ' depends on it.
        checkouts.CheckIn(11, 1)
        checkouts.CheckOut(13, 2, holder, "WS1", "app")
        checkouts.DeleteCheckout(checkouts.GetCheckouts().Single(Function(item) item.ItemId = 13).CheckoutId)
        Assert.Empty(checkouts.GetCheckouts())
    End Sub

    <Fact>
    Public Sub Email_ChecksAddressesAndReadsOptions()
        Dim email As New EmailService(_db.ConnectionString)
        ' An address in display-name form is rejected.
        Assert.False(email.IsEmailAddressValid("Clerk <clerk@county.gov>"))
        ' The result is True as soon as any entry fails. The second entry has no @.
        Assert.True(email.AreAnyEmailAddressesInvalid(New List(Of String) From {"clerk@county.gov", "clerk.county.gov"}))
        Assert.Throws(Of ArgumentNullException)(Sub() email.AreAnyEmailAddressesInvalid(Nothing))

        Dim utilities As New UtilitiesService(_db.ConnectionString)
        ' A Nothing user id stores a global option, while 5 stores options for user 5 only.
        For Each setting In {("email_default_subject", CType(Nothing, Integer?), "Images"), ("email_server", 5, "smtp.county.gov"),
                             ("email_server", Nothing, "global.county.gov"), ("email_port", 5, "587x"), ("email_ssl", 5, "yes")}
            utilities.SetOption(New OptionCriteria With {.OptionKey = setting.Item1, .UserId = setting.Item2, .OptionValue = setting.Item3})
        Next
        ' For user 5 the subject comes from the global option, and the user-level server overrides
        ' the global one. "587x" is read as port 587 and "yes" as True.
        Dim info = DirectCast(email.GetEmailSearchResultsFormInitializationInfo(5), EmailSearchResultImagesInitializationInfo)
        Assert.Equal(("Images", "smtp.county.gov", 587, True), (info.DefaultEmailSubject, info.EmailServer, info.EmailPort, info.EmailUsingSSL))
        ' User 6 has no port option, so the port comes back as 0.
        Assert.Equal(0, DirectCast(email.GetEmailSearchResultsFormInitializationInfo(6), EmailSearchResultImagesInitializationInfo).EmailPort)
    End Sub

End Class
