Namespace Enums

    ''' <summary>
    ''' Numbering starts at 1, so an unset field holding 0 matches no member.
    ''' </summary>
    Public Enum FieldValidationContexts
        MarriageSettings = 1
    End Enum

End Namespace
