Imports DocuProCommon.Arguments
Imports DocuProCommon.Core
Imports DocuProCommon.Criteria
Imports DocuProCommon.Entities
Imports DocuProCommon.Enums
Imports DocuProCommon.POCO
Imports DocuProCommon.POCO.InitializationInfo
Imports DocuProCommon.POCO.Lookups
Imports Processors

Public Class UtilitiesService
    Private _utilitiesProcessor As Lazy(Of UtilitiesProcesor)
    Private _securityProcessor As Lazy(Of SecurityProcessor)
    ''' <summary>
    ''' Both processors are built from this one string, so they always receive the same connection.
    ''' </summary>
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
    ''' Adds an event log entry.
    ''' </summary>
    '''  <param name="eventLogArgs">The event log args.</param>
    Public Sub AddEventLog(eventLogArgs As EventLogArgs)

        _utilitiesProcessor.Value.AddEventLog(eventLogArgs)

    End Sub


    ''' <summary>
    ''' Backups the specifed database.
    ''' </summary>
    ''' <param name="uncInstallPath">The UNC install path.</param>
    ''' <param name="databaseName">Name of the database to back up.</param>
    ''' <param name="docuproVersion">The docupro version.</param>
    Public Sub BackupDatabase(uncInstallPath As String, databaseName As String, docuproVersion As String)

        _utilitiesProcessor.Value.BackupDatabase(uncInstallPath, databaseName, docuproVersion)

    End Sub


    ''' <summary>
    ''' Copy an export profile for a workstation
    ''' </summary>
    ''' <param name="copyExportProfileArgs"></param>
    ''' <returns>New profile id</returns>
    Public Function CopyExportProfile(copyExportProfileArgs As CopyExportProfileArgs) As Integer

        Return _utilitiesProcessor.Value.CopyExportProfile(copyExportProfileArgs)

    End Function

    Public Sub DeleteExportProfile(profileId As Integer)

        _utilitiesProcessor.Value.DeleteExportProfile(profileId)

    End Sub

    ''' <summary>
    ''' Decrypts the specified string.
    ''' </summary>
    ''' <param name="encryptedString"></param>
    Public Function DecryptString(encryptedString As String) As String

        Argument.IsNotNullOrWhiteSpace(encryptedString, "encryptedString")

        Return _utilitiesProcessor.Value.DecryptString(encryptedString)

    End Function

    Public Function DoesExportProfileExistForWorkstation(profileName As String, workstationName As String) As Boolean

        Return _utilitiesProcessor.Value.DoesExportProfileExistForWorkstation(profileName, workstationName)

    End Function


    Public Function DoesOptionExist(criteria As OptionCriteria) As Boolean

        Return _utilitiesProcessor.Value.DoesOptionExist(criteria)

    End Function

    ''' <summary>
    ''' Gets a boolean option.
    ''' </summary>
    ''' <param name="criteria">The criteria.</param>
    Public Function GetBooleanOption(criteria As OptionCriteria) As Boolean

        Argument.IsNotNull(criteria, "criteria")
        ' OptionKey is read only after criteria is known not to be Nothing.
        Argument.IsNotNullOrWhiteSpace(criteria.OptionKey, "criteria.optionKey")

        Return _utilitiesProcessor.Value.GetBooleanOption(criteria)

    End Function

    Public Function GetPendingMigrationsCount() As Integer

        Return _utilitiesProcessor.Value.GetPendingMigrationsCount()

    End Function


    Public Function GetNumberOfMigrationsRan() As Integer

        Return _utilitiesProcessor.Value.GetNumberOfMigrationsRan()

    End Function


    ''' <summary>
    ''' Gets the option.
    ''' </summary>
    ''' <param name="criteria">The criteria identifying the option to get.</param>
    Public Function GetOption(criteria As OptionCriteria) As String

        Argument.IsNotNull(criteria, "criteria")
        Argument.IsNotNullOrWhiteSpace(criteria.OptionKey, "criteria.optionKey")

        Return _utilitiesProcessor.Value.GetOption(criteria)

    End Function

    ''' <summary>
    ''' Gets the first name from full name string.
    ''' </summary>
    ''' <param name="fullName">The full name.</param>
    ''' <param name="nameFormat">The name format.</param>
    Public Function GetFirstNameFromFullNameString(fullName As String, nameFormat As NameFormats) As String

        Return _utilitiesProcessor.Value.GetFirstNameFromFullNameString(fullName, nameFormat)

    End Function


    Public Function GetLastNameFromFullNameString(fullName As String, nameFormat As NameFormats) As String

        Return _utilitiesProcessor.Value.GetLastNameFromFullNameString(fullName, nameFormat)

    End Function


    Public Function GetMiddleNameFromFullNameString(fullName As String, nameFormat As NameFormats) As String

        Return _utilitiesProcessor.Value.GetMiddleNameFromFullNameString(fullName, nameFormat)

    End Function


    Public Function GetSuffixFromFullNameString(fullName As String, nameFormat As NameFormats) As String

        Return _utilitiesProcessor.Value.GetSuffixFromFullNameString(fullName, nameFormat)

    End Function


    Public Function GetGlobalOption(optionKey As String) As String

        Dim criteria As New OptionCriteria
        criteria.OptionKey = optionKey

        ' Only OptionKey is set; every other criteria field keeps its default. Unlike GetOption,
        ' the key is passed on without the Nothing or whitespace check.
        Return _utilitiesProcessor.Value.GetOption(criteria)

    End Function


    ''' <summary>
    ''' Gets the override's days remaining.
    ''' </summary>
    Public Function GetOverrideDaysRemaining() As Integer

        Return _utilitiesProcessor.Value.GetOverrideDaysRemaining()

    End Function


    Public Function GetPageRangeDisplayString(pages As List(Of Integer)) As String

        Return _utilitiesProcessor.Value.GetPageRangeDisplayString(pages)

    End Function

    Public Function GetExportProfileComboBoxItems(criteria As ExportProfileCriteria) As List(Of StandardComboBoxItem)

        Return _utilitiesProcessor.Value.GetExportProfileComboBoxItems(criteria)

    End Function


    ''' <summary>
    ''' Gets the start page initialization information.
    ''' </summary>
    Public Function GetStartPageInitializationInfo(userID As Integer) As StartPageInitializationInfo

        Argument.IsNotNullOrWhiteSpace(CStr(userID), "userId")

        Dim label As String
        ' One criteria object is reused for every lookup below. Only OptionKey changes between
        ' calls, so any other field set on it would apply to all of them.
        Dim criteria As New OptionCriteria()
        Dim info As New StartPageInitializationInfo()

        'look up system options that determine how
        'some of the tiles on the start page are labeled...
        criteria.OptionKey = "assessor_tab_label"
        label = _utilitiesProcessor.Value.GetOption(criteria)

        criteria.OptionKey = "max_locate_docs"
        Dim maxRecords As String = _utilitiesProcessor.Value.GetOption(criteria)

        criteria.OptionKey = "legal_custom1_label"
        Dim customLegal1Label As String = _utilitiesProcessor.Value.GetOption(criteria)

        criteria.OptionKey = "legal_custom2_label"
        Dim customLegal2Label As String = _utilitiesProcessor.Value.GetOption(criteria)

        criteria.OptionKey = "legal_custom3_label"
        Dim customLegal3Label As String = _utilitiesProcessor.Value.GetOption(criteria)

        'get the current user's permissions to
        'determine functionality available
        info.CanViewRestrictedDocuments = _securityProcessor.Value.IsUserAuthorized(userID, "view_res")
        info.CanViewNonValidatedDocuments = _securityProcessor.Value.IsUserAuthorized(userID, "view_nonvalidated")

        'setup start page configurations...
        info.AssessorLabel = If(String.IsNullOrWhiteSpace(label), "Assessor Number", label)
        ' OrElse keeps a blank value from being converted. Examples: blank gives 400, "30" gives
        ' 400 because it is below 50, "50" gives 50, "250" gives 250. Text that is not a number
        ' makes CType throw an InvalidCastException.
        info.MaxRecords = If(String.IsNullOrWhiteSpace(maxRecords) OrElse CType(maxRecords, Integer) < 50, 400, CType(maxRecords, Integer))

        info.CustomLegalLabel1 = If(String.IsNullOrWhiteSpace(customLegal1Label), "Custom 1", customLegal1Label)
        info.CustomLegalLabel2 = If(String.IsNullOrWhiteSpace(customLegal2Label), "Custom 2", customLegal2Label)
        info.CustomLegalLabel3 = If(String.IsNullOrWhiteSpace(customLegal3Label), "Custom 3", customLegal3Label)

        ' The show flags go through GetBooleanOption, so how an unset key reads is decided by the
        ' processor.
        criteria.OptionKey = "show_custom1"
        info.ShowCustomLegalLabel1 = _utilitiesProcessor.Value.GetBooleanOption(criteria)

        criteria.OptionKey = "show_custom2"
        info.ShowCustomLegalLabel2 = _utilitiesProcessor.Value.GetBooleanOption(criteria)

        criteria.OptionKey = "show_custom3"
        info.ShowCustomLegalLabel3 = _utilitiesProcessor.Value.GetBooleanOption(criteria)

        Return info

    End Function


    Public Function GetStatesForSelection(includeBlankEntry As Boolean) As List(Of StandardComboBoxItem)

        Return _utilitiesProcessor.Value.GetStatesForSelection(includeBlankEntry)

    End Function


    ''' <summary>
    ''' Hashes the provided text string using the application's agreed upon
    ''' hash algorithm.
    ''' </summary>
    ''' <param name="textToEncrypt">Text to encrypt.</param>
    Public Function Hash(textToEncrypt As String) As String

        Return _utilitiesProcessor.Value.Hash(textToEncrypt)

    End Function


    Public Function InterpretPageRange(printRange As String, maxPages As Integer) As Generic.List(Of Integer)

        Return _utilitiesProcessor.Value.InterpretPageRange(printRange, maxPages)

    End Function


    Public Function IsLicensedFor(moduleKey As String, server As String, database As String) As Boolean

        Return _utilitiesProcessor.Value.IsLicensedFor(moduleKey, server, database)

    End Function


    Public Function ParsePrintRangeStringIntoPagesToPrint(printRange As String, maxPages As Integer) As ParsePrintRangeResults

        Return _utilitiesProcessor.Value.ParsePrintRangeStringIntoPagesToPrint(printRange, maxPages)

    End Function


    Public Function GetStateEntity(criteria As StateCriteria) As StateEntity

        Return _utilitiesProcessor.Value.GetStateEntity(criteria)

    End Function

    Public Sub PerformDatabaseMigrations()

        _utilitiesProcessor.Value.PerformDatabaseMigrations()

    End Sub

    ''' <summary>
    ''' Sets the option.
    ''' </summary>
    ''' <param name="criteria">The criteria identifying the option to set.</param>
    Public Sub SetOption(criteria As OptionCriteria)

        Argument.IsNotNull(criteria, "criteria")
        Argument.IsNotNullOrWhiteSpace(criteria.OptionKey, "criteria.optionKey")

        _utilitiesProcessor.Value.SetOption(criteria)

    End Sub

    ''' <summary>
    ''' Updates the docu pro server info.
    ''' </summary>
    ''' <param name="args">The args.</param>
    Public Sub UpdateDocuProServerInfo(args As DPServerInfoArgs)

        _utilitiesProcessor.Value.UpdateDocuProServerInfo(args)

    End Sub

    ''' <summary>
    ''' Updates the workestation details.
    ''' </summary>
    ''' <param name="docuProVersion">The docu pro version.</param>
    Public Sub UpdateWorkstationDetails(docuProVersion As String)

        Argument.IsNotNullOrWhiteSpace(docuProVersion, "DocuProVersion")
        _utilitiesProcessor.Value.UpdateWorkstationDetails(docuProVersion)

    End Sub


    ''' <summary>
    ''' Initializes the processors.
    ''' </summary>
    Private Sub _InitializeProcessors()

        ' The two processors are created independently, so a method that touches only the
        ' utilities processor never creates the security processor.
        _utilitiesProcessor = New Lazy(Of UtilitiesProcesor)(Function() _LoadUtilitiesProcessor)
        _securityProcessor = New Lazy(Of SecurityProcessor)(Function() _LoadSecurityProcessor)

    End Sub

    ''' <summary>
    ''' Loads the utilities processor.
    ''' </summary>
    Private Function _LoadUtilitiesProcessor() As UtilitiesProcesor

        ' An empty, Nothing or whitespace connection string, including the one left by New(),
        ' selects the default connection.
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return New UtilitiesProcesor()
        Else
            Return New UtilitiesProcesor(_connectionString)
        End If

    End Function

    ''' <summary>
    ''' Loads the security processor.
    ''' </summary>
    Private Function _LoadSecurityProcessor() As SecurityProcessor

        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return New SecurityProcessor
        Else
            Return New SecurityProcessor(_connectionString)
        End If

    End Function

End Class
