Namespace Enums

    ''' <summary>
    ''' The states whose marriage licences have rules of their own; Standard serves every other state.
    ''' </summary>
    Public Enum MarriageStates
        Standard
        Colorado
        Missouri
        Texas
    End Enum

End Namespace
