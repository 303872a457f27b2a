''' <summary>
''' Options, event log, export profiles, states, licensing, migrations and the text helpers that
''' the application shares.
''' </summary>
Public Class UtilitiesProcesor
    Inherits BaseProcessor

    ''' <summary>The environment variable holding the passphrase of the application's symmetric encryption.</summary>
    Public Const EncryptionKeyVariable As String = "SERVICES_ENCRYPTION_KEY"

    ' The licence issuer's public key (P-256). A licence key is the issuer's signature over
    ' "module|server|database|yyyy-MM-dd"; only the issuer's private key, which is not here, makes one.
    Private Const LicenseKeyX As String = "D6369A2280A71C3B292054D9709592CA2882E95EB7DB8B75ECC75ED8C96EF60F"
    Private Const LicenseKeyY As String = "B166D3F7C19BFCBEA0988DEF5F5D08C5196D7B29D5733A7D8FEF6B9530C2B1F6"
    Private Const OverrideExpirationOptionKey As String = "override_expiration_date"
    Private Const MigrationResourcePrefix As String = "Migrations."
    Private Shared ReadOnly NameSuffixes As String() = {"JR", "SR", "II", "III", "IV", "V"}

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

#Region "Event log, backup, server and workstation"

    Public Sub AddEventLog(eventLogArgs As EventLogArgs)
        Execute("INSERT INTO event_log (user_id, event_description) VALUES (@UserId, @EventDescription)", eventLogArgs)
    End Sub

    ''' <summary>
    ''' Writes a pg_dump backup of the database into uncInstallPath, named after the database,
    ''' the version and the time.
    ''' </summary>
    Public Sub BackupDatabase(uncInstallPath As String, databaseName As String, docuproVersion As String)
        Dim builder As New NpgsqlConnectionStringBuilder(ConnectionString)
        Directory.CreateDirectory(uncInstallPath)
        Dim backupFile As String = Path.Combine(uncInstallPath, $"{databaseName}_{docuproVersion}_{Date.Now:yyyyMMddHHmmss}.backup")
        Dim startInfo As New ProcessStartInfo("pg_dump") With {.RedirectStandardError = True}
        For Each dumpArgument As String In {"--format=custom", "--no-password", "--file=" & backupFile, "--host=" & builder.Host,
                                            "--port=" & builder.Port, "--username=" & builder.Username, "--dbname=" & databaseName}
            startInfo.ArgumentList.Add(dumpArgument)
        Next
        If builder.Password IsNot Nothing Then startInfo.Environment("PGPASSWORD") = builder.Password
        Using dump As Process = Process.Start(startInfo)
            Dim errors As String = dump.StandardError.ReadToEnd()
            dump.WaitForExit()
            If dump.ExitCode <> 0 Then Throw New InvalidOperationException("The backup failed: " & errors)
        End Using
    End Sub

    Public Sub UpdateDocuProServerInfo(args As DPServerInfoArgs)
        Execute("INSERT INTO server_info (server_name, docupro_version) VALUES (@ServerName, @DocuProVersion) " &
            "ON CONFLICT (server_name) DO UPDATE SET docupro_version = EXCLUDED.docupro_version, updated_on = now()", args)
    End Sub

    ''' <summary>
    ''' Stores this workstation's name, version and operating system.
    ''' </summary>
    Public Sub UpdateWorkstationDetails(docuProVersion As String)
        Execute("INSERT INTO workstations (workstation_name, docupro_version, os_version) VALUES (@workstationName, @docuProVersion, @osVersion) " &
            "ON CONFLICT (workstation_name) DO UPDATE SET docupro_version = EXCLUDED.docupro_version, os_version = EXCLUDED.os_version, updated_on = now()",
            New With {.workstationName = Environment.MachineName, docuProVersion, .osVersion = Environment.OSVersion.VersionString})
    End Sub

#End Region

