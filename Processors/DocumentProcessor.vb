''' <summary>
''' Documents and what is recorded with them: instruments, images, assessor numbers, classes; book
''' types and their auto-book numbering; searches and recording counts.
''' </summary>
Public Class DocumentProcessor
    Inherits BaseProcessor

    ''' <summary>
    ''' Shared column list that ends in WHERE, so callers append only a condition. With underscore
    ''' matching on, e_package_number fills EPackageNumber and ucc_description fills UCCDescription.
    ''' </summary>
    Private Const DocumentSelect As String =
        "SELECT document_id, document_number, department_id, book, page, vol_cert, pages, record_date, notes, ucc_description, file_number, " &
        "released_by, e_package_number, e_package_sequence, recording_source, account_id FROM documents WHERE "
    ''' <summary>
    ''' Appended to DocumentSelect; the bound object must carry docNumber and departmentId by those
    ''' names.
    ''' </summary>
    Private Const NumberAndDepartment As String = "document_number = @docNumber AND department_id = @departmentId"
    ''' <summary>
    ''' Either bound date may be NULL, which leaves that side open; the ::timestamp cast lets
    ''' PostgreSQL type a NULL parameter. The end side compares with the day after EndDate's date,
    ''' so the whole end day counts. Example: an EndDate on day D at 14:00 casts to D and becomes
    ''' midnight of D+1, so a document recorded at 23:59 on D still matches. The bound object must
    ''' expose StartDate and EndDate.
    ''' </summary>
    Private Const RecordDateFilter As String = "(@StartDate::timestamp IS NULL OR record_date >= @StartDate) AND (@EndDate::timestamp IS NULL OR record_date < @EndDate::date + 1)"
    ''' <summary>
    ''' Private images are dropped unless IncludePrivateImages is true. The filter is shared by the
    ''' image list and the image count, so both apply the same rule.
    ''' </summary>
    Private Const ImageFilter As String = "FROM images WHERE document_id = ANY(@DocumentIds) AND (@IncludePrivateImages OR NOT is_private)"
    ''' <summary>
    ''' Column list for BookType; the callers append a WHERE clause or nothing.
    ''' </summary>
    Private Const BookTypeSelect As String =
        "SELECT book_type_id, book_type_name, is_auto_book, current_book_number, next_available_page, max_pages, allow_overage, auto_roll, increment_type FROM book_types "

    ''' <summary>
    ''' Uses the environment-variable connection string through BaseProcessor, which throws when it
    ''' is blank.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

#Region "Documents"

    ''' <summary>
    ''' Stores a new document and sets its DocumentId.
    ''' </summary>
    Public Sub AddDocumentEntity(document As DocumentEntity)
        ' RETURNING document_id gives the generated key from the insert itself, and it is written
        ' onto the entity. Every listed column is bound from the entity's matching property.
        document.DocumentId = ExecuteScalar(Of Int32)(
            "INSERT INTO documents (document_number, department_id, book, page, vol_cert, pages, record_date, notes, ucc_description, file_number, released_by, " &
            "e_package_number, e_package_sequence, recording_source, account_id) VALUES (@DocumentNumber, @DepartmentId, @Book, @Page, @VolCert, @Pages, @RecordDate, " &
            "@Notes, @UCCDescription, @FileNumber, @ReleasedBy, @EPackageNumber, @EPackageSequence, @RecordingSource, @AccountId) RETURNING document_id", document)
    End Sub

    Public Sub AddDocumentInstrumentEntity(documentInstrument As DocumentInstrumentEntity)
        ' Links one document to one instrument; the new link id is written back onto the entity.
        documentInstrument.DocumentInstrumentId = ExecuteScalar(Of Int32)(
            "INSERT INTO document_instruments (document_id, instrument_id) VALUES (@DocumentId, @InstrumentId) RETURNING document_instrument_id", documentInstrument)
    End Sub

    Public Function GetDocumentEntity(documentId As Int32) As DocumentEntity
        ' FirstOrDefault gives Nothing for an unknown id. The ?. readers below turn that into
        ' Nothing as well.
        Return Query(Of DocumentEntity)(DocumentSelect & "document_id = @documentId", New With {documentId}).FirstOrDefault()
    End Function

    Public Function GetDocument(docNumber As String, departmentId As Int32) As DocumentEntity
        ' No ORDER BY is set, so if several documents share the number and department, the row
        ' returned is whichever the database yields first.
        Return Query(Of DocumentEntity)(DocumentSelect & NumberAndDepartment, New With {docNumber, departmentId}).FirstOrDefault()
    End Function

    Public Function DoesDocumentExist(documentId As Int32) As Boolean
        ' True exactly when GetDocumentEntity finds the row; the full row is loaded just to test
        ' presence.
        Return GetDocumentEntity(documentId) IsNot Nothing
    End Function

    ''' <summary>
    ''' True when a document has this number, book, page and vol/cert (blank matches blank).
    ''' </summary>
    Public Function DoesDocumentExist(docNumber As String, book As String, page As String, volCert As String) As Boolean
        ' coalesce to '' makes NULL and empty compare equal on both sides, so a stored NULL book
        ' matches a Nothing or blank argument. The department is not part of this check.
        Return ExecuteScalar(Of Boolean)(
            "SELECT EXISTS (SELECT 1 FROM documents WHERE document_number = @docNumber AND coalesce(book, '') = coalesce(@book, '') " &
            "AND coalesce(page, '') = coalesce(@page, '') AND coalesce(vol_cert, '') = coalesce(@volCert, ''))", New With {docNumber, book, page, volCert})
    End Function

    Public Function DoesDocumentExist(docNumber As String, departmentId As Int32) As Boolean
        ' Same lookup as GetDocument, tested for presence.
        Return GetDocument(docNumber, departmentId) IsNot Nothing
    End Function

    Public Function IsDocumentNumberInUseForDepartment(documentNumberToCheck As String, departmentId As Int32) As Boolean
        ' Alias of DoesDocumentExist by number and department.
        Return DoesDocumentExist(documentNumberToCheck, departmentId)
    End Function

    Public Function GetPagesInDocument(docNumber As String, departmentId As Int32) As Int32
        ' Returns 0 when no document has this number in the department.
        Return If(GetDocument(docNumber, departmentId)?.Pages, 0)
    End Function

    Public Function GetDocumentNumberForDocumentID(documentID As Int32) As String
        ' Nothing both for an unknown id and for a NULL column; the same holds for the two readers
        ' below.
        Return GetDocumentEntity(documentID)?.DocumentNumber
    End Function

    Public Function GetDocumentNotes(documentID As Int32) As String
        Return GetDocumentEntity(documentID)?.Notes
    End Function

    Public Function GetUCCDescription(documentId As Int32) As String
        Return GetDocumentEntity(documentId)?.UCCDescription
    End Function

    Public Sub UpdateFileNumber(documentId As Int32, fileNumber As String)
        ' An id that matches no row updates nothing, without error.
        Execute("UPDATE documents SET file_number = @fileNumber WHERE document_id = @documentId", New With {documentId, fileNumber})
    End Sub

    ''' <summary>
    ''' Clears the released-by number of the documents with these numbers.
    ''' </summary>
    Public Sub ClearReleasedByOnDocuments(documentNumbers As List(Of String))
        ' The list is sent as one PostgreSQL array for ANY, and matching numbers are cleared in
        ' every department. documentNumbers must not be Nothing, because ToArray is called on it.
        Execute("UPDATE documents SET released_by = NULL WHERE document_number = ANY(@documentNumbers)", New With {.documentNumbers = documentNumbers.ToArray()})
    End Sub

