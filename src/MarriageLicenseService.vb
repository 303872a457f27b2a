' Handles marriage license lookups and settings. These cover state-specific field lists,
' validation settings data, end reason, state and race entities, state parsing, master control
' number checks, and saving field settings. Calls go to one lazily created
' MarriageLicenseProcessor. Several lookups first check their arguments with Core.Argument. The
' three criteria lookups share one rule: a criteria object needs a non-blank description or
' abbreviation, or else a positive id.
Imports DocuProCommon
Imports DocuProCommon.Criteria
Imports DocuProCommon.Entities
Imports DocuProCommon.OptionsForms.InitializationInfo
Imports DocuProCommon.POCO.InitializationInfo
Imports Processors

Public Class MarriageLicenseService
    Private _marriageLicenseProcessor As Lazy(Of MarriageLicenseProcessor)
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
    Private Sub _InitializeProcessors()
        _marriageLicenseProcessor = New Lazy(Of MarriageLicenseProcessor)(AddressOf _LoadMarriageLicenseProcessor)
    End Sub
    Private Function _LoadMarriageLicenseProcessor() As MarriageLicenseProcessor
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return (New MarriageLicenseProcessor())
        Else
            Return (New MarriageLicenseProcessor(_connectionString))
        End If
    End Function
#End Region

#Region "Method Wrappers"
    Public Function GetMarriageFieldsForState(marriageState As Enums.MarriageStates, context As Enums.FieldValidationContexts) As List(Of MarriageStateFieldEntity)
        Return (_marriageLicenseProcessor.Value).GetMarriageFieldsForState(marriageState, context)
    End Function
    ''' <summary>
    ''' Makes two processor calls, one for all field types and one for the state's fields. The
    ''' state's fields are always fetched in the MarriageSettings validation context, whatever the
    ''' caller's context.
    ''' </summary>
    Public Function GetMarriageFieldValidationSettingsInitializationInfo(marriageState As Enums.MarriageStates) As MarriageFieldValidationInitializationInfo
        Dim data = New MarriageFieldValidationInitializationInfo()

        data.MarriageFieldTypes = _marriageLicenseProcessor.Value.GetMarriageFieldTypes()
        data.MarriageFields = _marriageLicenseProcessor.Value.GetMarriageFieldsForState(marriageState, Enums.FieldValidationContexts.MarriageSettings)

        Return (data)
    End Function
    Public Function GetMarriageEndReasonEntity(criteria As MarriageEndReasonCriteria) As MarriageEndReasonEntity
        ' When the description is blank, the id is checked instead, with a missing id passed as 0.
        ' For example, a description of "" with EndReasonId Nothing sends 0 to the check. When the
        ' description is present but the id is missing, the description is checked. When both are
        ' present, no check runs. criteria itself must not be Nothing, because its properties are
        ' read here.
        If String.IsNullOrWhiteSpace(criteria.EndReasonDescription) Then
            Core.Argument.IsNumericAndGreaterThanZero(criteria.EndReasonId.GetValueOrDefault(), "criteria.EndReasonId")
        ElseIf Not criteria.EndReasonId.HasValue Then
            Core.Argument.IsNotNullOrWhiteSpace(criteria.EndReasonDescription, "criteria.EndReasonDescription")
        End If

        Return (_marriageLicenseProcessor.Value).GetMarriageEndReasonEntity(criteria)
    End Function
    Public Function GetMarriageStateEntity(criteria As StateCriteria) As MarriageStateEntity
        ' Follows the same rule as the end reason lookup, using StateAbbreviation and StateId. For
        ' example, StateAbbreviation "  " with StateId 5 passes 5 to the check.
        If String.IsNullOrWhiteSpace(criteria.StateAbbreviation) Then
            Core.Argument.IsNumericAndGreaterThanZero(criteria.StateId.GetValueOrDefault(), "criteria.StateId")
        ElseIf Not criteria.StateId.HasValue Then
            Core.Argument.IsNotNullOrWhiteSpace(criteria.StateAbbreviation, "criteria.StateAbbreviation")
        End If

        Return (_marriageLicenseProcessor.Value).GetMarriageStateEntity(criteria)
    End Function
    Public Function GetMarriageRaceEntity(criteria As MarriageRaceCriteria) As MarriageRaceEntity
        ' Follows the same rule again, with RaceDescription and MarriageRaceId.
        If String.IsNullOrWhiteSpace(criteria.RaceDescription) Then
            Core.Argument.IsNumericAndGreaterThanZero(criteria.MarriageRaceId.GetValueOrDefault(), "criteria.MarriageRaceId")
        ElseIf Not criteria.MarriageRaceId.HasValue Then
            Core.Argument.IsNotNullOrWhiteSpace(criteria.RaceDescription, "criteria.RaceDescription")
        End If

        Return (_marriageLicenseProcessor.Value).GetMarriageRaceEntity(criteria)
    End Function
    Public Function GetMarriageStateFromString(stateString As String) As Enums.MarriageStates
        ' The check runs before the first Value read, so it happens even before any processor
        ' exists.
        Core.Argument.IsNotNullOrWhiteSpace(stateString, "stateString")

        Return (_marriageLicenseProcessor.Value).GetMarriageStateFromString(stateString)
    End Function
    Public Function IsMasterControlNumberUsed(masterControlNumber As String) As Boolean
        Core.Argument.IsNotNullOrWhiteSpace(masterControlNumber, "masterControlNumber")

        Return (_marriageLicenseProcessor.Value).IsMasterControlNumberUsed(masterControlNumber)
    End Function
    ''' <summary>
    ''' Unlike the lookups above, there is no argument check here; the list goes straight to the
    ''' processor.
    ''' </summary>
    Public Sub UpdateMarriageLicenseSettings(marriageStateFieldEntities As List(Of MarriageStateFieldEntity))
        Call (_marriageLicenseProcessor.Value).UpdateMarriageLicenseSettings(marriageStateFieldEntities)
    End Sub
#End Region
End Class
