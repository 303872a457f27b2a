Namespace Enums

    ''' <summary>
    ''' Numbering starts at 1, so an unset PartyType holds 0, which names neither party type.
    ''' </summary>
    Public Enum PartyTypes
        Grantor = 1
        Grantee = 2
    End Enum

End Namespace