#Region "Export profiles"

    ''' <summary>
    ''' Copies a profile's settings to a new profile for the given workstation; 0 when the profile is not found.
    ''' </summary>
    Public Function CopyExportProfile(copyExportProfileArgs As CopyExportProfileArgs) As Integer
        Return ExecuteScalar(Of Integer)(
            "INSERT INTO export_profiles (profile_name, workstation_name, profile_settings) " &
            "SELECT @NewProfileName, @WorkstationName, profile_settings FROM export_profiles WHERE export_profile_id = @ProfileId " &
            "RETURNING export_profile_id", copyExportProfileArgs)
    End Function

    Public Sub DeleteExportProfile(profileId As Integer)
        Execute("DELETE FROM export_profiles WHERE export_profile_id = @profileId", New With {profileId})
    End Sub

    Public Function DoesExportProfileExistForWorkstation(profileName As String, workstationName As String) As Boolean
        Return ExecuteScalar(Of Boolean)(
            "SELECT EXISTS (SELECT 1 FROM export_profiles WHERE profile_name = @profileName AND workstation_name = @workstationName)",
            New With {profileName, workstationName})
    End Function

    Public Function GetExportProfileComboBoxItems(criteria As ExportProfileCriteria) As List(Of StandardComboBoxItem)
        Return Query(Of StandardComboBoxItem)(
            "SELECT profile_name AS display_text, export_profile_id AS value FROM export_profiles " &
            "WHERE @WorkstationName::text IS NULL OR workstation_name = @WorkstationName ORDER BY profile_name", criteria)
    End Function

#End Region

#Region "Encryption"

    ''' <summary>
    ''' Decrypts Base64 text made of a 16-byte IV followed by AES-CBC cipher text, keyed with the
    ''' SHA-256 of the passphrase in SERVICES_ENCRYPTION_KEY.
    ''' </summary>
    Public Function DecryptString(encryptedString As String) As String
        Dim passphrase As String = Environment.GetEnvironmentVariable(EncryptionKeyVariable)
        If String.IsNullOrEmpty(passphrase) Then Throw New InvalidOperationException("No encryption key: set " & EncryptionKeyVariable & ".")
        Dim data() As Byte = Convert.FromBase64String(encryptedString)
        Using cipher As Aes = Aes.Create()
            cipher.Key = SHA256.HashData(Encoding.UTF8.GetBytes(passphrase))
            Return Encoding.UTF8.GetString(cipher.DecryptCbc(data.Skip(16).ToArray(), data.Take(16).ToArray()))
        End Using
    End Function

    ''' <summary>
    ''' The SHA-256 hash of the text, as hexadecimal.
    ''' </summary>
    Public Function Hash(textToEncrypt As String) As String
        Return Convert.ToHexString(SHA256.HashData(Encoding.UTF8.GetBytes(textToEncrypt)))
    End Function

#End Region

#Region "Options"

    ''' <summary>
    ''' The stored value, or String.Empty when the option is not stored.
    ''' </summary>
    Public Function GetOption(criteria As OptionCriteria) As String
        Return If(_ReadOption(criteria).FirstOrDefault(), String.Empty)
    End Function

    ''' <summary>
    ''' True for a stored "true", "1", "y" or "yes" in any case; an unset option gives
    ''' criteria.BooleanReturnValueIfOptionDoesntExist.
    ''' </summary>
    Public Function GetBooleanOption(criteria As OptionCriteria) As Boolean
        Dim values As List(Of String) = _ReadOption(criteria)
        If values.Count = 0 Then Return criteria.BooleanReturnValueIfOptionDoesntExist
        Return {"TRUE", "1", "Y", "YES"}.Contains(If(values(0), String.Empty).Trim().ToUpperInvariant())
    End Function

    Public Function DoesOptionExist(criteria As OptionCriteria) As Boolean
        Return _ReadOption(criteria).Count > 0
    End Function

    Public Sub SetOption(criteria As OptionCriteria)
        Execute("INSERT INTO options (option_key, user_id, option_value) VALUES (@OptionKey, @UserId, @OptionValue) " &
            "ON CONFLICT (option_key, COALESCE(user_id, 0)) DO UPDATE SET option_value = EXCLUDED.option_value", criteria)
    End Sub

    ''' <summary>
    ''' The option's stored value, one item when stored; a criteria without UserId reads the global option.
    ''' </summary>
    Private Function _ReadOption(criteria As OptionCriteria) As List(Of String)
        Return Query(Of String)(
            "SELECT option_value FROM options WHERE option_key = @OptionKey AND user_id IS NOT DISTINCT FROM @UserId",
            New With {criteria.OptionKey, criteria.UserId})
    End Function

#End Region

