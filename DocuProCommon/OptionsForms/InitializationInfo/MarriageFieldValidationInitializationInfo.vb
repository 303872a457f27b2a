Namespace OptionsForms.InitializationInfo

    ''' <summary>
    ''' Data for the marriage field validation form: the choices of field type and the stored rule
    ''' for each field.
    ''' </summary>
    Public Class MarriageFieldValidationInitializationInfo
        Public Property MarriageFieldTypes As List(Of POCO.Lookups.StandardComboBoxItem)
        Public Property MarriageFields As List(Of Entities.MarriageStateFieldEntity)
    End Class

End Namespace
