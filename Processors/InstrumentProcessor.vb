''' <summary>
''' Instruments (the types of document recorded): their groups, associations, fees, report
''' definitions and forms.
''' </summary>
Public Class InstrumentProcessor
    Inherits BaseProcessor

    ''' <summary>
    ''' Limits fee items to the fee structure the department assigned to the instrument in
    ''' department_instruments; items of other structures, or an instrument the department has no
    ''' row for, yield nothing. It has no ORDER BY so it can both be extended and wrapped in EXISTS.
    ''' </summary>
    Private Const FeeItemsSelect As String =
        "SELECT f.fee_item_id, f.fee_structure_id, f.instrument_id, f.fee_item_name, f.amount FROM fee_items f " &
        "JOIN department_instruments di ON di.fee_structure_id = f.fee_structure_id AND di.instrument_id = f.instrument_id " &
        "WHERE f.instrument_id = @instrumentId AND di.department_id = @departmentId"
    ''' <summary>
    ''' Ends in WHERE, so each caller must append a condition.
    ''' </summary>
    Private Const FormsSelect As String = "SELECT instrument_form_id, instrument_id, form_name, report_type FROM instrument_forms WHERE "

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

#Region "Lookups"

    Public Function GetInstrumentsForSelection(criteria As InstrumentCriteria) As List(Of StandardComboBoxItem)
        ' The ::integer cast lets PostgreSQL type the parameter when InstrumentGroupId is Nothing,
        ' which lists every instrument; a set id lists only that group.
        Return SelectionItems("SELECT instrument_name AS display_text, instrument_id AS value FROM instruments " &
                              "WHERE @InstrumentGroupId::integer IS NULL OR instrument_group_id = @InstrumentGroupId ORDER BY instrument_name",
                              criteria, criteria.IncludeBlankEntry)
    End Function

    Public Function GetInstrumentGroupComboBoxItems(criteria As InstrumentGroupCriteria) As List(Of StandardComboBoxItem)
        ' The query takes no parameters, so criteria only decides whether a blank entry is added.
        Return SelectionItems("SELECT instrument_group_name AS display_text, instrument_group_id AS value FROM instrument_groups ORDER BY instrument_group_name",
                              Nothing, criteria.IncludeBlankEntry)
    End Function

    Public Function IsInstrumentDocumentType(instrumentId As Integer) As Boolean
        Return ExecuteScalar(Of Boolean)("SELECT is_document_type FROM instruments WHERE instrument_id = @instrumentId", New With {instrumentId})
    End Function

    Public Function DoesInstrumentUseAutoBook(instrumentId As Integer) As Boolean
        ' The inner join means an instrument with no book type, or with a book type id that
        ' matches none, returns no row at all.
        Return ExecuteScalar(Of Boolean)(
            "SELECT b.is_auto_book FROM instruments i JOIN book_types b ON b.book_type_id = i.book_type_id WHERE i.instrument_id = @instrumentId", New With {instrumentId})
    End Function

    ''' <summary>
    ''' Every instrument with the book type it is associated with.
    ''' </summary>
    Public Function GetBookTypeAssociatedInstrumentsList() As List(Of AssociatedInstrument)
        ' The alias puts book_type_id in the associated_id column, the same column the
        ' custom-field-group list below fills from another field, so one type serves both lists.
        Return Query(Of AssociatedInstrument)("SELECT instrument_id, instrument_name, book_type_id AS associated_id FROM instruments ORDER BY instrument_name")
    End Function

    ''' <summary>
    ''' Every instrument with the custom field group it is associated with.
    ''' </summary>
    Public Function GetCustomFieldGroupAssociatedInstrumentsList() As List(Of AssociatedInstrument)
        Return Query(Of AssociatedInstrument)("SELECT instrument_id, instrument_name, custom_field_group_id AS associated_id FROM instruments ORDER BY instrument_name")
    End Function

    Public Function GetInstrumentIDsAssciatedToBookType(bookTypeID As Integer) As List(Of Integer)
        Return Query(Of Integer)("SELECT instrument_id FROM instruments WHERE book_type_id = @bookTypeID ORDER BY instrument_id", New With {bookTypeID})
    End Function

#End Region

