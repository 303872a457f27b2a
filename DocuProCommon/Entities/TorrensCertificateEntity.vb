Namespace Entities

    ''' <summary>
    ''' A certificate with its number and type; DocumentId is Nothing when no document is linked.
    ''' </summary>
    Public Class TorrensCertificateEntity
        Public Property TorrensCertificateId As Integer
        Public Property CertificateNumber As String
        Public Property CertificateTypeId As Integer
        Public Property DocumentId As Integer?
    End Class

End Namespace
