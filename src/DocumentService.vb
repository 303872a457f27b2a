' Exposes document, book type, assessor number and related-document operations by forwarding each
' call to one of six processors, each wrapped in a Lazy so it is only built the first time a
' method needs it. All six processors take the single connection string fixed at construction, so
' one service instance always talks to one data source. Most methods are one-line pass-throughs.
' GetDocumentsForDocumentGrids and GetReturnDocumentFormInitializationInfo combine results from
' several processors. They read stored options through the utilities processor, then fill the
' criteria or form info with them before returning.
Imports DocuPro.Common
Imports DocuProCommon.Criteria
Imports DocuProCommon.Entities
Imports DocuProCommon.POCO
Imports DocuProCommon.POCO.Lookups
Imports DocuProCommon.Core
Imports DocuProCommon.Core.Attributes
Imports DocuProCommon.Enums
Imports DocuProCommon.POCO.InitializationInfo
Imports Processors

Public Class DocumentService
    ''' <summary>
    ''' Each Lazy field holds at most one processor per service instance: the factory runs on the
    ''' first .Value access and later calls reuse that instance. A processor a caller never reaches,
    ''' such as the instrument processor, is never constructed.
    ''' </summary>
    Private _documentProcessor As Lazy(Of DocumentProcessor)
    Private _utilitiesProcessor As Lazy(Of UtilitiesProcesor)
    Private _departmentProcessor As Lazy(Of DepartmentProcessor)
    Private _userProcessor As Lazy(Of UserProcessor)
    Private _instrumentProcessor As Lazy(Of InstrumentProcessor)
    Private _relatedDocumentProcessor As Lazy(Of RelatedDocumentProcessor)
    ''' <summary>
    ''' ReadOnly, so it can only be set in a constructor. It stays empty when the parameterless
    ''' constructor is used, and the loaders then fall back to each processor's parameterless
    ''' constructor.
    ''' </summary>
    Private ReadOnly _connectionString As String = String.Empty

#Region "Constructor"

    ''' <summary>
    ''' Leaves the connection string empty, so every processor created later is built with its own
    ''' parameterless constructor.
    ''' </summary>
    Public Sub New()
        _InitializeProcessors()
    End Sub

    ''' <summary>
    ''' A null, empty or whitespace-only argument behaves exactly like the parameterless
    ''' constructor, because every loader tests with String.IsNullOrWhiteSpace.
    ''' </summary>
    Public Sub New(connectionString As String)
        _connectionString = connectionString
        _InitializeProcessors()
    End Sub

#End Region ' End Constructor

#Region "Private Methods"

    ''' <summary>
    ''' Only creates the Lazy wrappers; no processor is constructed here. The lambdas read
    ''' _connectionString when they first run, not when they are created. Calling this again would
    ''' replace the wrappers and discard any processors already built.
    ''' </summary>
    Private Sub _InitializeProcessors()
        _documentProcessor = New Lazy(Of DocumentProcessor)(Function() _LoadDocumentProcessor())
        _utilitiesProcessor = New Lazy(Of UtilitiesProcesor)(Function() _LoadUtilitiesProcessor())
        _departmentProcessor = New Lazy(Of DepartmentProcessor)(Function() _LoadDepartmentProcessor())
        _userProcessor = New Lazy(Of UserProcessor)(Function() _LoadUserProcessor())
        _instrumentProcessor = New Lazy(Of InstrumentProcessor)(Function() _LoadInstrumentProcessor())
        _relatedDocumentProcessor = New Lazy(Of RelatedDocumentProcessor)(Function() _LoadRelatedDocumentProcessor())
    End Sub

    ''' <summary>
    ''' Every loader in this region follows the same rule. A blank connection string, for example ""
    ''' or "   ", selects the parameterless constructor; any other value is passed through
    ''' unchanged.
    ''' </summary>
    Private Function _LoadDepartmentProcessor() As DepartmentProcessor
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return (New DepartmentProcessor())
        End If
        Return (New DepartmentProcessor(_connectionString))

    End Function
    Private Function _LoadDocumentProcessor() As DocumentProcessor
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return (New DocumentProcessor())
        End If
        Return (New DocumentProcessor(_connectionString))

    End Function
    Private Function _LoadInstrumentProcessor() As InstrumentProcessor
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return (New InstrumentProcessor())
        End If
        Return (New InstrumentProcessor(_connectionString))

    End Function
    Private Function _LoadUserProcessor() As UserProcessor
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return (New UserProcessor())
        End If
        Return (New UserProcessor(_connectionString))
    End Function
    Private Function _LoadUtilitiesProcessor() As UtilitiesProcesor
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return (New UtilitiesProcesor())
        End If
        Return (New UtilitiesProcesor(_connectionString))
    End Function
    Private Function _LoadRelatedDocumentProcessor() As RelatedDocumentProcessor
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return (New RelatedDocumentProcessor())
        End If
        Return (New RelatedDocumentProcessor(_connectionString))
    End Function