#Region "Names"

    Public Function GetFirstNameFromFullNameString(fullName As String, nameFormat As NameFormats) As String
        Return _SplitName(fullName, nameFormat)(0)
    End Function

    Public Function GetMiddleNameFromFullNameString(fullName As String, nameFormat As NameFormats) As String
        Return _SplitName(fullName, nameFormat)(1)
    End Function

    Public Function GetLastNameFromFullNameString(fullName As String, nameFormat As NameFormats) As String
        Return _SplitName(fullName, nameFormat)(2)
    End Function

    Public Function GetSuffixFromFullNameString(fullName As String, nameFormat As NameFormats) As String
        Return _SplitName(fullName, nameFormat)(3)
    End Function

    ''' <summary>
    ''' Splits a full name into first, middle, last and suffix (blank where missing). Without a
    ''' comma, a LastCommaFirstMiddleSuffix name takes its first word as the last name.
    ''' </summary>
    Private Shared Function _SplitName(fullName As String, nameFormat As NameFormats) As String()
        Dim lastName As String = String.Empty
        Dim rest As String = If(fullName, String.Empty)
        Dim commaAt As Integer = rest.IndexOf(","c)
        If nameFormat = NameFormats.LastCommaFirstMiddleSuffix AndAlso commaAt >= 0 Then
            lastName = rest.Substring(0, commaAt).Trim()
            rest = rest.Substring(commaAt + 1)
        End If
        Dim words As New List(Of String)(rest.Split(" "c, StringSplitOptions.RemoveEmptyEntries))
        Dim suffix As String = String.Empty
        If words.Count > 1 AndAlso NameSuffixes.Contains(words.Last().TrimEnd("."c).ToUpperInvariant()) Then
            suffix = words.Last()
            words.RemoveAt(words.Count - 1)
        End If
        If nameFormat = NameFormats.LastCommaFirstMiddleSuffix AndAlso commaAt < 0 AndAlso words.Count > 0 Then
            lastName = words(0)
            words.RemoveAt(0)
        ElseIf nameFormat = NameFormats.FirstMiddleLastSuffix AndAlso words.Count > 1 Then
            lastName = words.Last()
            words.RemoveAt(words.Count - 1)
        End If
        Return {If(words.FirstOrDefault(), String.Empty), String.Join(" ", words.Skip(1)), lastName, suffix}
    End Function

#End Region

#Region "Page ranges"

    ''' <summary>
    ''' Joins runs of following pages, e.g. 1,2,3,5 gives "1-3,5".
    ''' </summary>
    Public Function GetPageRangeDisplayString(pages As List(Of Integer)) As String
        Dim sorted As List(Of Integer) = pages.Distinct().OrderBy(Function(page) page).ToList()
        Dim parts As New List(Of String)
        Dim runStart As Integer = 0
        For index As Integer = 0 To sorted.Count - 1
            If index = sorted.Count - 1 OrElse sorted(index + 1) <> sorted(index) + 1 Then
                parts.Add(If(index > runStart, $"{sorted(runStart)}-{sorted(index)}", CStr(sorted(index))))
                runStart = index + 1
            End If
        Next
        Return String.Join(",", parts)
    End Function

    ''' <summary>
    ''' The pages of the range, or an empty list when the range is invalid.
    ''' </summary>
    Public Function InterpretPageRange(printRange As String, maxPages As Integer) As List(Of Integer)
        Return ParsePrintRangeStringIntoPagesToPrint(printRange, maxPages).PagesToPrint
    End Function

    ''' <summary>
    ''' Reads pages and ranges separated by commas, e.g. "1-3,5", into sorted pages; a part that is
    ''' not a page or range, or a page past maxPages, makes the result invalid.
    ''' </summary>
    Public Function ParsePrintRangeStringIntoPagesToPrint(printRange As String, maxPages As Integer) As ParsePrintRangeResults
        Dim results As New ParsePrintRangeResults()
        Dim pages As New SortedSet(Of Integer)
        For Each part As String In If(printRange, String.Empty).Split(","c)
            Dim bounds() As String = part.Split("-"c)
            Dim firstPage, lastPage As Integer
            If bounds.Length > 2 OrElse Not Integer.TryParse(bounds(0), firstPage) OrElse
               Not Integer.TryParse(bounds(bounds.Length - 1), lastPage) OrElse firstPage < 1 OrElse lastPage < firstPage Then
                results.ErrorMessage = $"'{part.Trim()}' is not a page or a range of pages."
                Return results
            End If
            If lastPage > maxPages Then
                results.ErrorMessage = $"Page {lastPage} is past the last page, {maxPages}."
                Return results
            End If
            For page As Integer = firstPage To lastPage
                pages.Add(page)
            Next
        Next
        results.IsValid = True
        results.PagesToPrint = pages.ToList()
        Return results
    End Function

#End Region

