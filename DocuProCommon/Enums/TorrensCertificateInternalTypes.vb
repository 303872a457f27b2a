Namespace Enums

    ''' <summary>
    ''' Numbering starts at 1; TorrensCertificateLookupItemCriteria uses Nothing, not 0, to mean
    ''' every type.
    ''' </summary>
    Public Enum TorrensCertificateInternalTypes
        CertificateOfTitle = 1
        CertificateOfPossessoryTitle = 2
    End Enum

End Namespace
