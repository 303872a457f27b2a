''' <summary>
''' Integration tests for MarriageLicenseService, TitlesService and TorrensCertificateService, run
''' against the fixture's shared migrated database. Several checks rely on lookup rows the migrated
''' database already holds: marriage field types, end reasons, states, races and Torrens certificate
''' types. Titles, liens and marriage licenses are seeded with raw SQL, or through the fixture's
''' AddDocuments for the lien documents. Each test then compares the services' results with those
''' known rows.
''' </summary>
Public Class MarriageTitleServiceTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _db As DatabaseFixture
    Private ReadOnly _marriage As MarriageLicenseService

    Public Sub New(db As DatabaseFixture)
        _db = db
        _marriage = New MarriageLicenseService(db.ConnectionString)
    End Sub

    <Fact>
    Public Sub MarriageFieldSettings_AreStoredAndRead()
        Dim field As New MarriageStateFieldEntity With {.MarriageState = MarriageStates.Texas, .ValidationContext = FieldValidationContexts.MarriageSettings, .FieldName = "BirthPlace", .MarriageFieldTypeId = 1}
        ' The same field is saved twice, the second time with IsRequired set. Exactly one required
        ' field is stored afterwards, so saving updates instead of duplicating.
        _marriage.UpdateMarriageLicenseSettings(New List(Of MarriageStateFieldEntity) From {field})
        field.IsRequired = True
        _marriage.UpdateMarriageLicenseSettings(New List(Of MarriageStateFieldEntity) From {field})
        Dim info = _marriage.GetMarriageFieldValidationSettingsInitializationInfo(MarriageStates.Texas)
        Assert.Equal({"Text", "Date", "Number", "Yes/No"}, info.MarriageFieldTypes.Select(Function(item) item.DisplayText))
        Assert.True(info.MarriageFields.Single().IsRequired)
        ' Settings saved for Texas are not returned for Colorado.
        Assert.Empty(_marriage.GetMarriageFieldsForState(MarriageStates.Colorado, FieldValidationContexts.MarriageSettings))
    End Sub

    <Fact>
    Public Sub MarriageLookups_FindByIdOrText()
        ' Lookups by text ignore case: "divorce", "tx" and "ASIAN" find Divorce, Texas and Asian.
        Dim divorce = _marriage.GetMarriageEndReasonEntity(New MarriageEndReasonCriteria With {.EndReasonDescription = "divorce"})
        Assert.Equal("Divorce", _marriage.GetMarriageEndReasonEntity(New MarriageEndReasonCriteria With {.EndReasonId = divorce.MarriageEndReasonId}).EndReasonDescription)
        Assert.Equal("Texas", _marriage.GetMarriageStateEntity(New StateCriteria With {.StateAbbreviation = "tx"}).StateName)
        Assert.Equal("Asian", _marriage.GetMarriageRaceEntity(New MarriageRaceCriteria With {.RaceDescription = "ASIAN"}).RaceDescription)
        Assert.ThrowsAny(Of ArgumentException)(Function() _marriage.GetMarriageRaceEntity(New MarriageRaceCriteria With {.MarriageRaceId = 0}))

        ' Both an abbreviation and a full name map to a state, whatever the case. A name with no
        ' match, Ohio, gives Standard, and an empty string throws.
        Assert.Equal((MarriageStates.Missouri, MarriageStates.Colorado, MarriageStates.Standard),
                     (_marriage.GetMarriageStateFromString("MO"), _marriage.GetMarriageStateFromString("colorado"), _marriage.GetMarriageStateFromString("Ohio")))
        Assert.ThrowsAny(Of ArgumentException)(Function() _marriage.GetMarriageStateFromString(""))
        _db.Query(Of Integer)("INSERT INTO marriage_licenses (master_control_number) VALUES ('MC-1')")
        Assert.Equal((True, False), (_marriage.IsMasterControlNumberUsed("MC-1"), _marriage.IsMasterControlNumberUsed("MC-2")))
    End Sub

    <Fact>
    Public Sub TitlesAndLiens_AreNumberedListedAndReleased()
        Dim titles As New TitlesService(_db.ConnectionString)
        ' With no titles stored yet, the next title number is "1".
        Assert.Equal("1", titles.GetNextTitleNumber(False))
        Dim ids = _db.AddDocuments("T-1", "T-2")
        Dim titleId As Integer = _db.Query(Of Integer)("INSERT INTO titles (title_number) VALUES ('1233') RETURNING title_id").Single()
        _db.Query(Of Integer)("INSERT INTO liens (title_id, lien_holder, document_id) VALUES (@titleId, 'Bank', @lienDocument), (@titleId, 'Credit union', @lienDocument)",
                              New With {titleId, .lienDocument = ids(0)})
        ' With title 1233 stored, the next number is 1234, written with a thousands separator when
        ' the flag is True.
        Assert.Equal(("1234", "1,234"), (titles.GetNextTitleNumber(False), titles.GetNextTitleNumber(True)))
        ' The check ignores the title whose id is passed: 1233 exists when checked with 0 but not
        ' with its own id.
        Assert.Equal((True, False), (titles.DoesTitleNumberExist("1233", 0), titles.DoesTitleNumberExist("1233", titleId)))

        Dim liens = titles.GetLiens(New LienCriteria With {.TitleId = titleId})
        ' Only the first lien, Bank, is terminated, using document T-2. Credit union is left as
        ' the one unreleased lien, both by its document and overall.
        titles.TerminateAndReleaseLiens(New LienTerminationArguments With {.Liens = liens.Take(1).ToList(), .TerminationDocumentId = ids(1)})
        Assert.Equal({"Credit union"}, titles.GetTitlesWithUnreleasedLiensByDocumentID(ids(0)).Select(Function(lien) lien.LienHolder))
        Assert.Equal({"Credit union"}, titles.GetLiens(New LienCriteria With {.UnreleasedOnly = True}).Select(Function(lien) lien.LienHolder))
        ' An empty lien list and a document id of 0 must both throw an ArgumentException.
        Assert.ThrowsAny(Of ArgumentException)(Sub() titles.TerminateAndReleaseLiens(New LienTerminationArguments With {.TerminationDocumentId = ids(1)}))
        Assert.ThrowsAny(Of ArgumentException)(Sub() titles.GetTitlesWithUnreleasedLiensByDocumentID(0))
    End Sub

    <Fact>
    Public Sub TorrensCertificates_AreStoredAndTheirTypesRead()
        Dim torrens As New TorrensCertificateService(_db.ConnectionString)
        ' Exactly one certificate type of the possessory-title kind is expected in the migrated
        ' database. Its Value is the type id used below.
        Dim possessory = torrens.GetCertificateTypesForSelection(New TorrensCertificateLookupItemCriteria With {.InternalType = TorrensCertificateInternalTypes.CertificateOfPossessoryTitle}).Single()
        Assert.Equal(TorrensCertificateInternalTypes.CertificateOfPossessoryTitle, torrens.GetCertificateInternalTypeForCertificateType(possessory.Value))
        Dim certificate As New TorrensCertificateEntity With {.CertificateNumber = "C-100", .CertificateTypeId = possessory.Value}
        torrens.AddTorrensCertificateEntity(certificate)
        ' Adding the certificate fills in its new id.
        Assert.NotEqual(0, certificate.TorrensCertificateId)
        Assert.False(torrens.GetAutoDocumentIndexingOption())
        ' The option reads False until it is set to "Y", and True after.
        Call New UtilitiesService(_db.ConnectionString).SetOption(New OptionCriteria With {.OptionKey = "torrens_auto_document_indexing", .OptionValue = "Y"})
        Assert.True(torrens.GetAutoDocumentIndexingOption())
    End Sub

End Class
