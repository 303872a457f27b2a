Namespace Enums

    ''' <summary>
    ''' Reasons given to ExcludeFromCodeCoverageAttribute for leaving a member out of coverage.
    ''' </summary>
    Public Enum ExcludeFromCodeCoverageReasons
        ControllerMethod
        TestDataAccess
    End Enum

End Namespace
