Namespace Enums

    ''' <summary>
    ''' Eagle has the value 0, so it is the value of any unset field of this type.
    ''' </summary>
    Public Enum AssessorServiceTypes
        Eagle
        Orion
    End Enum

End Namespace