#End Region

#Region "Finding documents"

    ''' <summary>
    ''' The id, as text, of the document recorded just before the one with the given number;
    ''' String.Empty when there is none.
    ''' </summary>
    Public Function GetPreviousDocumentIdByDocumentNumber(criteria As PreviousDocumentCriteria) As String
        ' The row comparison orders by record_date, then by document_id, so documents recorded at
        ' the same moment still have a strict predecessor. Example: the current document is at
        ' 10:00 with id 7, and the candidates are 10:00 id 5 and 09:00 id 9; id 5 wins. criteria
        ' must expose CurrentDocumentNumber, and a missing result becomes String.Empty.
        Return If(ExecuteScalar(Of String)(
            "SELECT p.document_id::text FROM documents c JOIN documents p ON (p.record_date, p.document_id) < (c.record_date, c.document_id) " &
            "WHERE c.document_number = @CurrentDocumentNumber ORDER BY p.record_date DESC, p.document_id DESC LIMIT 1", criteria), String.Empty)
    End Function

    ''' <summary>
    ''' The id of the document with this sequence in the e-recorded package; 0 when none.
    ''' </summary>
    Public Function GetDocumentIDForEPackageAndSequence(packageNumber As String, documentSequence As Int32) As Int64
        ' Yields 0 when nothing matches, through ExecuteScalar's default. With no ORDER BY, a
        ' duplicate sequence gives whichever row comes first.
        Return ExecuteScalar(Of Int64)("SELECT document_id FROM documents WHERE e_package_number = @packageNumber AND e_package_sequence = @documentSequence",
                                       New With {packageNumber, documentSequence})
    End Function

    Public Function GetEarliestDocumentRecordedDate() As Date
        ' With no documents, min returns NULL, and the helper then yields Date's default value
        ' instead of a real recording date.
        Return ExecuteScalar(Of Date)("SELECT min(record_date) FROM documents")
    End Function

    Public Function GetRecordingYearsForSelection() As List(Of StandardComboBoxItem)
        ' DISTINCT over the year expressions gives one item per year, newest first. Rows with no
        ' record date are excluded.
        Return Query(Of StandardComboBoxItem)("SELECT DISTINCT extract(year FROM record_date)::integer AS value, extract(year FROM record_date)::text AS display_text " &
                                              "FROM documents WHERE record_date IS NOT NULL ORDER BY value DESC")
    End Function

    ''' <summary>
    ''' The documents recorded between the dates (either may be Nothing) in the departments (all when Nothing).
    ''' </summary>
    Public Function GetDocumentsByDateDepartment(recordDateStart As Date?, recordDateEnd As Date?, departments As List(Of Int32)) As IEnumerable(Of DocumentDatesAndDepartmentEntity)
        ' A Nothing department list binds NULL, which the ::integer[] cast lets the IS NULL test
        ' see, so every department passes. An empty list instead binds an empty array and matches
        ' no document.
        Return Query(Of DocumentDatesAndDepartmentEntity)(
            "SELECT document_id, document_number, department_id, record_date FROM documents WHERE " & RecordDateFilter &
            " AND (@departments::integer[] IS NULL OR department_id = ANY(@departments)) ORDER BY record_date, document_id",
            New With {.StartDate = recordDateStart, .EndDate = recordDateEnd, .departments = departments?.ToArray()})
    End Function

    Public Function GetDocumentIdNumberRecordDateForDepartment(departmentId As Int32) As List(Of DocumentIdNumberRecordDate)
        ' Ordering by date and then id keeps documents recorded at the same moment in a stable
        ' order.
        Return Query(Of DocumentIdNumberRecordDate)("SELECT document_id, document_number, record_date FROM documents WHERE department_id = @departmentId ORDER BY record_date, document_id",
                                                    New With {departmentId})
    End Function

    ''' <summary>
    ''' The grid rows of the documents found, with the recorded time written long or short as
    ''' criteria.UseLongTimeFormat says.
    ''' </summary>
    Public Function GetDocumentsForDocumentGrids(criteria As DocumentSearchCriteria(Of DocumentsGridDocumentQueryableItem)) As List(Of DocumentsGridDocument)
        ' The invariant culture keeps the AM/PM marker independent of the machine's settings.
        ' Example: 14:05:09 becomes '2:05:09 PM' in long form and '2:05 PM' in short form.
        Dim timeFormat As String = If(criteria.UseLongTimeFormat, "h:mm:ss tt", "h:mm tt")
        ' Only these five columns are selected and copied into each grid row. RecordTime is
        ' Nothing when RecordDate is Nothing.
        Return _Search(criteria, "document_id, document_number, book, page, record_date").Select(
            Function(found) New DocumentsGridDocument With {.DocumentId = found.DocumentId, .DocumentNumber = found.DocumentNumber, .Book = found.Book, .Page = found.Page,
                                                            .RecordDate = found.RecordDate, .RecordTime = found.RecordDate?.ToString(timeFormat, CultureInfo.InvariantCulture)}).ToList()
    End Function

    Public Function GetDocumentIdsWithNumbers(criteria As DocumentSearchCriteria(Of MinimalDocumentSearchResult)) As List(Of DocumentIDWithNumber)
        ' Same search, reading only the id and number of each match.
        Return _Search(criteria, "document_id, document_number").Select(
            Function(found) New DocumentIDWithNumber With {.DocumentId = found.DocumentId, .DocumentNumber = found.DocumentNumber}).ToList()
    End Function

    Private Function _Search(Of T)(criteria As DocumentSearchCriteria(Of T), columns As String) As List(Of T)
        ' criteria is bound as the parameter object, so it must expose StartDate, EndDate,
        ' DocumentNumber and DepartmentId; a Nothing number or department turns that filter off.
        ' starts_with makes the number a prefix match: 'A1' finds 'A1', 'A10' and 'A1-B'. Results
        ' come in record order, with id as the tie-break.
        Return Query(Of T)($"SELECT {columns} FROM documents WHERE {RecordDateFilter} AND (@DocumentNumber::text IS NULL OR starts_with(document_number, @DocumentNumber)) " &
                           "AND (@DepartmentId::integer IS NULL OR department_id = @DepartmentId) ORDER BY record_date, document_id", criteria)
    End Function

    Public Function GetDocumentsRecordedCount(criteria As DocumentsRecordedCriteria) As Int32
        ' Counts with the date filter alone; criteria must expose StartDate and EndDate.
        Return ExecuteScalar(Of Int32)("SELECT count(*) FROM documents WHERE " & RecordDateFilter, criteria)
    End Function

    ''' <summary>
    ''' How many documents each recording source brought in over the dates.
    ''' </summary>
    Public Function GetRecordingVolumeBySourceChartData(criteria As RecordingVolumeBySourceCriteria) As List(Of RecordingVolumeBySourceDataPoint)
        ' coalesce folds all NULL sources into a single group, so each source appears once.
        ' count(*) is cast to integer because PostgreSQL returns bigint and DocumentCount is
        ' Int32. GROUP BY 1 and ORDER BY 1 refer to the first selected column.
        Return Query(Of RecordingVolumeBySourceDataPoint)(
            "SELECT coalesce(recording_source, '') AS recording_source, count(*)::integer AS document_count FROM documents WHERE " & RecordDateFilter &
            " GROUP BY 1 ORDER BY 1", criteria)
    End Function

#End Region

#Region "Images, classes and assessor numbers"

    Public Function GetDocumentImagesForDocuments(criteria As GetDocumentImagesCriteria) As List(Of DocumentImage)
        ' ToArray lets Npgsql send the ids as one array for ANY. Ordering by document, then page,
        ' gives each document's pages in sequence, and an empty id list matches nothing.
        Return Query(Of DocumentImage)("SELECT image_id, document_id, page_number, is_private, relative_path, file_name " & ImageFilter & " ORDER BY document_id, page_number",
                                       New With {.DocumentIds = criteria.DocumentIds.ToArray(), criteria.IncludePrivateImages})
    End Function

    Public Function GetTotalImageCountForDocuments(documentIds As List(Of Int32), includePrivateImages As Boolean) As Int32
        ' Applies the same ImageFilter as the image list, so the count and the list agree for the
        ' same arguments.
        Return ExecuteScalar(Of Int32)("SELECT count(*) " & ImageFilter, New With {.DocumentIds = documentIds.ToArray(), .IncludePrivateImages = includePrivateImages})
    End Function

    ''' <summary>
    ''' True when the documents have images and all of them are private.
    ''' </summary>
    Public Function DoDocumentsContainOnlyPrivateImages(documentIds As List(Of Int32)) As Boolean
        ' bool_and over no rows is NULL, coalesced to false, so documents without images report
        ' false. Example: flags {true,true} give true, and {true,false} give false.
        Return ExecuteScalar(Of Boolean)("SELECT coalesce(bool_and(is_private), false) FROM images WHERE document_id = ANY(@documentIds)", New With {.documentIds = documentIds.ToArray()})
    End Function

    Public Function DoDocumentsContainAnyPrivateImages(documentIds As List(Of Int32)) As Boolean
        ' bool_or is true when at least one image is private. No images gives NULL, which is
        ' coalesced to false.
        Return ExecuteScalar(Of Boolean)("SELECT coalesce(bool_or(is_private), false) FROM images WHERE document_id = ANY(@documentIds)", New With {.documentIds = documentIds.ToArray()})
    End Function

    Public Function GetDocumentClasses(documentId As Int32) As List(Of DocumentClass)
        Return Query(Of DocumentClass)("SELECT document_class_id, document_id, class_name FROM document_classes WHERE document_id = @documentId ORDER BY class_name", New With {documentId})
    End Function

    Public Function GetAssessorNumbersByDocumentId(criteria As AssessorNumberCriteria) As List(Of AssessorNumber)
        ' criteria is bound directly and must expose DocumentId.
        Return Query(Of AssessorNumber)("SELECT assessor_number_id, document_id, number FROM assessor_numbers WHERE document_id = @DocumentId ORDER BY assessor_number_id", criteria)
    End Function

    ''' <summary>
    ''' The id of the document's assessor number; 0 when the document does not have it.
    ''' </summary>
    Public Function GetAssessorNumberID(assessorNumber As String, documentId As Int32) As Int32
        ' ExecuteScalar's Int32 default supplies the 0 when no row matches the number and
        ' document.
        Return ExecuteScalar(Of Int32)("SELECT assessor_number_id FROM assessor_numbers WHERE number = @assessorNumber AND document_id = @documentId", New With {assessorNumber, documentId})
    End Function

#End Region

#Region "Labels and book types"

    Public Function GetBookLabel() As String
        ' _Label falls back to the given text when the stored option is missing or blank; the same
        ' holds for the page and vol/cert labels.
        Return _Label("book_label", "Book")
    End Function

    Public Function GetPageLabel() As String
        Return _Label("page_label", "Page")
    End Function

    Public Function GetVolCertLabel() As String
        Return _Label("volcert_label", "Vol/Cert")
    End Function

    Private Function _Label(optionKey As String, defaultLabel As String) As String
        ' Each call builds a new UtilitiesProcesor on this processor's connection string and makes
        ' one option lookup.
        Dim label As String = Utilities().GetOption(New OptionCriteria With {.OptionKey = optionKey})
        Return If(String.IsNullOrWhiteSpace(label), defaultLabel, label)
    End Function

    Public Function GetBookType(bookTypeID As Int32) As BookType
        ' Returns Nothing for an unknown id.
        Return Query(Of BookType)(BookTypeSelect & "WHERE book_type_id = @bookTypeID", New With {bookTypeID}).FirstOrDefault()
    End Function

    Public Function GetBookTypesList() As List(Of BookTypeListItem)
        Return Query(Of BookTypeListItem)("SELECT book_type_id, book_type_name, is_auto_book FROM book_types ORDER BY book_type_name")
    End Function

    Public Function GetBookTypeComboBoxItems(criteria As BookTypeCriteria) As List(Of StandardComboBoxItem)
        ' No filter parameters; the optional blank item comes first with value 0.
        Return SelectionItems("SELECT book_type_name AS display_text, book_type_id AS value FROM book_types ORDER BY book_type_name", Nothing, criteria.IncludeBlankEntry)
    End Function

    Public Function HasAnyAutoBook() As Boolean
        Return ExecuteScalar(Of Boolean)("SELECT EXISTS (SELECT 1 FROM book_types WHERE is_auto_book)")
    End Function

    ''' <summary>
    ''' Adds a new book type (BookTypeId 0) or updates a stored one. With doValidation the name
    ''' must be given, and an auto book needs its current book number; the messages call the book
    ''' bookLabel. Nothing is saved when a rule fails.
    ''' </summary>
    Public Function SaveBookType(bookType As BookType, doValidation As Boolean, bookLabel As String) As List(Of ValidationItem)
        ' Both rules are checked before returning, so a caller can receive two items at once.
        Dim items As New List(Of ValidationItem)
        If doValidation Then
            If String.IsNullOrWhiteSpace(bookType.BookTypeName) Then
                items.Add(New ValidationItem With {.PropertyName = NameOf(bookType.BookTypeName), .Message = $"A {bookLabel} type name is required."})
            End If
            If bookType.IsAutoBook AndAlso String.IsNullOrWhiteSpace(bookType.CurrentBookNumber) Then
                items.Add(New ValidationItem With {.PropertyName = NameOf(bookType.CurrentBookNumber), .Message = $"An auto {bookLabel} type needs its current {bookLabel} number."})
            End If
            If items.Count > 0 Then Return items
        End If
        ' BookTypeId 0 inserts the row and writes the generated id back; any other id updates that
        ' row.
        If bookType.BookTypeId = 0 Then
            bookType.BookTypeId = ExecuteScalar(Of Int32)(
                "INSERT INTO book_types (book_type_name, is_auto_book, current_book_number, next_available_page, max_pages, allow_overage, auto_roll, increment_type) " &
                "VALUES (@BookTypeName, @IsAutoBook, @CurrentBookNumber, @NextAvailablePage, @MaxPages, @AllowOverage, @AutoRoll, @IncrementType) RETURNING book_type_id", bookType)
        Else
            Execute("UPDATE book_types SET book_type_name = @BookTypeName, is_auto_book = @IsAutoBook, current_book_number = @CurrentBookNumber, next_available_page = @NextAvailablePage, " &
                    "max_pages = @MaxPages, allow_overage = @AllowOverage, auto_roll = @AutoRoll, increment_type = @IncrementType WHERE book_type_id = @BookTypeId", bookType)
        End If
        Return items
    End Function

    ''' <summary>
    ''' Deletes the book type; its instruments keep no book type.
    ''' </summary>
    Public Sub DeleteBookType(bookTypeID As Int32)
        ' Instruments are detached first, so no instrument is left pointing at the deleted book
        ' type.
        Execute("UPDATE instruments SET book_type_id = NULL WHERE book_type_id = @bookTypeID; DELETE FROM book_types WHERE book_type_id = @bookTypeID", New With {bookTypeID})
    End Sub

    ''' <summary>
    ''' The book and first page a new document of the given pages gets: the next available page of
    ''' the current book while the document fits within maxPages, overage is allowed and the next
    ''' available page is within maxPages, or autoRoll is off; else page 1 of the next book, whose
    ''' number steps by the incrementType value.
    ''' </summary>
    Public Function GetBookTypeAutoRollInfo(currentBookNumber As String, currentPageNumber As String, nextAvailablePage As Int32, autoRoll As Boolean,
                                            allowOverage As Boolean, maxPages As Int32, pages As Int32, incrementType As IncrementTypes) As AutoRollInfo
        ' The document stays in the current book when autoRoll is off or the checked page fits
        ' maxPages. With overage the checked page is nextAvailablePage itself, so the document may
        ' start on the last page and run past it; without overage it is the last page used,
        ' nextAvailablePage + pages - 1. Example: maxPages 500, next page 498, 5 pages: without
        ' overage 502 > 500 rolls over; with overage 498 <= 500 stays, and NextAvailablePage
        ' becomes 503.
        If Not autoRoll OrElse nextAvailablePage + If(allowOverage, 0, pages - 1) <= maxPages Then
            Return New AutoRollInfo With {.BookNumber = currentBookNumber, .PageNumber = nextAvailablePage, .NextAvailablePage = nextAvailablePage + pages}
        End If
        ' Only the trailing digits change, with the enum's numeric value as the step, and their
        ' width is kept with leading zeros. Example: 'B0099' with a step of 1 becomes 'B0100', and
        ' '9' becomes '10' because PadLeft never truncates. A book number without trailing digits
        ' comes back unchanged.
        Dim nextBook As String = Regex.Replace(currentBookNumber, "\d+$", Function(number) (CLng(number.Value) + incrementType).ToString().PadLeft(number.Length, "0"c))
        ' The new book starts at page 1, so its next free page is 1 + pages; RolledToNewBook marks
        ' that a roll took place.
        Return New AutoRollInfo With {.BookNumber = nextBook, .PageNumber = 1, .NextAvailablePage = 1 + pages, .RolledToNewBook = True}
    End Function

#End Region

End Class
