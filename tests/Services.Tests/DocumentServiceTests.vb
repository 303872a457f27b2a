''' <summary>
''' Integration tests for DocumentService, plus one WorkflowService check, run against the fixture's
''' shared migrated database. Each test makes its own departments and documents through AddDocument
''' or the fixture's raw SQL, then asserts what the service reads back. Tests keep apart by using
''' distinct document numbers and department names. Raw SQL fills columns and tables that the tested
''' methods only read, such as released_by, images, classes and workflow states. Options set through
''' UtilitiesService.SetOption are written to the shared database, and the fixture never resets
''' them.
''' </summary>
Public Class DocumentServiceTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _db As DatabaseFixture
    Private ReadOnly _service As DocumentService

    Public Sub New(db As DatabaseFixture)
        _db = db
        _service = New DocumentService(db.ConnectionString)
    End Sub

    ''' <summary>
    ''' Builds a document with fixed Book "12", Pages 3 and Notes "n" plus the number, then adds it.
    ''' Callers read the returned entity's DocumentId, so AddDocumentEntity is expected to fill that
    ''' id in.
    ''' </summary>
    Private Function AddDocument(number As String, departmentId As Integer, recorded As Date?, Optional source As String = Nothing) As DocumentEntity
        Dim document As New DocumentEntity With {.DocumentNumber = number, .DepartmentId = departmentId, .RecordDate = recorded, .Book = "12", .Pages = 3, .RecordingSource = source, .Notes = "n" & number}
        _service.AddDocumentEntity(document)
        Return document
    End Function

    <Fact>
    Public Sub DocumentRecords_AreAddedReadAndUpdated()
        Dim land As Integer = _db.AddDepartment("Land")
        Dim deed = AddDocument("D-1", land, Nothing)
        Assert.Equal(deed.DocumentId, _service.GetDocument("D-1", land).DocumentId)
        Assert.True(_service.DoesDocumentExist("D-1", "12", Nothing, ""))
        Assert.True(_service.IsDocumentNumberInUseForDepartment("D-1", land))
        ' A blank number and a department id of 0 are both expected to throw an ArgumentException
        ' rather than return False.
        Assert.ThrowsAny(Of ArgumentException)(Function() _service.IsDocumentNumberInUseForDepartment(" ", land))
        Assert.ThrowsAny(Of ArgumentException)(Function() _service.IsDocumentNumberInUseForDepartment("D-1", 0))
        ' Three reads are compared as one tuple: the number by id, the page count of 3 set by
        ' AddDocument, and the notes "n" & "D-1" = "nD-1".
        Assert.Equal(("D-1", 3, "nD-1"), (_service.GetDocumentNumberForDocumentID(deed.DocumentId), _service.GetPagesInDocument("D-1", land), _service.GetDocumentNotes(deed.DocumentId)))

        ' Query runs an UPDATE here; its empty Integer list is ignored. The entity itself is the
        ' parameter object, so @DocumentId binds to its DocumentId property.
        _db.Query(Of Integer)("UPDATE documents SET released_by = 'D-9', ucc_description = 'Tractor' WHERE document_id = @DocumentId", deed)
        _service.UpdateFileNumber(deed.DocumentId, "F-77")
        ' ClearReleasedByOnDocuments is expected to null released_by only; the next assertion
        ' checks that ucc_description keeps "Tractor".
        _service.ClearReleasedByOnDocuments(New List(Of String) From {"D-1"})
        Dim stored = _service.GetDocumentEntity(deed.DocumentId)
        Assert.Equal(("F-77", Nothing, "Tractor"), (stored.FileNumber, stored.ReleasedBy, _service.GetUCCDescription(deed.DocumentId)))
        Dim instrumentId As Integer = _db.Query(Of Integer)("INSERT INTO instruments (instrument_name) VALUES ('Deed') RETURNING instrument_id").Single()
        _service.AddDocumentInstrumentEntity(New DocumentInstrumentEntity With {.DocumentId = deed.DocumentId, .InstrumentId = instrumentId})
        Assert.Equal({instrumentId}, _db.Query(Of Integer)("SELECT instrument_id FROM document_instruments WHERE document_id = @DocumentId", deed))
    End Sub

    <Fact>
    Public Sub RelatedDocuments_AreLinkedBothWays()
        Dim first = AddDocument("L-1", _db.AddDepartment("Linked"), Nothing).DocumentId
        Dim second = AddDocument("L-2", _db.AddDepartment("Linked2"), Nothing).DocumentId
        ' One link row runs from first to second. RelatedExists(second, first) must still be true,
        ' so the lookup matches in either direction. A document is never counted as related to
        ' itself.
        _service.AddRelatedDocumentEntity(New RelatedDocumentEntity With {.DocumentId = first, .RelatedId = second})
        Assert.True(_service.RelatedExists(second, first))
        Assert.False(_service.RelatedExists(first, first))
    End Sub

    <Fact>
    Public Sub Documents_AreFoundByNumberPackageDateAndDepartment()
        Dim probate As Integer = _db.AddDepartment("Probate")
        Dim first = AddDocument("P-1", probate, #1901-05-01#)
        Dim second = AddDocument("P-2", probate, #1902-05-01#)
        ' Gives P-2 a package number and sequence so GetDocumentIDForEPackageAndSequence("PKG", 2)
        ' can find it. That method returns a Long, hence the CLng on the expected id.
        _db.Query(Of Integer)("UPDATE documents SET e_package_number = 'PKG', e_package_sequence = 2 WHERE document_id = @DocumentId", second)

        ' The previous document for P-2 is P-1, and its id comes back as a string. Criteria with
        ' no current number must throw.
        Assert.Equal(CStr(first.DocumentId), _service.GetPreviousDocumentIdByDocumentNumber(New PreviousDocumentCriteria With {.CurrentDocumentNumber = "P-2"}))
        Assert.ThrowsAny(Of ArgumentException)(Function() _service.GetPreviousDocumentIdByDocumentNumber(New PreviousDocumentCriteria))
        Assert.Equal(CLng(second.DocumentId), _service.GetDocumentIDForEPackageAndSequence("PKG", 2))
        ' 1901-05-01 is the earliest record date any test here sets, and the recording-year list
        ' is expected to end with that year, 1901.
        Assert.Equal((#1901-05-01#, 1901), (_service.GetEarliestDocumentRecordedDate(), _service.GetRecordingYearsForSelection().Last().Value))
        ' A start date of 1902-01-01 with the Probate filter keeps only P-2. An end date of
        ' 1901-05-01 with no department list returns P-1 recorded that very day, so the end date
        ' is inclusive.
        Assert.Equal({"P-2"}, _service.GetDocumentsByDateDepartment(#1902-01-01#, Nothing, New List(Of Integer) From {probate}).Select(Function(document) document.DocumentNumber))
        Assert.Equal({"P-1"}, _service.GetDocumentsByDateDepartment(Nothing, #1901-05-01#, Nothing).Select(Function(document) document.DocumentNumber))
        Assert.Equal(2, _service.GetDocumentIdNumberRecordDateForDepartment(probate).Count)
    End Sub

    <Fact>
    Public Sub BookTypes_AreValidatedSavedAndDeleted()
        ' These are the labels before any book_label option is set.
        Assert.Equal(("Book", "Page", "Vol/Cert"), (_service.GetBookLabel(), _service.GetPageLabel(), _service.GetVolCertLabel()))
        Call New UtilitiesService(_db.ConnectionString).SetOption(New OptionCriteria With {.OptionKey = "book_label", .OptionValue = "Volume"})
        ' A book type with no name but IsAutoBook set fails validation. Every message must contain
        ' "Volume", so the messages use the book_label option.
        Dim messages = _service.SaveBookType(New BookType With {.IsAutoBook = True}, True).Select(Function(item) item.Message).ToList()
        Assert.All(messages, Sub(message) Assert.Contains("Volume", message))

        ' A valid auto book with a zero-padded current number saves with no messages, and its
        ' BookTypeId is filled in for the reads below.
        Dim official As New BookType With {.BookTypeName = "Official", .IsAutoBook = True, .CurrentBookNumber = "0099", .MaxPages = 500}
        Assert.Empty(_service.SaveBookType(official, True))
        Assert.True(_service.HasAnyAutoBook())
        Assert.Equal(500, _service.GetBookType(official.BookTypeId).MaxPages)
        ' With IncludeBlankEntry, the first combo item has empty display text.
        Assert.Equal("", _service.GetBookTypeComboBoxItems(New BookTypeCriteria With {.IncludeBlankEntry = True})(0).DisplayText)
        _service.DeleteBookType(official.BookTypeId)
        Assert.Null(_service.GetBookType(official.BookTypeId))
    End Sub

    <Fact>
    Public Sub AutoRoll_KeepsTheBookWhileTheDocumentFits()
        ' Starting at page 96 with a 100-page limit, a 5-page document ends on page 100, so it
        ' stays in B-0099 at page 96.
        Dim fits = _service.GetBookTypeAutoRollInfo("B-0099", "95", 96, True, False, 100, 5, IncrementTypes.ByOne)
        Assert.Equal(("B-0099", 96, False), (fits.BookNumber, fits.PageNumber, fits.RolledToNewBook))
        ' Six pages would end on page 101, so the book rolls. With ByTwo, 0099 becomes 0101,
        ' keeping the prefix and four digits, and the page resets to 1.
        Dim rolled = _service.GetBookTypeAutoRollInfo("B-0099", "95", 96, True, False, 100, 6, IncrementTypes.ByTwo)
        Assert.Equal(("B-0101", 1, True), (rolled.BookNumber, rolled.PageNumber, rolled.RolledToNewBook))
        ' With the fourth argument False, the same 6-page overflow keeps B-0099, so that flag
        ' turns rolling on.
        Assert.Equal("B-0099", _service.GetBookTypeAutoRollInfo("B-0099", "95", 96, False, False, 100, 6, IncrementTypes.ByOne).BookNumber)
        ' With the fifth argument also True, the 6-page overflow from page 96 still stays in
        ' B-0099. A start at page 101, past the limit, rolls by one to B-0100. Under that flag,
        ' the start page alone decides the roll.
        Assert.Equal(("B-0099", "B-0100"), (_service.GetBookTypeAutoRollInfo("B-0099", "95", 96, True, True, 100, 6, IncrementTypes.ByOne).BookNumber, _service.GetBookTypeAutoRollInfo("B-0099", "95", 101, True, True, 100, 1, IncrementTypes.ByOne).BookNumber))
    End Sub

    <Fact>
    Public Sub DocumentGrids_FollowTheTimeFormatOption()
        Dim document = AddDocument("G-1", _db.AddDepartment("Grid"), #1950-01-02 14:05:09#)
        ' "G-" selects only G-1, the one document here whose number starts with it, which is why
        ' Single holds below.
        Dim criteria As New DocumentSearchCriteria(Of DocumentsGridDocumentQueryableItem) With {.DocumentNumber = "G-"}
        ' The 14:05:09 record time shows as 2:05 PM until use_long_time_format is set; after that
        ' the seconds are shown too.
        Assert.Equal("2:05 PM", _service.GetDocumentsForDocumentGrids(criteria).Single().RecordTime)
        Call New UtilitiesService(_db.ConnectionString).SetOption(New OptionCriteria With {.OptionKey = "use_long_time_format", .OptionValue = "true"})
        Assert.Equal("2:05:09 PM", _service.GetDocumentsForDocumentGrids(criteria).Single().RecordTime)
        ' A start and end on the same day still find a document recorded at 14:05 that day, so the
        ' end date covers the whole day.
        Dim ids = _service.GetDocumentIdsWithNumbers(New DocumentSearchCriteria(Of MinimalDocumentSearchResult) With {.StartDate = #1950-01-02#, .EndDate = #1950-01-02#})
        Assert.Equal({document.DocumentId}, ids.Select(Function(found) found.DocumentId))
        ' Assert.Throws needs the exact type, so a Nothing criteria must raise
        ' ArgumentNullException itself, not a subclass.
        Assert.Throws(Of ArgumentNullException)(Function() _service.GetDocumentIdsWithNumbers(Nothing))
    End Sub

    <Fact>
    Public Sub ImagesClassesAndAssessorNumbers_AreReadPerDocument()
        Dim department As Integer = _db.AddDepartment("Images")
        Dim open = AddDocument("I-1", department, Nothing).DocumentId
        Dim closed = AddDocument("I-2", department, Nothing).DocumentId
        ' open gets a public page 1 and a private page 2, while closed has only a private page.
        ' That makes 3 images in all, 1 of them public.
        _db.Query(Of Integer)("INSERT INTO images (document_id, page_number, is_private) VALUES (@open, 1, false), (@open, 2, true), (@closed, 1, true); " &
                              "INSERT INTO document_classes (document_id, class_name) VALUES (@open, 'UCC'); " &
                              "INSERT INTO assessor_numbers (document_id, number) VALUES (@open, '10-200'), (@open, '10-201')", New With {open, closed})
        Dim both As New List(Of Integer) From {open, closed}

        ' The second argument decides whether private images count: True gives 3 and False gives
        ' 1.
        Assert.Equal((3, 1), (_service.GetTotalImageCountForDocuments(both, True), _service.GetTotalImageCountForDocuments(both, False)))
        ' A single image comes back for the two documents, matching the one public image counted
        ' above.
        Assert.Single(_service.GetDocumentImagesForDocuments(New GetDocumentImagesCriteria With {.DocumentIds = both}))
        ' Together the two documents hold a private image but also a public one, so they are not
        ' only private. closed on its own is only private.
        Assert.Equal((True, False, True), (_service.DoDocumentsContainAnyPrivateImages(both), _service.DoDocumentsContainOnlyPrivateImages(both),
                     _service.DoDocumentsContainOnlyPrivateImages(New List(Of Integer) From {closed})))
        Assert.Equal("UCC", _service.GetDocumentClasses(open).Single().ClassName)
        Dim numbers = _service.GetAssessorNumbersByDocumentId(New AssessorNumberCriteria With {.DocumentId = open})
        Assert.Equal({"10-200", "10-201"}, numbers.Select(Function(number) number.Number))
        ' The numbers come back in the order 10-200, 10-201, so index 1 is 10-201. Its id must
        ' equal the lookup by text and document.
        Assert.Equal(numbers(1).AssessorNumberId, _service.GetAssessorNumberID("10-201", open))
    End Sub

    <Fact>
    Public Sub ReturnDocumentsForm_FollowsTheAssessorServiceOptions()
        Dim utilities As New UtilitiesService(_db.ConnectionString)
        Dim userId As Integer = _db.AddUser("returner")
        ' The user is put in a single department, so the form's list is a blank entry plus Return.
        _db.Query(Of Integer)("INSERT INTO user_departments VALUES (@userId, @departmentId)", New With {userId, .departmentId = _db.AddDepartment("Return")})
        ' Only rtn_doc_state is saved for the user; every other key gets a Nothing UserId and is
        ' saved as a global option.
        Dim setOption = Sub(key As String, value As String) utilities.SetOption(New OptionCriteria With {.OptionKey = key, .OptionValue = value, .UserId = If(key = "rtn_doc_state", userId, New Integer?)})
        ' The saved state names a department, Gone, that is not in the user's list. The form info
        ' drops that value and keeps "a|cboDepartments=".
        setOption("rtn_doc_state", "a|cboDepartments=Gone")
        Dim info = _service.GetReturnDocumentFormInitializationInfo(userId)
        Assert.Equal((False, "a|cboDepartments="), (info.IsAssesorServiceDefined, info.ControlState))
        Assert.Equal({"", "Return"}, info.Departments.Select(Function(item) item.DisplayText))

        ' Once type, URL and username are set, an Eagle service is reported as defined, with
        ' images sent to the assessor.
        setOption("ea_service_type", "eagle")
        setOption("ea_service_url", "http://localhost/eagle")
        setOption("ea_service_username", "clerk")
        info = _service.GetReturnDocumentFormInitializationInfo(userId)
        Assert.Equal((AssessorServiceTypes.Eagle, True, "clerk", True), (info.AssessorServiceType, info.IsAssesorServiceDefined, info.AssessorServiceUsername, info.SendImagesToAssessor))
        ' The migrated database must hold exactly one user flagged is_system_user, as Single
        ' requires, and the form reports that user's id.
        Assert.Equal(_db.Query(Of Integer)("SELECT user_id FROM users WHERE is_system_user").Single(), info.SystemUserId)

        ' The type value matches whatever its case ("eagle", "Orion"). With orion_service_url set,
        ' the Orion service is reported as defined.
        setOption("ea_service_type", "Orion")
        setOption("orion_service_url", "http://localhost/orion")
        info = _service.GetReturnDocumentFormInitializationInfo(userId)
        Assert.Equal((AssessorServiceTypes.Orion, True), (info.AssessorServiceType, info.IsAssesorServiceDefined))
    End Sub

    <Fact>
    Public Sub RecordingReports_CountBySource()
        Dim department As Integer = _db.AddDepartment("Reports")
        For Each source In {"Counter", "eRecording", "eRecording"}
            ' All three documents are recorded at 23:00 on the range's last day. The count of 3
            ' shows the end date includes that late hour.
            AddDocument("R-" & source, department, #1980-06-30 23:00#, source)
        Next
        Dim range As New DocumentsRecordedCriteria With {.StartDate = #1980-06-01#, .EndDate = #1980-06-30#}
        Assert.Equal(3, _service.GetDocumentsRecordedCount(range))
        Dim volume = _service.GetRecordingVolumeBySourceChartData(New RecordingVolumeBySourceCriteria With {.StartDate = range.StartDate, .EndDate = range.EndDate})
        ' The chart data has one point per recording source with its document count, ordered
        ' Counter then eRecording.
        Assert.Equal({("Counter", 1), ("eRecording", 2)}, volume.Select(Function(point) (point.RecordingSource, point.DocumentCount)))
    End Sub

    <Fact>
    Public Sub Workflow_GivesTheLatestState()
        Dim workflow As New WorkflowService(_db.ConnectionString)
        Dim documentId As Integer = AddDocument("W-1", _db.AddDepartment("Workflow"), Nothing).DocumentId
        ' Two states are added for one document on successive days, and the later one, Indexed,
        ' must be reported as current.
        _db.Query(Of Integer)("INSERT INTO document_workflow_states (document_id, state_name, state_date, user_id) VALUES (@documentId, 'Scanned', '2002-01-01', 1), (@documentId, 'Indexed', '2002-01-02', 1)", New With {documentId})
        Assert.Equal("Indexed", workflow.GetDocumentCurrentState(documentId).StateName)
        ' A document id of 0 is expected to throw an ArgumentException rather than return Nothing.
        Assert.ThrowsAny(Of ArgumentException)(Function() workflow.GetDocumentCurrentState(0))
    End Sub

End Class
