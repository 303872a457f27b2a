''' <summary>
''' Accounts and the account groups they belong to.
''' </summary>
Public Class AccountProcessor
    Inherits BaseProcessor

    ''' <summary>
    ''' Column list shared by GetAllAccounts and CreateAccountGroupsFromActiveAccounts so both map
    ''' the same Account fields. Because BaseProcessor turns on Dapper's underscore matching,
    ''' account_group_id fills AccountGroupId.
    ''' </summary>
    Private Const AccountColumns As String = "account_id, account_name, is_active, account_group_id"

    ''' <summary>
    ''' Passes through to BaseProcessor's parameterless constructor, which reads
    ''' SERVICES_CONNECTION_STRING and throws InvalidOperationException when it is blank.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' A blank connectionString throws InvalidOperationException in BaseProcessor.
    ''' </summary>
    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

#Region "Accounts"

    ''' <summary>
    ''' Stores a new account and sets its AccountId.
    ''' </summary>
    Public Sub AddAccount(account As Account)
        ' RETURNING account_id hands back the generated key from the insert itself, so no second
        ' query is needed. Dapper binds @AccountName, @IsActive and @AccountGroupId from the
        ' Account's properties.
        account.AccountId = ExecuteScalar(Of Integer)(
            "INSERT INTO accounts (account_name, is_active, account_group_id) VALUES (@AccountName, @IsActive, @AccountGroupId) RETURNING account_id", account)
    End Sub

    ''' <summary>
    ''' Adds a new account (AccountId 0) or updates a stored one. With doValidation the name must be
    ''' given and not used by another account; otherwise nothing is saved.
    ''' </summary>
    Public Function SaveAccountEntity(account As Account, doValidation As Boolean) As List(Of ValidationItem)
        ' An empty list means the save went ahead; any item means nothing was written.
        Dim items As New List(Of ValidationItem)
        If doValidation Then
            ' The duplicate check runs only when a name is given, so a blank name yields one item,
            ' not two. Passing the account's own id to IsAccountNameUsed means re-saving an
            ' account under its unchanged name is not reported as a clash.
            If String.IsNullOrWhiteSpace(account.AccountName) Then
                items.Add(New ValidationItem With {.PropertyName = NameOf(account.AccountName), .Message = "An account name is required."})
            ElseIf IsAccountNameUsed(account.AccountName, account.AccountId) Then
                items.Add(New ValidationItem With {.PropertyName = NameOf(account.AccountName), .Message = $"The account name '{account.AccountName}' is already used."})
            End If
            If items.Count > 0 Then Return items
        End If
        ' Any non-zero id updates that row; an id that matches no row updates nothing and raises
        ' no error.
        If account.AccountId = 0 Then
            AddAccount(account)
        Else
            Execute("UPDATE accounts SET account_name = @AccountName, is_active = @IsActive, account_group_id = @AccountGroupId WHERE account_id = @AccountId", account)
        End If
        Return items
    End Function

    ''' <summary>
    ''' True when an account other than accountIdToIgnore has this name, ignoring case and outer spaces.
    ''' </summary>
    Public Function IsAccountNameUsed(accountNameToCheck As String, accountIdToIgnore As Integer) As Boolean
        ' Both sides are trimmed and lower-cased before comparing, so ' North ' and 'north'
        ' collide. EXISTS always returns exactly one boolean row.
        Return ExecuteScalar(Of Boolean)(
            "SELECT EXISTS (SELECT 1 FROM accounts WHERE lower(trim(account_name)) = lower(trim(@accountNameToCheck)) AND account_id <> @accountIdToIgnore)",
            New With {accountNameToCheck, accountIdToIgnore})
    End Function

    ''' <summary>
    ''' A foreign-key violation from rows still referring to the account becomes one validation item
    ''' instead of an exception, and the account stays. Other database errors still propagate.
    ''' </summary>
    Public Function DeleteAccount(accountId As Integer) As List(Of ValidationItem)
        Return DeleteUnlessInUse("DELETE FROM accounts WHERE account_id = @accountId", New With {accountId},
                                 "The account is still in use and can't be deleted.")
    End Function

    Public Function GetAllAccounts() As List(Of Account)
        Return Query(Of Account)($"SELECT {AccountColumns} FROM accounts ORDER BY account_name")
    End Function

    Public Function GetAccountsCount() As Integer
        Return ExecuteScalar(Of Integer)("SELECT count(*) FROM accounts")
    End Function

    Public Function GetAccountsForSelection(criteria As AccountCriteria) As List(Of StandardComboBoxItem)
        Return SelectionItems("SELECT account_name AS display_text, account_id AS value FROM accounts WHERE is_active OR NOT @ActiveOnly ORDER BY account_name",
                              criteria, criteria.IncludeBlankEntry)
    End Function

#End Region

