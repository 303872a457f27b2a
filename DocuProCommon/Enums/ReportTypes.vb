Namespace Enums

    ''' <summary>
    ''' Numbering starts at 1, so an unset field holding 0 names no report.
    ''' </summary>
    Public Enum ReportTypes
        CPLRenewal = 1
        BusinessRegistrationRenewal = 2
        BusinessRegistrationForm = 3
    End Enum

End Namespace
