''' <summary>
''' Checks the image, party, export, legal and business-registration services against a real
''' database supplied by the shared DatabaseFixture. xUnit builds a new instance of the class for
''' each test, so the constructor adds a fresh document for every test. Each test seeds rows for
''' that document with raw SQL through the fixture and then reads them back through the service it
''' covers. Most assertions are scoped to _documentId. The city and survey checks read whole tables,
''' so they expect only the rows this class inserts there.
''' </summary>
Public Class PartyLegalServiceTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _db As DatabaseFixture
    ''' <summary>
    ''' Id of the single document created for the current test instance; every insert in the class
    ''' hangs its rows off it.
    ''' </summary>
    Private ReadOnly _documentId As Integer

    Public Sub New(db As DatabaseFixture)
        _db = db
        ' AddDocuments returns the new ids, and Single both unwraps the one id and fails if the
        ' fixture did not create exactly one.
        _documentId = db.AddDocuments("E-1").Single()
    End Sub

    <Fact>
    Public Sub Images_AreListedInPageOrderAndMoved()
        Dim service As New ImageService(_db.ConnectionString)
        ' Page 2 is inserted before page 1, so the next assertion proves the listing is ordered by
        ' page_number and not by insertion order.
        _db.Query(Of Integer)("INSERT INTO images (document_id, page_number, relative_path, file_name) VALUES (@_documentId, 2, 'a', '2.tif'), (@_documentId, 1, 'a', '1.tif')", New With {_documentId})
        ' ImagePath joins relative_path and file_name with a slash, for example 'a' and '1.tif'
        ' give "a/1.tif".
        Assert.Equal({"a/1.tif", "a/2.tif"}, service.GetImagesByDocumentId(_documentId).Select(Function(image) image.ImagePath))
        ' Because of that ordering, index 0 is the page 1 image.
        Dim first As ImageEntity = service.GetImageEntitiesForDocument(_documentId)(0)
        first.IsPrivate = True
        service.UpdateImage(first)
        ' Moving the file after UpdateImage lets the last assertion show that the file and path
        ' update does not reset the private flag.
        service.UpdateImageFileAndPath(first.ImageId, "b", "one.tif")
        Assert.Equal("b/one.tif", service.GetPrintImageInfosForDocument(_documentId)(0).ImagePath)
        Assert.True(service.GetImagesByDocumentId(_documentId)(0).IsPrivate)
    End Sub

    <Fact>
    Public Sub PartiesAndExport_ListGrantorsAndGrantees()
        _db.Query(Of Integer)("INSERT INTO parties (document_id, party_type, party_name) VALUES (@_documentId, 1, 'Smith'), (@_documentId, 2, 'Jones'), (@_documentId, 1, 'Brown')", New With {_documentId})
        Dim parties As New PartyService(_db.ConnectionString)
        ' A criteria object with no PartyType returns every party of the document, here all three.
        Assert.Equal(3, parties.GetPartiesByDocumentId(New PartyCriteria With {.DocumentId = _documentId}).Count)
        ' Only the row with party_type 2 comes back for the Grantee filter.
        Assert.Equal({"Jones"}, parties.GetPartiesByDocumentId(New PartyCriteria With {.DocumentId = _documentId, .PartyType = PartyTypes.Grantee}).Select(Function(party) party.PartyName))

        Dim instrumentId As Integer = _db.Query(Of Integer)("INSERT INTO instruments (instrument_name) VALUES ('Deed') RETURNING instrument_id").Single()
        _db.Query(Of Integer)("INSERT INTO document_instruments (document_id, instrument_id) VALUES (@_documentId, @instrumentId)", New With {_documentId, instrumentId})
        ' The export yields one row per requested document id.
        Dim row = New ExportService(_db.ConnectionString).GetDataForGrantorGranteeCSVExport(New List(Of Integer) From {_documentId}).Single()
        ' Grantors are joined with "; " in insertion order (Smith then Brown), and the single
        ' grantee stands alone.
        Assert.Equal((#2020-02-03#, "Deed", "Smith; Brown", "Jones"), (row.RecordDate.Value, row.InstrumentName, row.Grantors, row.Grantees))
    End Sub

    <Fact>
    Public Sub Legals_ListCitiesSurveysAndDocumentLegals()
        Dim cityId As Integer = _db.Query(Of Integer)("INSERT INTO cities (city_name) VALUES ('Eastville') RETURNING city_id").Single()
        ' One legal has a city and two have none. 'Smith Survey' is used twice so that the
        ' drop-down check can show duplicates are removed.
        _db.Query(Of Integer)("INSERT INTO subdivisions (city_id, subdivision_name) VALUES (@cityId, 'Oak Park'); INSERT INTO legals (document_id, city_id, survey_name, lot) " &
                              "VALUES (@_documentId, @cityId, 'Smith Survey', '4'), (@_documentId, NULL, 'Adams Survey', '5'), (@_documentId, NULL, 'Smith Survey', '6')", New With {cityId, _documentId})
        Dim service As New LegalsService(_db.ConnectionString)
        ' The flag decides whether subdivisions are loaded: False leaves the list empty even
        ' though 'Oak Park' exists.
        Assert.Empty(service.GetCityEntities(False).Single().Subdivisions)
        Assert.Equal({"Oak Park"}, service.GetCityEntities(True).Single().Subdivisions)
        ' Survey names come back distinct and sorted: the two Smith rows collapse into one, and
        ' Adams sorts first.
        Assert.Equal({"Adams Survey", "Smith Survey"}, service.GetSurveyNamesForDropDown())
        ' Legals without a city give Nothing for CityName, and the order follows insertion.
        Assert.Equal({"Eastville", Nothing, Nothing}, service.GetDocumentLegals(_documentId).Select(Function(legal) legal.CityName))
    End Sub

    <Fact>
    Public Sub BusinessRegistration_IsFoundByItsDocument()
        Dim registrationId As Integer = _db.Query(Of Integer)("INSERT INTO business_registrations (document_id, business_name) VALUES (@_documentId, 'Acme') RETURNING business_registration_id", New With {_documentId}).Single()
        Dim service As New BusinessRegistrationService(_db.ConnectionString)
        ' The lookup by document id returns the key generated at insert.
        Assert.Equal(registrationId, service.GetBusinessRegistrationIdByDocumentId(_documentId))
    End Sub

End Class
