''' <summary>
''' Torrens certificates and their types.
''' </summary>
Public Class TorrensCertificateProcessor
    Inherits BaseProcessor

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    ''' <summary>
    ''' Stores a new certificate and sets its TorrensCertificateId.
    ''' </summary>
    Public Sub AddTorrensCertificateEntity(certificate As TorrensCertificateEntity)
        ' RETURNING hands back the id the database gave the new row, and that id is written into
        ' the same entity, so the caller reads it from the object it passed in.
        certificate.TorrensCertificateId = ExecuteScalar(Of Integer)(
            "INSERT INTO torrens_certificates (certificate_number, certificate_type_id, document_id) VALUES (@CertificateNumber, @CertificateTypeId, @DocumentId) " &
            "RETURNING torrens_certificate_id", certificate)
    End Sub

    ''' <summary>
    ''' Whether documents are indexed automatically for certificates: the torrens_auto_document_indexing option.
    ''' </summary>
    Public Function GetAutoDocumentIndexingOption() As Boolean
        ' Only the key is set here, so UserId and the fallback for an unstored option stay at the
        ' criteria's defaults.
        Return Utilities().GetBooleanOption(New OptionCriteria With {.OptionKey = "torrens_auto_document_indexing"})
    End Function

    Public Function GetCertificateTypesForSelection(criteria As TorrensCertificateLookupItemCriteria) As List(Of StandardComboBoxItem)
        ' A null InternalType turns the filter off and lists every certificate type; the criteria
        ' is also the query's parameter source, and IncludeBlankEntry is passed on to
        ' SelectionItems.
        Return SelectionItems("SELECT certificate_type_name AS display_text, certificate_type_id AS value FROM torrens_certificate_types " &
                              "WHERE @InternalType::integer IS NULL OR internal_type = @InternalType ORDER BY certificate_type_name", criteria, criteria.IncludeBlankEntry)
    End Function

    Public Function GetCertificateInternalTypeForCertificateType(certificateTypeId As Integer) As TorrensCertificateInternalTypes
        ' The type's internal_type column is read straight into the enum, so the stored numbers
        ' have to line up with the enum's values.
        Return ExecuteScalar(Of TorrensCertificateInternalTypes)("SELECT internal_type FROM torrens_certificate_types WHERE certificate_type_id = @certificateTypeId",
                                                                 New With {certificateTypeId})
    End Function

End Class
