' Answers instrument queries: selection lists, associated instruments, fee items, report
' definitions and forms, and auto-book and document-type flags. It also updates instrument fee
' structures and report definitions. An InstrumentProcessor and a ReportsProcessor back it, each
' in its own Lazy built from the same connection string, so a caller that never needs reports
' never creates the ReportsProcessor. Most methods forward to the instrument processor.
' GetInstrumentOptionsInitializationInfo combines both, pairing each report type's available
' definitions with the one currently chosen for the instrument.
Imports DocuProCommon
Imports DocuProCommon.Criteria
Imports DocuProCommon.Entities
Imports DocuProCommon.OptionsForms.InitializationInfo
Imports DocuProCommon.POCO
Imports DocuProCommon.POCO.Lookups
Imports Processors

Public Class InstrumentService
    ''' <summary>
    ''' Used by every wrapper and by the options initializer.
    ''' </summary>
    Private _instrumentProcessor As Lazy(Of InstrumentProcessor)
    ''' <summary>
    ''' Only GetInstrumentOptionsInitializationInfo reads this, so it is created the first time that
    ''' method runs.
    ''' </summary>
    Private _reportsProcessor As Lazy(Of ReportsProcessor)
    Private ReadOnly _connectionString As String = String.Empty

#Region "Constructors"
    Public Sub New()
        _InitializeProcessors()
    End Sub
    Public Sub New(connectionString As String)
        _connectionString = connectionString
        _InitializeProcessors()
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Both Lazy objects are set up together, but each factory runs independently when its own
    ''' Value is first read.
    ''' </summary>
    Private Sub _InitializeProcessors()
        _instrumentProcessor = New Lazy(Of InstrumentProcessor)(AddressOf _LoadInstrumentProcessor)
        _reportsProcessor = New Lazy(Of ReportsProcessor)(AddressOf _LoadReportsProcessor)
    End Sub
    Private Function _LoadInstrumentProcessor() As InstrumentProcessor
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return (New InstrumentProcessor())
        Else
            Return (New InstrumentProcessor(_connectionString))
        End If
    End Function
    Private Function _LoadReportsProcessor() As ReportsProcessor
        ' Applies the same blank-string test to the same field as the instrument loader, so both
        ' processors always get the same connection choice.
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return (New ReportsProcessor())
        Else
            Return New ReportsProcessor(_connectionString)
        End If
    End Function
#End Region

#Region "Method Wrappers"
    Public Function GetInstrumentsForSelection(criteria As InstrumentCriteria) As List(Of StandardComboBoxItem)
        Return (_instrumentProcessor.Value).GetInstrumentsForSelection(criteria)
    End Function
    Public Function GetBookTypeAssociatedInstrumentsList() As List(Of AssociatedInstrument)
        Return (_instrumentProcessor.Value).GetBookTypeAssociatedInstrumentsList()
    End Function
    Public Function GetCustomFieldGroupAssociatedInstrumentsList() As List(Of AssociatedInstrument)
        Return (_instrumentProcessor.Value).GetCustomFieldGroupAssociatedInstrumentsList()
    End Function
    Public Function GetFeeItemsForDepartmentAndInstrument(instrumentId As Integer, departmentId As Integer) As List(Of FeeItemEntity)
        Return (_instrumentProcessor.Value).GetFeeItemsForDepartmentAndInstrument(instrumentId, departmentId)
    End Function
    Public Function GetFeeStructureDepartmentInstruments(feeStructureId As Integer, departmentId As Integer) As List(Of DepartmentInstrument)
        Return (_instrumentProcessor.Value).GetFeeStructureDepartmentInstruments(feeStructureId, departmentId)
    End Function
    Public Function GetInstrumentGroupComboBoxItems(criteria As InstrumentGroupCriteria) As List(Of StandardComboBoxItem)
        Return (_instrumentProcessor.Value).GetInstrumentGroupComboBoxItems(criteria)
    End Function
    Public Function GetInstrumentIDsAssciatedToBookType(bookTypeID As Integer) As List(Of Integer)
        Return (_instrumentProcessor.Value).GetInstrumentIDsAssciatedToBookType(bookTypeID)
    End Function
    Public Function GetReportDefinitionsForInstrumentType(instrumentTypeId As Integer) As List(Of ReportDefinition)
        Return (_instrumentProcessor.Value).GetReportDefinitionsForInstrumentType(instrumentTypeId)
    End Function
    ''' <summary>
    ''' Returns a single definition id as an Integer for one instrument and report type. The
    ''' initializer below uses this to mark the current selection.
    ''' </summary>
    Public Function GetReportDefinitionIdForInstrumentTypeAndReportType(instrumentId As Integer, reportType As Enums.ReportTypes) As Integer
        Return (_instrumentProcessor.Value).GetReportDefinitionIdForInstrumentTypeAndReportType(instrumentId, reportType)
    End Function
    Public Function GetInstrumentFormsForInstrumentType(instrumentTypeId As Integer) As List(Of InstrumentForm)
        Return (_instrumentProcessor.Value).GetInstrumentFormsForInstrumentType(instrumentTypeId)
    End Function
    ''' <summary>
    ''' Accepts several instrument types at once, unlike GetInstrumentFormsForInstrumentType, which
    ''' takes a single id.
    ''' </summary>
    Public Function GetInstrumentFormsForInstrumentAndReportType(instrumentTypes As List(Of Integer), reportType As Enums.ReportTypes) As List(Of InstrumentForm)
        Return (_instrumentProcessor.Value).GetInstrumentFormsForInstrumentAndReportType(instrumentTypes, reportType)
    End Function
    ''' <summary>
    ''' Builds the options-form data for three report types: CPLRenewal, BusinessRegistrationRenewal
    ''' and BusinessRegistrationForm. For each type, the reports processor supplies the combo box
    ''' choices and the instrument processor supplies the selected definition id. That makes six
    ''' calls and creates both processors if they are not built yet. For instrumentId 12, the CPL
    ''' pair becomes the CPLRenewal definition list plus the id returned for (12, CPLRenewal).
    ''' </summary>
    Public Function GetInstrumentOptionsInitializationInfo(instrumentId As Integer) As InstrumentOptionsInitializationInfo
        Dim data As New InstrumentOptionsInitializationInfo

        ' CPL Renewal Report Definitions 
        data.CPLRenewalFormatOptions = (_reportsProcessor.Value).GetReportDefinitionComboBoxItemsByReportType(Enums.ReportTypes.CPLRenewal)
        data.SelectedCPLRenewalFormat = (_instrumentProcessor.Value).GetReportDefinitionIdForInstrumentTypeAndReportType(instrumentId, Enums.ReportTypes.CPLRenewal)

        ' Business Registration Report Definitions 
        data.BusinessRegistrationRenewalFormatOptions = (_reportsProcessor.Value).GetReportDefinitionComboBoxItemsByReportType(Enums.ReportTypes.BusinessRegistrationRenewal)
        data.SelectedBusinessRegistrationRenewalFormat = (_instrumentProcessor.Value).GetReportDefinitionIdForInstrumentTypeAndReportType(instrumentId, Enums.ReportTypes.BusinessRegistrationRenewal)

        ' Business Registration Form Report Definitions 
        data.BusinessRegistrationFormFormatOptions = (_reportsProcessor.Value).GetReportDefinitionComboBoxItemsByReportType(Enums.ReportTypes.BusinessRegistrationForm)
        data.SelectedBusinessRegistrationFormFormat = (_instrumentProcessor.Value).GetReportDefinitionIdForInstrumentTypeAndReportType(instrumentId, Enums.ReportTypes.BusinessRegistrationForm)

        ' All six properties are filled before returning. Adding a report type here means adding
        ' both its options list and its selected value.
        Return data
    End Function
    Public Function IsInstrumentDocumentType(instrumentId As Integer) As Boolean
        Return (_instrumentProcessor.Value).IsInstrumentDocumentType(instrumentId)
    End Function
    Public Sub UpdateDepartmentInstrumentFeeStructureId(departmentId As Integer, instrumentId As Integer, feeStructureId As Integer)
        Call (_instrumentProcessor.Value).UpdateDepartmentInstrumentFeeStructureId(departmentId, instrumentId, feeStructureId)
    End Sub
    ''' <summary>
    ''' reportDefinitionId is Integer?, so Nothing can be handed through to the processor.
    ''' </summary>
    Public Sub UpdateInstrumentTypeReportDefinition(instrumentTypeId As Integer, reportType As Enums.ReportTypes, reportDefinitionId As Integer?)
        Call (_instrumentProcessor.Value).UpdateInstrumentTypeReportDefinition(instrumentTypeId, reportType, reportDefinitionId)
    End Sub
    Public Function DoesInstrumentHaveFeeItemsForDepartment(instrumentId As Integer, departmentId As Integer) As Boolean
        Return (_instrumentProcessor.Value).DoesInstrumentHaveFeeItemsForDepartment(instrumentId, departmentId)
    End Function
    Public Function DoesInstrumentUseAutoBook(instrumentId As Integer) As Boolean
        Return (_instrumentProcessor.Value).DoesInstrumentUseAutoBook(instrumentId)
    End Function
#End Region
End Class