#End Region ' End Private Methods

#Region "Public Methods"

    ''' <summary>
    ''' The public methods below forward to a processor via .Value, which creates that processor on
    ''' first use. Where Argument checks appear, they run before .Value, so they are evaluated
    ''' before any processor is touched.
    ''' </summary>
    Public Sub AddDocumentEntity(newDocument As DocumentEntity)
        _documentProcessor.Value.AddDocumentEntity(newDocument)
    End Sub
    Public Sub AddDocumentInstrumentEntity(newDocumentInstrument As DocumentInstrumentEntity)
        _documentProcessor.Value.AddDocumentInstrumentEntity(newDocumentInstrument)
    End Sub
    Public Sub AddRelatedDocumentEntity(relatedDocument As RelatedDocumentEntity)
        _relatedDocumentProcessor.Value.AddRelatedDocumentEntity(relatedDocument)
    End Sub
    Public Sub ClearReleasedByOnDocuments(documentsToClearReleasedByField As List(Of String))
        _documentProcessor.Value.ClearReleasedByOnDocuments(documentsToClearReleasedByField)
    End Sub
    Public Sub DeleteBookType(bookTypeID As Int32)
        _documentProcessor.Value.DeleteBookType(bookTypeID)
    End Sub
    ''' <summary>
    ''' Three DoesDocumentExist overloads identify a document by its numeric id, by its number plus
    ''' book/page/volume-certificate fields, or by its number within a department. Each overload
    ''' delegates to the matching processor overload.
    ''' </summary>
    Public Function DoesDocumentExist(documentId As Int32) As Boolean
        Return _documentProcessor.Value.DoesDocumentExist(documentId)
    End Function
    Public Function DoesDocumentExist(docNumber As String, book As String, page As String, volCert As String) As Boolean
        Return _documentProcessor.Value.DoesDocumentExist(docNumber, book, page, volCert)
    End Function
    Public Function DoesDocumentExist(docNumber As String, departmentId As Int32) As Boolean
        Return _documentProcessor.Value.DoesDocumentExist(docNumber, departmentId)
    End Function
    Public Function GetPagesInDocument(docNumber As String, departmentId As Int32) As Int32
        Return _documentProcessor.Value.GetPagesInDocument(docNumber, departmentId)
    End Function
    Public Function GetDocument(docNumber As String, departmentId As Int32) As DocumentEntity
        Return _documentProcessor.Value.GetDocument(docNumber, departmentId)
    End Function
    Public Function DoDocumentsContainOnlyPrivateImages(documentIds As List(Of Int32)) As Boolean
        Return _documentProcessor.Value.DoDocumentsContainOnlyPrivateImages(documentIds)
    End Function
    Public Function DoDocumentsContainAnyPrivateImages(documentIds As List(Of Int32)) As Boolean
        Return _documentProcessor.Value.DoDocumentsContainAnyPrivateImages(documentIds)
    End Function
    Public Function GetAssessorNumbersByDocumentId(criteria As AssessorNumberCriteria) As List(Of AssessorNumber)
        Return _documentProcessor.Value.GetAssessorNumbersByDocumentId(criteria)
    End Function
    Public Function GetAssessorNumberID(assessorNumber As String, documentId As Int32) As Int32
        Return _documentProcessor.Value.GetAssessorNumberID(assessorNumber, documentId)
    End Function
    Public Function GetBookLabel() As String
        Return _documentProcessor.Value.GetBookLabel()
    End Function
    Public Function GetBookType(bookTypeID As Int32) As BookType
        Return _documentProcessor.Value.GetBookType(bookTypeID)
    End Function
    ''' <summary>
    ''' All eight arguments are handed to the processor unchanged and in the same order; this
    ''' service adds no defaults or checks of its own.
    ''' </summary>
    Public Function GetBookTypeAutoRollInfo(currentBookNumber As String, currentPageNumber As String, nextAvailablePage As Int32, autoRoll As Boolean, allowOverage As Boolean, maxPages As Int32,
                                            pages As Int32, incrementType As DocuProCommon.Enums.IncrementTypes) As AutoRollInfo
        Return _documentProcessor.Value.GetBookTypeAutoRollInfo(currentBookNumber, currentPageNumber, nextAvailablePage, autoRoll, allowOverage, maxPages, pages, incrementType)
    End Function
    Public Function GetBookTypesList() As List(Of BookTypeListItem)
        Return _documentProcessor.Value.GetBookTypesList()
    End Function
    Public Function GetBookTypeComboBoxItems(criteria As BookTypeCriteria) As List(Of StandardComboBoxItem)
        Return _documentProcessor.Value.GetBookTypeComboBoxItems(criteria)
    End Function
    Public Function GetDocumentClasses(documentId As Int32) As List(Of DocumentClass)
        Return _documentProcessor.Value.GetDocumentClasses(documentId)
    End Function
    Public Function GetDocumentEntity(documentId As Int32) As DocumentEntity
        Return _documentProcessor.Value.GetDocumentEntity(documentId)
    End Function
    Public Function GetDocumentIDForEPackageAndSequence(packageNumber As String, documentSequence As Int32) As Int64
        Return _documentProcessor.Value.GetDocumentIDForEPackageAndSequence(packageNumber, documentSequence)
    End Function
    Public Function GetEarliestDocumentRecordedDate() As Date
        Return _documentProcessor.Value.GetEarliestDocumentRecordedDate()
    End Function
    Public Function GetDocumentsForDocumentGrids(criteria As DocumentSearchCriteria(Of DocumentsGridDocumentQueryableItem)) As List(Of DocumentsGridDocument)
        ' Overwrites whatever UseLongTimeFormat the caller set with the current
        ' "use_long_time_format" option. The grid query therefore always follows the stored
        ' setting. This mutates the caller's criteria object.
        criteria.UseLongTimeFormat = _utilitiesProcessor.Value.GetBooleanOption(New OptionCriteria() With {.OptionKey = "use_long_time_format"})
        Return _documentProcessor.Value.GetDocumentsForDocumentGrids(criteria)
    End Function
    <ExcludeFromCodeCoverage(ExcludeFromCodeCoverageReasons.TestDataAccess)>
    Public Function GetDocumentsRecordedCount(criteria As DocumentsRecordedCriteria) As Int32
        Return _documentProcessor.Value.GetDocumentsRecordedCount(criteria)
    End Function
    <ExcludeFromCodeCoverage(ExcludeFromCodeCoverageReasons.TestDataAccess)>
    Public Function GetRecordingVolumeBySourceChartData(criteria As RecordingVolumeBySourceCriteria) As List(Of RecordingVolumeBySourceDataPoint)
        Return _documentProcessor.Value.GetRecordingVolumeBySourceChartData(criteria)
    End Function
    Public Function GetDocumentIdsWithNumbers(criteria As DocumentSearchCriteria(Of MinimalDocumentSearchResult)) As List(Of DocumentIDWithNumber)
        Argument.IsNotNull(criteria, "critera")
        Return _documentProcessor.Value.GetDocumentIdsWithNumbers(criteria)
    End Function
    Public Function GetDocumentImagesForDocuments(criteria As GetDocumentImagesCriteria) As List(Of DocumentImage)
        Argument.IsNotNull(criteria, "criteria")
        Return _documentProcessor.Value.GetDocumentImagesForDocuments(criteria)
    End Function
    Public Function GetDocumentNumberForDocumentID(documentID As Int32) As String
        Return _documentProcessor.Value.GetDocumentNumberForDocumentID(documentID)
    End Function
    Public Function GetPageLabel() As String
        Return _documentProcessor.Value.GetPageLabel()
    End Function
    Public Function GetPreviousDocumentIdByDocumentNumber(criteria As PreviousDocumentCriteria) As String
        ' Both the criteria object and its CurrentDocumentNumber are checked here before the
        ' document processor is reached.
        Argument.IsNotNull(criteria, "Criteria")
        Argument.IsNotNullOrWhiteSpace(criteria.CurrentDocumentNumber, "Current Document Number")
        Return _documentProcessor.Value.GetPreviousDocumentIdByDocumentNumber(criteria)
    End Function
    Public Function GetRecordingYearsForSelection() As List(Of StandardComboBoxItem)
        Return _documentProcessor.Value.GetRecordingYearsForSelection()
    End Function
    ''' <summary>
    ''' Builds the return-documents form settings in a fixed order. First it resolves the assessor
    ''' service type and whether a service URL is configured. Next come the per-user control state
    ''' and the user's departments, then assessor details, which are loaded only when a URL exists.
    ''' Last, any saved department selection that no longer matches a listed department is cleared
    ''' from the control state.
    ''' </summary>
    Public Function GetReturnDocumentFormInitializationInfo(userId As Int32) As ReturnDocumentsFormInitializationInfo
        Dim rsInfo As New ReturnDocumentsFormInitializationInfo()
        ' When "ea_service_type" is blank, neither URL branch runs, assessorServiceUrl stays empty
        ' and IsAssesorServiceDefined ends up False.
        Dim assessorServiceTypeVal As String = _utilitiesProcessor.Value.GetOption(New OptionCriteria() With {
                                                                                     .OptionKey = "ea_service_type"
                                                                                   })
        Dim assessorServiceUrl As String = String.Empty
        rsInfo.OverrideDaysRemaining = _utilitiesProcessor.Value.GetOverrideDaysRemaining()
        If Not String.IsNullOrWhiteSpace(assessorServiceTypeVal) Then
            ' Any non-blank value other than "Eagle" maps to Orion, compared case-insensitively.
            ' For example, "eagle" gives Eagle, while "Orion" or "xyz" both give Orion.
            rsInfo.AssessorServiceType = If(assessorServiceTypeVal.Equals("Eagle", StringComparison.OrdinalIgnoreCase), DocuProCommon.Enums.AssessorServiceTypes.Eagle, DocuProCommon.Enums.AssessorServiceTypes.Orion)
            'Is an assesor service enabled or not
            If rsInfo.AssessorServiceType = DocuProCommon.Enums.AssessorServiceTypes.Eagle Then
                ' The URL is read only to decide whether an assessor service is defined; it is not
                ' stored on rsInfo.
                assessorServiceUrl = _utilitiesProcessor.Value.GetOption(
                                                                 New OptionCriteria() With {
                                                                                            .OptionKey = "ea_service_url"
                                                                                           }
                                                                        )
            ElseIf rsInfo.AssessorServiceType = DocuProCommon.Enums.AssessorServiceTypes.Orion Then
                assessorServiceUrl = _utilitiesProcessor.Value.GetOption(
                                                                 New OptionCriteria() With {
                                                                                            .OptionKey = "orion_service_url"
                                                                                           }
                                                                        )
            End If
        End If
        ' True only when the URL option belonging to the selected service type is non-blank. This
        ' flag gates all the assessor loading below.
        rsInfo.IsAssesorServiceDefined = Not String.IsNullOrWhiteSpace(assessorServiceUrl)
        ' Unlike the other options in this method, this one is read per user. Its value is a
        ' "|"-separated list of name=value pieces that the loop at the end of this method
        ' inspects.
        rsInfo.ControlState = _utilitiesProcessor.Value.GetOption(
                                                                  New OptionCriteria() With {
                                                                                             .OptionKey = "rtn_doc_state",
                                                                                             .UserId = userId
                                                                                            }
                                                                 )
        'Since we are in a grid, need to work with the Department Name/ID
        'Ensure that all Departments are displayed to the user that are assigned
        Dim filteredIDs As List(Of Int32) = _userProcessor.Value.GetUserDepartments(userId)
        ' Limits the department list to the user's assigned departments and adds an extra first
        ' item with empty text ahead of them.
        Dim criteria As New DepartmentCriteria()
        criteria.DepartmentIDFilters = filteredIDs
        criteria.IncludeAdditionalItemFirst = True
        criteria.AdditionalFirstItemText = String.Empty
        rsInfo.Departments = _departmentProcessor.Value.GetDepartmentsForSelection(criteria)
        ' When no service is defined, InstrumentGroups, SendImagesToAssessor, SystemUserId and the
        ' credential/site properties are left at whatever ReturnDocumentsFormInitializationInfo
        ' initialises them to.
        If rsInfo.IsAssesorServiceDefined Then
            'Get instrument information
            rsInfo.InstrumentGroups = _instrumentProcessor.Value.GetInstrumentGroupComboBoxItems(New InstrumentGroupCriteria())
            ' Defaults to True when the option is missing, and it applies to both Eagle and Orion.
            rsInfo.SendImagesToAssessor = _utilitiesProcessor.Value.GetBooleanOption(
                                                                 New OptionCriteria() With {
                                                                                            .OptionKey = "ea_service_include_images",
                                                                                            .BooleanReturnValueIfOptionDoesntExist = True
                                                                                           }
                                                                                    )
            rsInfo.SystemUserId = _utilitiesProcessor.Value.GetSystemUserId()
            ' Eagle needs a username and password, while Orion needs a site id and user id; each
            ' branch fills only its own pair.
            If rsInfo.AssessorServiceType = DocuProCommon.Enums.AssessorServiceTypes.Eagle Then
                rsInfo.AssessorServicePassword = _utilitiesProcessor.Value.GetOption(
                                                                 New OptionCriteria() With {
                                                                                            .OptionKey = "ea_service_password"
                                                                                           }
                                                                                    )
                rsInfo.AssessorServiceUsername = _utilitiesProcessor.Value.GetOption(
                                                                 New OptionCriteria() With {
                                                                                            .OptionKey = "ea_service_username"
                                                                                           }
                                                                                    )
            ElseIf rsInfo.AssessorServiceType = DocuProCommon.Enums.AssessorServiceTypes.Orion Then
                rsInfo.OrionSiteID = _utilitiesProcessor.Value.GetOption(
                                                                 New OptionCriteria() With {
                                                                                            .OptionKey = "orion_service_siteid"
                                                                                           }
                                                                        )
                rsInfo.OrionUserID = _utilitiesProcessor.Value.GetOption(
                                                                 New OptionCriteria() With {
                                                                                            .OptionKey = "orion_service_userid"
                                                                                           }
                                                                        )
            End If
        End If

        ' Splitting always yields at least one piece, even for an empty state string. A state with
        ' no "|" is therefore treated as a single piece.
        Dim formStatePieces() As String = rsInfo.ControlState.Split("|")
        If formStatePieces.Length > 0 Then
            For Each piece As String In formStatePieces
                ' The match is case-insensitive and uses Contains, so "cboDepartments=Recorder"
                ' and "CBODEPARTMENTS=x" both qualify. Only pieces that split into exactly two
                ' parts on "=" are examined, so "cboDepartments=a=b" is ignored.
                If piece.ToLower().Contains("cbodepartments") Then
                    Dim valuePieces() As String = piece.Split("=")
                    If valuePieces.Length = 2 Then
                        Dim itemDisplayText As String = valuePieces(1)
                        ' Matches on display text case-insensitively against the departments
                        ' loaded above. SingleOrDefault throws InvalidOperationException if two
                        ' departments share the same display text.
                        Dim selectedDept As StandardComboBoxItem = rsInfo.Departments.SingleOrDefault(Function(dept) dept.DisplayText.Equals(itemDisplayText, StringComparison.OrdinalIgnoreCase))
                        If selectedDept Is Nothing Then
                            'Department no longer exists, pass nothing back for the value so it wont be set in form by default
                            rsInfo.ControlState = rsInfo.ControlState.Replace(piece, "cboDepartments=")
                        End If
                    End If
                End If
            Next
        End If

        Return rsInfo
    End Function
    Public Function GetTotalImageCountForDocuments(documentIds As List(Of Int32), includePrivateImages As Boolean) As Int32
        Return _documentProcessor.Value.GetTotalImageCountForDocuments(documentIds, includePrivateImages)
    End Function
    Public Function GetDocumentsByDateDepartment(recordDateStart As Nullable(Of Date), recordDateEnd As Nullable(Of Date), departments As List(Of Int32)) As IEnumerable(Of DocumentDatesAndDepartmentEntity)
        Return _documentProcessor.Value.GetDocumentsByDateDepartment(recordDateStart, recordDateEnd, departments)
    End Function
    Public Function GetDocumentIdNumberRecordDateForDepartment(departmentId As Int32) As List(Of DocumentIdNumberRecordDate)
        Return _documentProcessor.Value.GetDocumentIdNumberRecordDateForDepartment(departmentId)
    End Function
    Public Function GetDocumentNotes(documentID As Int32) As String
        Return _documentProcessor.Value.GetDocumentNotes(documentID)
    End Function
    Public Function GetUCCDescription(documentId As Int32) As String
        Return _documentProcessor.Value.GetUCCDescription(documentId)
    End Function
    Public Function GetVolCertLabel() As String
        Return _documentProcessor.Value.GetVolCertLabel()
    End Function
    Public Function IsDocumentNumberInUseForDepartment(documentNumberToCheck As String, departmentId As Int32) As Boolean
        ' Requires non-blank document number text and a department id greater than zero before the
        ' processor is reached.
        Argument.IsNotNullOrWhiteSpace(documentNumberToCheck, "documentNumberToCheck")
        Argument.IsNumericAndGreaterThanZero(departmentId, "departmentId")
        Return _documentProcessor.Value.IsDocumentNumberInUseForDepartment(documentNumberToCheck, departmentId)
    End Function
    Public Function SaveBookType(bookType As BookType, doValidation As Boolean) As List(Of ValidationItem)
        ' The book label is fetched from the same document processor and handed to SaveBookType
        ' together with the validation flag. The returned list of ValidationItem comes straight
        ' from the processor.
        Dim bookLabel As String = _documentProcessor.Value.GetBookLabel()
        Return _documentProcessor.Value.SaveBookType(bookType, doValidation, bookLabel)
    End Function
    Public Function HasAnyAutoBook() As Boolean
        Return _documentProcessor.Value.HasAnyAutoBook()
    End Function
    Public Function RelatedExists(documentId As Int32, relatedId As Int32) As Boolean
        ' Goes to the related-document processor rather than the document processor, so it creates
        ' that processor on first use.
        Return _relatedDocumentProcessor.Value.RelatedExists(documentId, relatedId)
    End Function
    <ExcludeFromCodeCoverage(ExcludeFromCodeCoverageReasons.TestDataAccess)>
    Public Sub UpdateFileNumber(documentId As Int32, fileNumber As String)
        _documentProcessor.Value.UpdateFileNumber(documentId, fileNumber)
    End Sub
#End Region ' End Public Methods

End Class
