' Exposes account and account-group operations by forwarding each public call to one
' AccountProcessor that is created on first use rather than at construction. The connection string
' chosen at construction sits in a read-only field and is read only when that processor is first
' built, so a blank one falls back to the processor's parameterless constructor. Every public
' member goes through the same Lazy instance, so all calls on one service object share a single
' processor, and its results and validation lists come back unchanged.
Imports DocuProCommon
Imports DocuProCommon.Business
Imports DocuProCommon.Criteria
Imports DocuProCommon.Entities
Imports DocuProCommon.POCO
Imports DocuProCommon.POCO.Lookups
Imports DocuProCommon.Core

Public Class AccountService

#Region "Class Level Variables"
    ''' <summary>
    ''' Assigned once by whichever constructor runs, through _InitializeProcessors; its Value is
    ''' created on the first member call and reused for every later call.
    ''' </summary>
    Private _accountProcessor As Lazy(Of Processors.AccountProcessor)

    ''' <summary>
    ''' Starts as String.Empty so the parameterless constructor leaves it blank; only the second
    ''' constructor overwrites it, and being ReadOnly it cannot change after construction.
    ''' </summary>
    Private ReadOnly _connectionString As String = String.Empty
#End Region

#Region "Initialization"
    Public Sub New()
        _InitializeProcessors()
    End Sub

    ''' <summary>
    ''' A null, empty or whitespace-only argument is accepted here and ends up treated the same as
    ''' the parameterless constructor, because _LoadAccountProcessor tests it with
    ''' String.IsNullOrWhiteSpace.
    ''' </summary>
    Public Sub New(connectionString As String)
        _connectionString = connectionString
        _InitializeProcessors()
    End Sub

    Private Sub _InitializeProcessors()
        ' A Lazy built from a delegate uses the default thread-safe mode, so the factory runs at
        ' most once even if several threads read Value together; if the factory throws, that
        ' exception is cached and rethrown on later reads of Value.
        _accountProcessor = New Lazy(Of Processors.AccountProcessor)(AddressOf _LoadAccountProcessor)
    End Sub

    Private Function _LoadAccountProcessor() As Processors.AccountProcessor
        Dim accountProcessor As Processors.AccountProcessor
        ' Example: New AccountService("   ") stores three spaces, this test is True, and the
        ' parameterless processor is built instead of one given the blank string.
        If (String.IsNullOrWhiteSpace(_connectionString)) Then
            accountProcessor = New Processors.AccountProcessor()
        Else
            accountProcessor = New Processors.AccountProcessor(_connectionString)
        End If

        Return accountProcessor
    End Function
#End Region

#Region "AccountProcessor methods"
    Public Sub AddAccount(account As Account)
        _accountProcessor.Value.AddAccount(account)
    End Sub

    <Attributes.ExcludeFromCodeCoverage(Enums.ExcludeFromCodeCoverageReasons.ControllerMethod)> _
    Public Sub CreateAccountGroupsFromActiveAccounts()
        _accountProcessor.Value.CreateAccountGroupsFromActiveAccounts()
    End Sub

    <Attributes.ExcludeFromCodeCoverage(Enums.ExcludeFromCodeCoverageReasons.ControllerMethod)>
    Public Function DeleteAccount(accountId As Integer) As List(Of ValidationItem)
        Return _accountProcessor.Value.DeleteAccount(accountId)
    End Function

    <Attributes.ExcludeFromCodeCoverage(Enums.ExcludeFromCodeCoverageReasons.ControllerMethod)>
    Public Function DeleteAccountGroup(accountGroupId As Integer) As List(Of ValidationItem)
        Return _accountProcessor.Value.DeleteAccountGroup(accountGroupId)
    End Function

    <Attributes.ExcludeFromCodeCoverage(Enums.ExcludeFromCodeCoverageReasons.ControllerMethod)> _
    Public Function DoAnyAccountGroupsExist() As Boolean
        Return _accountProcessor.Value.DoAnyAccountGroupsExist()
    End Function

    <Attributes.ExcludeFromCodeCoverage(Enums.ExcludeFromCodeCoverageReasons.ControllerMethod)> _
    Public Function GetAccountGroupNameForAccount(accountId As Integer) As String
        Return _accountProcessor.Value.GetAccountGroupNameForAccount(accountId)
    End Function

    <Attributes.ExcludeFromCodeCoverage(Enums.ExcludeFromCodeCoverageReasons.ControllerMethod)> _
    Public Function GetAccountGroup(accountGroupId As Integer) As AccountGroup
        Return _accountProcessor.Value.GetAccountGroup(accountGroupId)
    End Function

    <Attributes.ExcludeFromCodeCoverage(Enums.ExcludeFromCodeCoverageReasons.ControllerMethod)> _
    Public Function GetAccountsCount() As Integer
        Return _accountProcessor.Value.GetAccountsCount()
    End Function

    Public Function IsAccountNameUsed(accountNameToCheck As String, accountIdToIgnore As Integer) As Boolean
        Return _accountProcessor.Value.IsAccountNameUsed(accountNameToCheck, accountIdToIgnore)
    End Function

    <Attributes.ExcludeFromCodeCoverage(Enums.ExcludeFromCodeCoverageReasons.ControllerMethod)> _
    Public Function GetAccountsForSelection(criteria As AccountCriteria) As List(Of StandardComboBoxItem)
        Return _accountProcessor.Value.GetAccountsForSelection(criteria)
    End Function

    <Attributes.ExcludeFromCodeCoverage(Enums.ExcludeFromCodeCoverageReasons.ControllerMethod)> _
    Public Function GetAccountGroupsForSelection(includeBlankEntry As Boolean) As List(Of StandardComboBoxItem)
        Return _accountProcessor.Value.GetAccountGroupsForSelection(includeBlankEntry)
    End Function

    <Attributes.ExcludeFromCodeCoverage(Enums.ExcludeFromCodeCoverageReasons.ControllerMethod)>
    Public Function GetAccountGroupAssociatedAccountsList() As List(Of AssociatedAccount)
        Return _accountProcessor.Value.GetAccountGroupAssociatedAccountsList()
    End Function

    Public Function GetAllAccounts() As List(Of Account)
        Return _accountProcessor.Value.GetAllAccounts()
    End Function

    <Attributes.ExcludeFromCodeCoverage(Enums.ExcludeFromCodeCoverageReasons.ControllerMethod)> _
    Public Function GetAllAccountGroups() As List(Of AccountGroupEntity)
        Return _accountProcessor.Value.GetAllAccountGroups()
    End Function

    <Attributes.ExcludeFromCodeCoverage(Enums.ExcludeFromCodeCoverageReasons.ControllerMethod)>
    Public Function SaveAccount(account As Account, doValidation As Boolean) As List(Of ValidationItem)
        ' Forwards to SaveAccountEntity rather than to a method with this one's name; doValidation
        ' is passed through as given and the processor's validation list is returned as is.
        Return _accountProcessor.Value.SaveAccountEntity(account, doValidation)
    End Function

    <Attributes.ExcludeFromCodeCoverage(Enums.ExcludeFromCodeCoverageReasons.ControllerMethod)> _
    Public Function SaveAccountGroup(accountGroup As AccountGroup, doValidation As Boolean) As List(Of ValidationItem)
        Return _accountProcessor.Value.SaveAccountGroup(accountGroup, doValidation)
    End Function


#End Region

End Class
