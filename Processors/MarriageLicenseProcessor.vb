''' <summary>
''' Marriage licences: the fields each state's licence checks, and the lookups licences use.
''' </summary>
Public Class MarriageLicenseProcessor
    Inherits BaseProcessor

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

#Region "Fields"

    Public Function GetMarriageFieldsForState(marriageState As MarriageStates, context As FieldValidationContexts) As List(Of MarriageStateFieldEntity)
        Return Query(Of MarriageStateFieldEntity)(
            "SELECT marriage_state_field_id, marriage_state, validation_context, field_name, marriage_field_type_id, is_required FROM marriage_state_fields " &
            "WHERE marriage_state = @marriageState AND validation_context = @context ORDER BY field_name", New With {marriageState, context})
    End Function

    Public Function GetMarriageFieldTypes() As List(Of StandardComboBoxItem)
        Return Query(Of StandardComboBoxItem)("SELECT field_type_name AS display_text, marriage_field_type_id AS value FROM marriage_field_types ORDER BY marriage_field_type_id")
    End Function

    ''' <summary>
    ''' Stores each field, replacing the one stored for the same state, context and field name.
    ''' </summary>
    Public Sub UpdateMarriageLicenseSettings(marriageStateFieldEntities As List(Of MarriageStateFieldEntity))
        Execute("INSERT INTO marriage_state_fields (marriage_state, validation_context, field_name, marriage_field_type_id, is_required) " &
                "VALUES (@MarriageState, @ValidationContext, @FieldName, @MarriageFieldTypeId, @IsRequired) ON CONFLICT (marriage_state, validation_context, field_name) " &
                "DO UPDATE SET marriage_field_type_id = EXCLUDED.marriage_field_type_id, is_required = EXCLUDED.is_required", marriageStateFieldEntities)
    End Sub

#End Region

#Region "Lookups"

    Public Function GetMarriageEndReasonEntity(criteria As MarriageEndReasonCriteria) As MarriageEndReasonEntity
        Return _Lookup(Of MarriageEndReasonEntity)("marriage_end_reasons", "marriage_end_reason_id", "end_reason_description", criteria.EndReasonId, criteria.EndReasonDescription)
    End Function

    Public Function GetMarriageStateEntity(criteria As StateCriteria) As MarriageStateEntity
        Return _Lookup(Of MarriageStateEntity)("marriage_states", "marriage_state_id", "state_abbreviation", criteria.StateId, criteria.StateAbbreviation)
    End Function

    Public Function GetMarriageRaceEntity(criteria As MarriageRaceCriteria) As MarriageRaceEntity
        Return _Lookup(Of MarriageRaceEntity)("marriage_races", "marriage_race_id", "race_description", criteria.MarriageRaceId, criteria.RaceDescription)
    End Function

    ''' <summary>
    ''' The row whose id is id when it has a value, else whose text column equals text ignoring case; Nothing when none.
    ''' </summary>
    Private Function _Lookup(Of T)(table As String, idColumn As String, textColumn As String, id As Integer?, text As String) As T
        Return Query(Of T)($"SELECT * FROM {table} WHERE " & If(id.HasValue, $"{idColumn} = @id", $"lower({textColumn}) = lower(trim(@text))"), New With {id, text}).FirstOrDefault()
    End Function

    ''' <summary>
    ''' The marriage state a state name or abbreviation names; Standard for a state without rules of its own.
    ''' </summary>
    Public Function GetMarriageStateFromString(stateString As String) As MarriageStates
        Dim stateName As String = If(GetMarriageStateEntity(New StateCriteria With {.StateAbbreviation = stateString})?.StateName, stateString)
        Dim marriageState As MarriageStates
        Return If([Enum].TryParse(stateName.Replace(" ", ""), True, marriageState) AndAlso [Enum].IsDefined(marriageState), marriageState, MarriageStates.Standard)
    End Function

    Public Function IsMasterControlNumberUsed(masterControlNumber As String) As Boolean
        Return ExecuteScalar(Of Boolean)("SELECT EXISTS (SELECT 1 FROM marriage_licenses WHERE master_control_number = @masterControlNumber)", New With {masterControlNumber})
    End Function

#End Region

End Class
