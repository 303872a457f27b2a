''' <summary>
''' Checks UtilitiesService against the fixture database and the local machine. The areas covered
''' are global and per-user options, start-page settings and permissions, event logging, database
''' dumps, migrations on a fresh database, export profiles, hashing and decryption, name splitting,
''' page ranges, states, licensing, and server and workstation records. Options are written with
''' SetOption through the Opt helper and then read back in several forms. Later assertions in a test
''' often depend on rows written earlier in that same test.
''' </summary>
Public Class UtilitiesServiceTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _db As DatabaseFixture
    Private ReadOnly _service As UtilitiesService

    Public Sub New(db As DatabaseFixture)
        _db = db
        _service = New UtilitiesService(db.ConnectionString)
    End Sub

    ''' <summary>
    ''' Builds option criteria for the calls below. Leaving userId as Nothing targets the global
    ''' option instead of a per-user one.
    ''' </summary>
    Private Shared Function Opt(key As String, Optional value As String = Nothing, Optional userId As Integer? = Nothing) As OptionCriteria
        Return New OptionCriteria With {.OptionKey = key, .OptionValue = value, .UserId = userId}
    End Function

    <Fact>
    Public Sub Options_AreStoredGloballyAndPerUser()
        _service.SetOption(Opt("color", "blue"))
        ' The same key is stored separately for user 7 without changing the global value.
        _service.SetOption(Opt("color", "true", 7))

        Assert.Equal("blue", _service.GetGlobalOption("color"))
        Assert.Equal("true", _service.GetOption(Opt("color", userId:=7)))
        ' The stored text "true" reads as True.
        Assert.True(_service.GetBooleanOption(Opt("color", userId:=7)))
        ' User 8 has no own row, and the check reports False even though a global "color" exists,
        ' so existence is checked per user.
        Assert.False(_service.DoesOptionExist(Opt("color", userId:=8)))
        ' A missing option reads as String.Empty, not Nothing.
        Assert.Equal(String.Empty, _service.GetOption(Opt("unset")))
        ' When the option is missing, the boolean read returns the fallback given in the criteria.
        Assert.True(_service.GetBooleanOption(New OptionCriteria With {.OptionKey = "unset", .BooleanReturnValueIfOptionDoesntExist = True}))
        ' A whitespace-only key is refused. Nothing criteria are refused too (below).
        Assert.ThrowsAny(Of ArgumentException)(Sub() _service.SetOption(Opt(" ")))
        Assert.ThrowsAny(Of ArgumentException)(Sub() _service.GetBooleanOption(Nothing))
    End Sub

    <Fact>
    Public Sub StartPage_ReadsLabelsAndPermissions()
        Dim userId As Integer = _db.Query(Of Integer)("INSERT INTO users (user_name) VALUES ('clerk') RETURNING user_id")(0)
        Dim roleId As Integer = _db.Query(Of Integer)("INSERT INTO roles (role_name) VALUES ('viewer') RETURNING role_id")(0)
        ' The positional inserts give the user the role and the role the 'view_res' permission.
        ' That permission alone turns on the restricted-documents flag asserted below.
        _db.Query(Of Integer)("INSERT INTO user_roles VALUES (@userId, @roleId); INSERT INTO role_permissions VALUES (@roleId, 'view_res')", New With {userId, roleId})
        _service.SetOption(Opt("legal_custom2_label", "Lot"))
        ' "1" shows the second custom label. The first is left unset and reads as "Custom 1",
        ' hidden.
        _service.SetOption(Opt("show_custom2", "1"))
        _service.SetOption(Opt("max_locate_docs", "30"))

        Dim info = _service.GetStartPageInitializationInfo(userId)
        Assert.True(info.CanViewRestrictedDocuments)
        Assert.False(info.CanViewNonValidatedDocuments)
        Assert.Equal({"Custom 1", "Lot"}, {info.CustomLegalLabel1, info.CustomLegalLabel2})
        Assert.Equal({False, True}, {info.ShowCustomLegalLabel1, info.ShowCustomLegalLabel2})
        ' A stored value of 30 is not used and 400 comes back, while 250 below is returned as
        ' stored.
        Assert.Equal(400, info.MaxRecords)
        _service.SetOption(Opt("max_locate_docs", "250"))
        Assert.Equal(250, _service.GetStartPageInitializationInfo(userId).MaxRecords)
    End Sub

    <Fact>
    Public Sub AddEventLog_StoresWhoWhatAndWhen()
        _service.AddEventLog(New EventLogArgs With {.UserId = 3, .EventDescription = "Printed 1-3"})
        Dim logged = _db.Query(Of (EventDescription As String, EventDate As Date))("SELECT event_description, event_date FROM event_log WHERE user_id = 3").Single()
        Assert.Equal("Printed 1-3", logged.EventDescription)
        ' The service stamps the date itself. The check allows five minutes either side of local
        ' time.
        Assert.InRange(logged.EventDate, Date.Now.AddMinutes(-5), Date.Now.AddMinutes(5))
    End Sub

    <Fact>
    Public Sub BackupDatabase_WritesADumpNamedForDatabaseAndVersion()
        ' A unique folder that does not exist yet. GetFiles below succeeds only because the backup
        ' creates it.
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim database As String = New NpgsqlConnectionStringBuilder(_db.ConnectionString).Database
        _service.BackupDatabase(folder, database, "9.1")
        Dim backup As String = IO.Directory.GetFiles(folder).Single()
        ' The dump file name begins with the database name, then the version, each followed by an
        ' underscore.
        Assert.StartsWith($"{database}_9.1_", IO.Path.GetFileName(backup))
        ' "PGDMP" is the header that opens a pg_dump custom-format archive.
        Assert.Equal("PGDMP", Encoding.ASCII.GetString(IO.File.ReadAllBytes(backup), 0, 5))
        Assert.Throws(Of InvalidOperationException)(Sub() _service.BackupDatabase(folder, "no_such_database", "9.1"))
        IO.Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub Migrations_RunOnceOnAnEmptyDatabase()
        ' CreateDatabase provides a new, empty database, so no migration has run yet.
        Dim service As New UtilitiesService(_db.CreateDatabase())
        ' Each embedded resource ending in ".sql" counts as one migration script.
        Dim scripts As Integer = GetType(Processors.UtilitiesProcesor).Assembly.GetManifestResourceNames().Count(Function(name) name.EndsWith(".sql"))
        Assert.Equal(scripts, service.GetPendingMigrationsCount())
        Assert.Equal(0, service.GetNumberOfMigrationsRan())
        service.PerformDatabaseMigrations()
        ' The second run finds nothing pending, so the count stays at the number of scripts
        ' instead of doubling.
        service.PerformDatabaseMigrations()
        Assert.Equal(scripts, service.GetNumberOfMigrationsRan())
        Assert.Equal(0, service.GetPendingMigrationsCount())
    End Sub

    <Fact>
    Public Sub ExportProfile_IsCopiedListedAndDeleted()
        Dim sourceId As Integer = _db.Query(Of Integer)("INSERT INTO export_profiles (profile_name, workstation_name, profile_settings) VALUES ('Daily', 'WS1', 'csv') RETURNING export_profile_id")(0)
        ' Copying under the same name is allowed because the copy belongs to a different
        ' workstation.
        Dim newId As Integer = _service.CopyExportProfile(New CopyExportProfileArgs With {.ProfileId = sourceId, .NewProfileName = "Daily", .WorkstationName = "WS2"})

        Assert.True(_service.DoesExportProfileExistForWorkstation("Daily", "WS2"))
        ' The copy carries the source's profile_settings.
        Assert.Equal("csv", _db.Query(Of String)("SELECT profile_settings FROM export_profiles WHERE export_profile_id = @newId", New With {newId}).Single())
        ' The combo items are filtered by workstation, and each item's Value is the profile id.
        Assert.Equal({newId}, _service.GetExportProfileComboBoxItems(New ExportProfileCriteria With {.WorkstationName = "WS2"}).Select(Function(item) item.Value))
        _service.DeleteExportProfile(newId)
        Assert.False(_service.DoesExportProfileExistForWorkstation("Daily", "WS2"))
    End Sub

    <Fact>
    Public Sub HashAndDecryptString()
        ' Hash is deterministic and case-sensitive.
        Assert.Equal(_service.Hash("secret"), _service.Hash("secret"))
        Assert.NotEqual(_service.Hash("secret"), _service.Hash("Secret"))

        ' DecryptString reads its passphrase from this environment variable, which stays set for
        ' the rest of the process.
        Environment.SetEnvironmentVariable(Processors.UtilitiesProcesor.EncryptionKeyVariable, "passphrase")
        Using cipher As Aes = Aes.Create()
            cipher.Key = SHA256.HashData(Encoding.UTF8.GetBytes("passphrase"))
            ' The expected input is the AES key taken as the SHA-256 of the passphrase, with the
            ' IV placed before the CBC ciphertext and the result Base64-encoded.
            Dim encrypted = cipher.IV.Concat(cipher.EncryptCbc(Encoding.UTF8.GetBytes("hello"), cipher.IV)).ToArray()
            Assert.Equal("hello", _service.DecryptString(Convert.ToBase64String(encrypted)))
        End Using
        ' Whitespace-only input is refused before any decoding.
        Assert.ThrowsAny(Of ArgumentException)(Sub() _service.DecryptString(" "))
    End Sub

    <Theory>
    <InlineData("John Q Public Jr", NameFormats.FirstMiddleLastSuffix)>
    <InlineData("Public, John Q Jr", NameFormats.LastCommaFirstMiddleSuffix)>
    <InlineData("Public John Q Jr", NameFormats.LastCommaFirstMiddleSuffix)>
    Public Sub Names_AreSplitByFormat(fullName As String, format As NameFormats)
        Assert.Equal({"John", "Q", "Public", "Jr"}, {_service.GetFirstNameFromFullNameString(fullName, format), _service.GetMiddleNameFromFullNameString(fullName, format),
                     _service.GetLastNameFromFullNameString(fullName, format), _service.GetSuffixFromFullNameString(fullName, format)})
    End Sub

    <Fact>
    Public Sub PageRanges()
        ' Pages are sorted and consecutive runs collapse: {5, 2, 1, 3} becomes 1, 2, 3 and 5,
        ' written "1-3,5".
        Assert.Equal("1-3,5", _service.GetPageRangeDisplayString(New List(Of Integer) From {5, 2, 1, 3}))
        ' Spaces after commas are tolerated. The second argument is the document's page count.
        Assert.Equal({1, 2, 3, 5}, _service.InterpretPageRange("1-3, 5", 10))
        Assert.Equal({1, 2, 3, 5}, _service.ParsePrintRangeStringIntoPagesToPrint("5,1-3", 10).PagesToPrint)
        For Each invalid As String In {"9-11", "x"}
            ' "9-11" runs past the 10 pages and "x" is not a number. Both give an invalid result
            ' with a message instead of throwing.
            Dim result = _service.ParsePrintRangeStringIntoPagesToPrint(invalid, 10)
            Assert.False(result.IsValid)
            Assert.NotEmpty(result.ErrorMessage)
        Next
    End Sub

    <Fact>
    Public Sub States_AreSeededAndFound()
        ' The database is seeded with 51 entries.
        Assert.Equal(51, _service.GetStatesForSelection(False).Count)
        ' Abbreviation lookup ignores case.
        Dim texas = _service.GetStateEntity(New StateCriteria With {.StateAbbreviation = "tx"})
        Assert.Equal("Texas", texas.StateName)
        ' When both are given, StateId wins over the abbreviation.
        Assert.Equal("TX", _service.GetStateEntity(New StateCriteria With {.StateId = texas.StateId, .StateAbbreviation = "NY"}).StateAbbreviation)
    End Sub

    <Fact>
    Public Sub Licensing_RefusesMissingWrongAndExpiredLicences()
        ' Both rows carry the same license_key. The unexpired 'titles' row is refused as well, so
        ' a valid expiration date alone does not license a module.
        _db.Query(Of Integer)("INSERT INTO licenses (module_key, server_name, database_name, expiration_date, license_key) VALUES " &
                              "('titles', 'SRV', 'db', current_date + 30, 'bm90IGEgc2lnbmF0dXJl'), ('vault', 'SRV', 'db', current_date - 1, 'bm90IGEgc2lnbmF0dXJl')")
        Assert.False(_service.IsLicensedFor("titles", "SRV", "db"))
        Assert.False(_service.IsLicensedFor("vault", "SRV", "db"))

        ' With no override option set, 0 days remain.
        Assert.Equal(0, _service.GetOverrideDaysRemaining())
        _service.SetOption(Opt("override_expiration_date", Date.Today.AddDays(5).ToString("yyyy-MM-dd")))
        ' An override date five days ahead gives 5.
        Assert.Equal(5, _service.GetOverrideDaysRemaining())
        _service.SetOption(Opt("override_expiration_date", Date.Today.AddDays(-5).ToString("yyyy-MM-dd")))
        ' A past override date gives 0, not a negative count.
        Assert.Equal(0, _service.GetOverrideDaysRemaining())
    End Sub

    <Fact>
    Public Sub ServerAndWorkstationDetails_AreInsertedThenUpdated()
        _service.UpdateDocuProServerInfo(New DPServerInfoArgs With {.ServerName = "SRV", .DocuProVersion = "1.0"})
        ' A second call for the same server updates its row, which is why only "1.1" is found.
        _service.UpdateDocuProServerInfo(New DPServerInfoArgs With {.ServerName = "SRV", .DocuProVersion = "1.1"})
        _service.UpdateWorkstationDetails("2.0")
        _service.UpdateWorkstationDetails("2.1")
        Assert.Equal({"1.1"}, _db.Query(Of String)("SELECT docupro_version FROM server_info"))
        ' Workstation rows are keyed by the current machine name, and the second call likewise
        ' replaces the version.
        Assert.Equal({"2.1"}, _db.Query(Of String)("SELECT docupro_version FROM workstations WHERE workstation_name = @MachineName", New With {Environment.MachineName}))
        ' An empty version is refused.
        Assert.ThrowsAny(Of ArgumentException)(Sub() _service.UpdateWorkstationDetails(""))
    End Sub

End Class