#Region "Fees"

    ''' <summary>
    ''' The instrument's fee items in the fee structure that the department uses for it.
    ''' </summary>
    Public Function GetFeeItemsForDepartmentAndInstrument(instrumentId As Integer, departmentId As Integer) As List(Of FeeItemEntity)
        ' Appends only the ordering to the shared select, so this list and the check below agree
        ' on which items count.
        Return Query(Of FeeItemEntity)(FeeItemsSelect & " ORDER BY f.fee_item_id", New With {instrumentId, departmentId})
    End Function

    Public Function DoesInstrumentHaveFeeItemsForDepartment(instrumentId As Integer, departmentId As Integer) As Boolean
        ' EXISTS stops at the first matching item and is true exactly when the list above would be
        ' non-empty.
        Return ExecuteScalar(Of Boolean)($"SELECT EXISTS ({FeeItemsSelect})", New With {instrumentId, departmentId})
    End Function

    Public Function GetFeeStructureDepartmentInstruments(feeStructureId As Integer, departmentId As Integer) As List(Of DepartmentInstrument)
        ' Lists only instruments that this department has assigned to this fee structure, sorted
        ' by instrument name.
        Return Query(Of DepartmentInstrument)(
            "SELECT di.department_id, di.instrument_id, i.instrument_name, di.fee_structure_id FROM department_instruments di " &
            "JOIN instruments i ON i.instrument_id = di.instrument_id WHERE di.fee_structure_id = @feeStructureId AND di.department_id = @departmentId " &
            "ORDER BY i.instrument_name", New With {feeStructureId, departmentId})
    End Function

    Public Sub UpdateDepartmentInstrumentFeeStructureId(departmentId As Integer, instrumentId As Integer, feeStructureId As Integer)
        ' Upsert on (department_id, instrument_id): the first call adds the row, a later one moves
        ' the instrument to the new structure, which changes which fee items the methods above
        ' return.
        Execute("INSERT INTO department_instruments (department_id, instrument_id, fee_structure_id) VALUES (@departmentId, @instrumentId, @feeStructureId) " &
                "ON CONFLICT (department_id, instrument_id) DO UPDATE SET fee_structure_id = EXCLUDED.fee_structure_id",
                New With {departmentId, instrumentId, feeStructureId})
    End Sub

#End Region

#Region "Report definitions and forms"

    Public Function GetReportDefinitionsForInstrumentType(instrumentTypeId As Integer) As List(Of ReportDefinition)
        ' Sorted by report type; the conflict key used below allows one definition per instrument
        ' and report type.
        Return Query(Of ReportDefinition)(
            "SELECT d.report_definition_id, d.report_definition_name, d.report_type FROM instrument_report_definitions ird " &
            "JOIN report_definitions d ON d.report_definition_id = ird.report_definition_id WHERE ird.instrument_id = @instrumentTypeId " &
            "ORDER BY d.report_type", New With {instrumentTypeId})
    End Function

    ''' <summary>
    ''' The definition the instrument uses for the report type; 0 when none is set.
    ''' </summary>
    Public Function GetReportDefinitionIdForInstrumentTypeAndReportType(instrumentId As Integer, reportType As ReportTypes) As Integer
        ' Both the instrument and the report type must match; a definition the instrument has for
        ' another report type is not returned.
        Return ExecuteScalar(Of Integer)(
            "SELECT report_definition_id FROM instrument_report_definitions WHERE instrument_id = @instrumentId AND report_type = @reportType",
            New With {instrumentId, reportType})
    End Function

    ''' <summary>
    ''' Sets the definition the instrument uses for the report type; Nothing clears it.
    ''' </summary>
    Public Sub UpdateInstrumentTypeReportDefinition(instrumentTypeId As Integer, reportType As ReportTypes, reportDefinitionId As Integer?)
        ' A value upserts the row for that instrument and report type; Nothing deletes it, after
        ' which the lookup above returns 0. Both statements take the same object, and the delete
        ' ignores reportDefinitionId.
        Execute(If(reportDefinitionId.HasValue,
                   "INSERT INTO instrument_report_definitions (instrument_id, report_type, report_definition_id) VALUES (@instrumentTypeId, @reportType, @reportDefinitionId) " &
                   "ON CONFLICT (instrument_id, report_type) DO UPDATE SET report_definition_id = EXCLUDED.report_definition_id",
                   "DELETE FROM instrument_report_definitions WHERE instrument_id = @instrumentTypeId AND report_type = @reportType"),
                New With {instrumentTypeId, reportType, reportDefinitionId})
    End Sub

    Public Function GetInstrumentFormsForInstrumentType(instrumentTypeId As Integer) As List(Of InstrumentForm)
        Return Query(Of InstrumentForm)(FormsSelect & "instrument_id = @instrumentTypeId ORDER BY form_name", New With {instrumentTypeId})
    End Function

    Public Function GetInstrumentFormsForInstrumentAndReportType(instrumentTypes As List(Of Integer), reportType As ReportTypes) As List(Of InstrumentForm)
        ' ANY needs an array, so the list is converted; an empty list returns no forms. The member
        ' is named explicitly because VB infers anonymous member names only from simple names, not
        ' from a call such as ToArray.
        Return Query(Of InstrumentForm)(FormsSelect & "instrument_id = ANY(@instrumentTypes) AND report_type = @reportType ORDER BY form_name",
                                        New With {.instrumentTypes = instrumentTypes.ToArray(), reportType})
    End Function

#End Region

End Class
