''' <summary>
''' Integration tests for InstrumentService, FieldOptionService and ERecordingService, run against
''' the fixture's shared migrated database. Each test seeds rows with raw SQL through Id or the
''' fixture's Query, calls a service, and checks the result against those known rows. Rows one test
''' adds stay for the other tests in the class. Tests therefore use their own names and ids, and
''' they pick out their own item where lists span the whole table.
''' </summary>
Public Class InstrumentServiceTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _db As DatabaseFixture
    Private ReadOnly _service As InstrumentService

    Public Sub New(db As DatabaseFixture)
        _db = db
        _service = New InstrumentService(db.ConnectionString)
    End Sub

    ''' <summary>
    ''' Runs an insert with RETURNING and takes the first id it returns.
    ''' </summary>
    Private Function Id(sql As String, Optional param As Object = Nothing) As Integer
        Return _db.Query(Of Integer)(sql, param).First()
    End Function

    <Fact>
    Public Sub Instruments_AreSelectedAndTheirAssociationsRead()
        Dim groupId As Integer = Id("INSERT INTO instrument_groups (instrument_group_name) VALUES ('Land') RETURNING instrument_group_id")
        Dim bookId As Integer = Id("INSERT INTO book_types (book_type_name, is_auto_book) VALUES ('Official', true) RETURNING book_type_id")
        ' Deed belongs to the Land group and the Official auto book; the assertions below read
        ' both links back through the service.
        Dim deedId As Integer = Id("INSERT INTO instruments (instrument_name, instrument_group_id, book_type_id) VALUES ('Deed', @groupId, @bookId) RETURNING instrument_id", New With {groupId, bookId})

        ' The blank entry comes first, then the group's single instrument.
        Assert.Equal({"", "Deed"}, _service.GetInstrumentsForSelection(New InstrumentCriteria With {.InstrumentGroupId = groupId, .IncludeBlankEntry = True}).Select(Function(item) item.DisplayText))
        Assert.Contains(_service.GetInstrumentGroupComboBoxItems(New InstrumentGroupCriteria), Function(item) item.Value = groupId)
        Assert.True(_service.IsInstrumentDocumentType(deedId))
        Assert.True(_service.DoesInstrumentUseAutoBook(deedId))
        Assert.Equal({deedId}, _service.GetInstrumentIDsAssciatedToBookType(bookId))
        Assert.Equal(bookId, _service.GetBookTypeAssociatedInstrumentsList().Single(Function(item) item.InstrumentId = deedId).AssociatedId)
        ' Deed has no custom field group, yet it still appears in the list, with a Nothing
        ' AssociatedId.
        Assert.Null(_service.GetCustomFieldGroupAssociatedInstrumentsList().Single(Function(item) item.InstrumentId = deedId).AssociatedId)
    End Sub

    <Fact>
    Public Sub Fees_FollowTheDepartmentsFeeStructure()
        Dim instrumentId As Integer = Id("INSERT INTO instruments (instrument_name) VALUES ('Lien') RETURNING instrument_id")
        Dim departmentId As Integer = Id("INSERT INTO departments (department_name) VALUES ('Recording') RETURNING department_id")
        ' Two fee structures are made, and each gets one fee item for Lien: "Old fee" at 5 and
        ' "New fee" at 7.5.
        Dim structures = _db.Query(Of Integer)("INSERT INTO fee_structures (fee_structure_name) VALUES ('2025'), ('2026') RETURNING fee_structure_id")
        _db.Query(Of Integer)("INSERT INTO fee_items (fee_structure_id, instrument_id, fee_item_name, amount) VALUES (@old, @instrumentId, 'Old fee', 5), (@new, @instrumentId, 'New fee', 7.5)",
                              New With {.old = structures(0), .new = structures(1), instrumentId})
        ' Fee items exist, but the department has no fee structure for this instrument yet, so the
        ' answer is False.
        Assert.False(_service.DoesInstrumentHaveFeeItemsForDepartment(instrumentId, departmentId))

        _service.UpdateDepartmentInstrumentFeeStructureId(departmentId, instrumentId, structures(0))
        ' Setting the structure a second time replaces the first. Afterwards only the second
        ' structure's "New fee" is returned.
        _service.UpdateDepartmentInstrumentFeeStructureId(departmentId, instrumentId, structures(1))
        Assert.True(_service.DoesInstrumentHaveFeeItemsForDepartment(instrumentId, departmentId))
        Dim fee = _service.GetFeeItemsForDepartmentAndInstrument(instrumentId, departmentId).Single()
        Assert.Equal(("New fee", 7.5D), (fee.FeeItemName, fee.Amount))
        Assert.Equal({"Lien"}, _service.GetFeeStructureDepartmentInstruments(structures(1), departmentId).Select(Function(item) item.InstrumentName))
    End Sub

    <Fact>
    Public Sub ReportDefinitionsAndForms_AreSetReadAndCleared()
        Dim instrumentId As Integer = Id("INSERT INTO instruments (instrument_name) VALUES ('Business') RETURNING instrument_id")
        Dim definitions = _db.Query(Of Integer)("INSERT INTO report_definitions (report_definition_name, report_type) VALUES ('Renewal A', 2), ('Form A', 3), ('CPL A', 1) RETURNING report_definition_id")
        _db.Query(Of Integer)("INSERT INTO instrument_forms (instrument_id, form_name, report_type) VALUES (@instrumentId, 'Renewal letter', 2), (@instrumentId, 'Application', 3)", New With {instrumentId})

        _service.UpdateInstrumentTypeReportDefinition(instrumentId, ReportTypes.BusinessRegistrationRenewal, definitions(0))
        _service.UpdateInstrumentTypeReportDefinition(instrumentId, ReportTypes.BusinessRegistrationForm, definitions(1))
        ' Both definitions that were set come back, Renewal first, then Form.
        Assert.Equal({"Renewal A", "Form A"}, _service.GetReportDefinitionsForInstrumentType(instrumentId).Select(Function(definition) definition.ReportDefinitionName))
        Dim info = _service.GetInstrumentOptionsInitializationInfo(instrumentId)
        ' The CPL renewal format was never set, so it reads 0, while CPL A is still offered as the
        ' only CPL option.
        Assert.Equal((0, definitions(0), definitions(1)), (info.SelectedCPLRenewalFormat, info.SelectedBusinessRegistrationRenewalFormat, info.SelectedBusinessRegistrationFormFormat))
        Assert.Equal("CPL A", info.CPLRenewalFormatOptions.Single().DisplayText)

        ' Passing Nothing clears the link, and the lookup then returns 0 rather than failing.
        _service.UpdateInstrumentTypeReportDefinition(instrumentId, ReportTypes.BusinessRegistrationRenewal, Nothing)
        Assert.Equal(0, _service.GetReportDefinitionIdForInstrumentTypeAndReportType(instrumentId, ReportTypes.BusinessRegistrationRenewal))
        Assert.Equal(2, _service.GetInstrumentFormsForInstrumentType(instrumentId).Count)
        ' Filtering by report type keeps only the Application form of the instrument's two forms.
        Assert.Equal({"Application"}, _service.GetInstrumentFormsForInstrumentAndReportType(New List(Of Integer) From {instrumentId}, ReportTypes.BusinessRegistrationForm).Select(Function(form) form.FormName))
    End Sub

    <Fact>
    Public Sub FieldOptions_AreSavedAndReplaced()
        Dim service As New FieldOptionService(_db.ConnectionString)
        ' Two options for form 4 are saved. The second save holds only Book and replaces the
        ' stored Book row: DefaultValue "2", IsVisible True and IsRequired False. Grantor is kept.
        service.SaveFieldOptions(New List(Of FieldOption) From {New FieldOption With {.FormId = 4, .FieldName = "Grantor", .IsRequired = True},
                                                               New FieldOption With {.FormId = 4, .FieldName = "Book", .DefaultValue = "1"}})
        service.SaveFieldOptions(New List(Of FieldOption) From {New FieldOption With {.FormId = 4, .FieldName = "Book", .IsVisible = True, .DefaultValue = "2"}})
        Dim options = service.GetFieldOptions(4)
        ' Options come back ordered by field name, Book before Grantor.
        Assert.Equal({"Book", "Grantor"}, options.Select(Function(item) item.FieldName))
        Assert.Equal(("2", True, False), (options(0).DefaultValue, options(0).IsVisible, options(0).IsRequired))
    End Sub

    <Fact>
    Public Sub EVendors_AreValidatedSavedAndDeleted()
        Dim service As New ERecordingService(_db.ConnectionString)
        Assert.Contains(service.GetStandardEVendorList(), Function(item) item.Value = "SIMPLIFILE")
        Dim vendor As New EVendor With {.VendorName = "Simplifile", .StandardVendorCode = "SIMPLIFILE"}
        ' A valid vendor saves with no messages. A second vendor whose name differs only by case
        ' and a trailing space gets one message and is not added, as the list shows.
        Assert.Empty(service.SaveEVendor(vendor, True))
        Assert.Single(service.SaveEVendor(New EVendor With {.VendorName = "simplifile "}, True))
        Assert.Equal({"Simplifile"}, service.GetEVendorList().Select(Function(item) item.VendorName))
        ' A successful delete returns no messages and leaves the vendor list empty.
        Assert.Empty(service.DeleteEVendor(vendor.EVendorId))
        Assert.Empty(service.GetEVendorList())
    End Sub

    <Fact>
    Public Sub ERejectionReasons_InUseAreMadeInactive()
        Dim service As New ERecordingService(_db.ConnectionString)
        Dim used As New ERejectionReason With {.Description = "Illegible"}
        Dim unused As New ERejectionReason With {.Description = "Unsigned"}
        ' A reason with no description fails with one message.
        Assert.Single(service.SaveERejectionReason(New ERejectionReason, True))
        Assert.Empty(service.SaveERejectionReason(used, True))
        Assert.Empty(service.SaveERejectionReason(unused, True))
        ' A package rejection now refers to used, so that reason can no longer be deleted
        ' outright.
        _db.Query(Of Integer)("INSERT INTO e_package_rejections (package_number, e_rejection_reason_id) VALUES ('P1', @ERejectionReasonId)", used)

        Assert.True(service.DeleteERejectionReason(unused.ERejectionReasonId).WasDeleted)
        ' Deleting the reason that is in use makes it inactive instead. ActiveOnly then returns
        ' nothing, and the full list holds only that inactive reason, since unused was deleted.
        Dim result = service.DeleteERejectionReason(used.ERejectionReasonId)
        Assert.Equal((False, True), (result.WasDeleted, result.WasMadeInactive))
        Assert.Empty(service.GetERejectionReasons(New ERejectionReasonCriteria With {.ActiveOnly = True}))
        Assert.Equal({False}, service.GetERejectionReasons(New ERejectionReasonCriteria).Select(Function(reason) reason.IsActive))
    End Sub

End Class
