Namespace Criteria

    ''' <summary>
    ''' Limits certificate types to one internal type (all when Nothing), with an optional blank first entry.
    ''' </summary>
    Public Class TorrensCertificateLookupItemCriteria
        Public Property InternalType As Enums.TorrensCertificateInternalTypes?
        Public Property IncludeBlankEntry As Boolean
    End Class

End Namespace
