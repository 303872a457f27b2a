Namespace Entities

    ''' <summary>
    ''' A field of a state's marriage licence and how it is checked in a validation context.
    ''' </summary>
    Public Class MarriageStateFieldEntity
        Public Property MarriageStateFieldId As Integer
        Public Property MarriageState As Enums.MarriageStates
        Public Property ValidationContext As Enums.FieldValidationContexts
        Public Property FieldName As String
        Public Property MarriageFieldTypeId As Integer
        Public Property IsRequired As Boolean
    End Class

End Namespace