#Region "Account groups"

    ''' <summary>
    ''' Adds a new group (AccountGroupId 0) or updates a stored one, and makes the listed accounts
    ''' its only members. With doValidation the name must be given; otherwise nothing is saved.
    ''' </summary>
    Public Function SaveAccountGroup(accountGroup As AccountGroup, doValidation As Boolean) As List(Of ValidationItem)
        ' Only a blank name is checked here. Unlike SaveAccountEntity, a name already used by
        ' another group is not looked up.
        Dim items As New List(Of ValidationItem)
        If doValidation AndAlso String.IsNullOrWhiteSpace(accountGroup.AccountGroupName) Then
            items.Add(New ValidationItem With {.PropertyName = NameOf(accountGroup.AccountGroupName), .Message = "An account group name is required."})
            Return items
        End If
        ' The group row and the membership updates share one transaction, so a failure leaves
        ' neither a new group nor partial membership. Disposing the transaction without Commit
        ' rolls it back.
        Using connection = OpenConnection(), transaction = connection.BeginTransaction()
            If accountGroup.AccountGroupId = 0 Then
                ' The new id is written back before the membership step, which binds it.
                accountGroup.AccountGroupId = connection.ExecuteScalar(Of Integer)(
                    "INSERT INTO account_groups (account_group_name) VALUES (@AccountGroupName) RETURNING account_group_id", accountGroup, transaction)
            Else
                connection.Execute("UPDATE account_groups SET account_group_name = @AccountGroupName WHERE account_group_id = @AccountGroupId", accountGroup, transaction)
            End If
            ' Clearing all current members first and then assigning AccountIds makes the list the
            ' exact membership. Example: members {1,2} and AccountIds {2,3} leave 2 and 3; account
            ' 3 moves here even from another group. An empty list clears every member, and
            ' AccountIds must not be Nothing.
            connection.Execute("UPDATE accounts SET account_group_id = NULL WHERE account_group_id = @AccountGroupId; " &
                               "UPDATE accounts SET account_group_id = @AccountGroupId WHERE account_id = ANY(@AccountIds)",
                               New With {accountGroup.AccountGroupId, .AccountIds = accountGroup.AccountIds.ToArray()}, transaction)
            transaction.Commit()
        End Using
        Return items
    End Function

    Public Function GetAccountGroup(accountGroupId As Integer) As AccountGroup
        ' This is Nothing when no group has this id; the ?. on the next line then skips loading
        ' members.
        Dim accountGroup As AccountGroup = Query(Of AccountGroup)(
            "SELECT account_group_id, account_group_name FROM account_groups WHERE account_group_id = @accountGroupId", New With {accountGroupId}).FirstOrDefault()
        ' Members come from a second query and are appended in account-id order.
        accountGroup?.AccountIds.AddRange(Query(Of Integer)("SELECT account_id FROM accounts WHERE account_group_id = @accountGroupId ORDER BY account_id", New With {accountGroupId}))
        Return accountGroup
    End Function

    Public Function GetAllAccountGroups() As List(Of AccountGroupEntity)
        Return Query(Of AccountGroupEntity)("SELECT account_group_id, account_group_name FROM account_groups ORDER BY account_group_name")
    End Function

    Public Function GetAccountGroupsForSelection(includeBlankEntry As Boolean) As List(Of StandardComboBoxItem)
        ' The query has no parameters, so Nothing is bound. The optional blank item comes first
        ' with value 0.
        Return SelectionItems("SELECT account_group_name AS display_text, account_group_id AS value FROM account_groups ORDER BY account_group_name",
                              Nothing, includeBlankEntry)
    End Function

    ''' <summary>
    ''' Every account with the group it belongs to.
    ''' </summary>
    Public Function GetAccountGroupAssociatedAccountsList() As List(Of AssociatedAccount)
        ' Accounts without a group are included too, not only group members.
        Return Query(Of AssociatedAccount)("SELECT account_id, account_name, account_group_id FROM accounts ORDER BY account_name")
    End Function

    ''' <summary>
    ''' The name of the account's group; Nothing when it has none.
    ''' </summary>
    Public Function GetAccountGroupNameForAccount(accountId As Integer) As String
        ' The inner join drops accounts with no group, and ExecuteScalar then returns Nothing. An
        ' unknown account id also gives Nothing.
        Return ExecuteScalar(Of String)(
            "SELECT g.account_group_name FROM accounts a JOIN account_groups g ON g.account_group_id = a.account_group_id WHERE a.account_id = @accountId",
            New With {accountId})
    End Function

    Public Function DoAnyAccountGroupsExist() As Boolean
        Return ExecuteScalar(Of Boolean)("SELECT EXISTS (SELECT 1 FROM account_groups)")
    End Function

    Public Function DeleteAccountGroup(accountGroupId As Integer) As List(Of ValidationItem)
        ' A foreign-key violation is reported as one validation item, and the group stays in
        ' place.
        Return DeleteUnlessInUse("DELETE FROM account_groups WHERE account_group_id = @accountGroupId", New With {accountGroupId},
                                 "Accounts still belong to the account group, so it can't be deleted.")
    End Function

    ''' <summary>
    ''' Gives each active account that has no group a group of its own, named after the account.
    ''' </summary>
    Public Sub CreateAccountGroupsFromActiveAccounts()
        Using connection = OpenConnection(), transaction = connection.BeginTransaction()
            ' ToList reads every matching account before any insert, so the reader is finished
            ' before the same connection runs the statements. Accounts grouped inside the loop are
            ' not revisited.
            For Each account As Account In connection.Query(Of Account)(
                    $"SELECT {AccountColumns} FROM accounts WHERE is_active AND account_group_id IS NULL", transaction:=transaction).ToList()
                ' The CTE inserts the group, and the UPDATE takes the new id from it in the same
                ' statement, one round trip per account. The group name is copied from the account
                ' name.
                connection.Execute("WITH made AS (INSERT INTO account_groups (account_group_name) VALUES (@AccountName) RETURNING account_group_id) " &
                                   "UPDATE accounts SET account_group_id = (SELECT account_group_id FROM made) WHERE account_id = @AccountId", account, transaction)
            Next
            ' Without this Commit, disposal rolls back every group made in the loop, so a failure
            ' part way leaves no new groups.
            transaction.Commit()
        End Using
    End Sub

#End Region

End Class