#Region "Migrations"

    Public Function GetPendingMigrationsCount() As Integer
        Using connection = OpenConnection()
            Return _MigrationScripts().Except(_MigrationsRan(connection)).Count()
        End Using
    End Function

    Public Function GetNumberOfMigrationsRan() As Integer
        Using connection = OpenConnection()
            Return _MigrationsRan(connection).Count
        End Using
    End Function

    ''' <summary>
    ''' Runs each embedded script not yet recorded in the migrations table, in name order, each in
    ''' its own transaction with its record.
    ''' </summary>
    Public Sub PerformDatabaseMigrations()
        Using connection = OpenConnection()
            connection.Execute("CREATE TABLE IF NOT EXISTS migrations (migration_name text PRIMARY KEY, ran_on timestamp NOT NULL DEFAULT now())")
            For Each migrationName As String In _MigrationScripts().Except(_MigrationsRan(connection))
                Using transaction = connection.BeginTransaction()
                    Using reader As New StreamReader(GetType(UtilitiesProcesor).Assembly.GetManifestResourceStream(MigrationResourcePrefix & migrationName))
                        connection.Execute(reader.ReadToEnd(), transaction:=transaction)
                    End Using
                    connection.Execute("INSERT INTO migrations (migration_name) VALUES (@migrationName)", New With {migrationName}, transaction)
                    transaction.Commit()
                End Using
            Next
        End Using
    End Sub

    Private Shared Function _MigrationScripts() As List(Of String)
        Return GetType(UtilitiesProcesor).Assembly.GetManifestResourceNames().
            Where(Function(name) name.StartsWith(MigrationResourcePrefix)).
            Select(Function(name) name.Substring(MigrationResourcePrefix.Length)).
            OrderBy(Function(name) name, StringComparer.Ordinal).ToList()
    End Function

    Private Shared Function _MigrationsRan(connection As NpgsqlConnection) As List(Of String)
        If Not connection.ExecuteScalar(Of Boolean)("SELECT to_regclass('migrations') IS NOT NULL") Then Return New List(Of String)
        Return connection.Query(Of String)("SELECT migration_name FROM migrations").ToList()
    End Function

#End Region

#Region "States"

    Public Function GetStatesForSelection(includeBlankEntry As Boolean) As List(Of StandardComboBoxItem)
        Return SelectionItems("SELECT state_abbreviation AS display_text, state_id AS value FROM states ORDER BY state_abbreviation", Nothing, includeBlankEntry)
    End Function

    ''' <summary>
    ''' The state with criteria.StateId when it has a value, else with the abbreviation; Nothing when none.
    ''' </summary>
    Public Function GetStateEntity(criteria As StateCriteria) As StateEntity
        Return Query(Of StateEntity)("SELECT state_id, state_abbreviation, state_name FROM states WHERE " &
                                     If(criteria.StateId.HasValue, "state_id = @StateId", "state_abbreviation = upper(@StateAbbreviation)"), criteria).FirstOrDefault()
    End Function

#End Region

#Region "Users"

    ''' <summary>
    ''' The id of the user that the application itself acts as; 0 when none is stored.
    ''' </summary>
    Public Function GetSystemUserId() As Integer
        Return ExecuteScalar(Of Integer)("SELECT user_id FROM users WHERE is_system_user ORDER BY user_id LIMIT 1")
    End Function

#End Region

#Region "Licensing"

    ''' <summary>
    ''' True when a stored licence for this module, server and database has not expired and its
    ''' key is the issuer's signature over its terms.
    ''' </summary>
    Public Function IsLicensedFor(moduleKey As String, server As String, database As String) As Boolean
        Dim licenses = Query(Of (SignedText As String, LicenseKey As String))(
            "SELECT module_key || '|' || server_name || '|' || database_name || '|' || to_char(expiration_date, 'YYYY-MM-DD'), license_key " &
            "FROM licenses WHERE lower(module_key) = lower(@moduleKey) AND lower(server_name) = lower(@server) " &
            "AND lower(database_name) = lower(@database) AND expiration_date >= current_date",
            New With {moduleKey, server, database})
        Return licenses.Any(Function(license) _IsLicenseKeyValid(license.SignedText, license.LicenseKey))
    End Function

    ''' <summary>
    ''' Whole days from today to the stored override expiry date; 0 when it is unset or past.
    ''' </summary>
    Public Function GetOverrideDaysRemaining() As Integer
        Dim expiration As Date
        Dim stored As String = GetOption(New OptionCriteria With {.OptionKey = OverrideExpirationOptionKey})
        If Not Date.TryParse(stored, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, expiration) Then Return 0
        Return Math.Max(0, (expiration.Date - Date.Today).Days)
    End Function

    Private Shared Function _IsLicenseKeyValid(signedText As String, licenseKey As String) As Boolean
        Dim signature() As Byte
        Try
            signature = Convert.FromBase64String(licenseKey)
        Catch ex As FormatException
            Return False
        End Try
        Dim issuerKey As New ECParameters With {
            .Curve = ECCurve.NamedCurves.nistP256,
            .Q = New ECPoint With {.X = Convert.FromHexString(LicenseKeyX), .Y = Convert.FromHexString(LicenseKeyY)}}
        Using verifier As ECDsa = ECDsa.Create(issuerKey)
            Return verifier.VerifyData(Encoding.UTF8.GetBytes(signedText), signature, HashAlgorithmName.SHA256)
        End Using
    End Function

#End Region

End Class
