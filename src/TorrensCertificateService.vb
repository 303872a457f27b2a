' Exposes Torrens certificate operations by forwarding each call unchanged to one
' TorrensCertificateProcessor, which is created on first use and reused for the life of the
' service instance. A connection string given to the constructor goes to that processor. Without
' one, the processor is built with its parameterless constructor.
Imports DocuProCommon.Core
Imports DocuProCommon.Criteria
Imports DocuProCommon.Entities
Imports DocuProCommon.Enums
Imports DocuProCommon.POCO
Imports DocuProCommon.POCO.Lookups
Imports Processors

Public Class TorrensCertificateService
    ''' <summary>
    ''' Wrapped in Lazy so that building the service creates no processor. The first Value access
    ''' runs the factory once.
    ''' </summary>
    Private _torrensCertificateProcessor As Lazy(Of TorrensCertificateProcessor)
    Private ReadOnly _connectionString As String = String.Empty

    Sub New()

        'this constructor will take advantage of the default connection string
        'that's supplied the application...
        _InitializeProcessors()

    End Sub


    Sub New(connectionString As String)

        'this constructor is used to pass the newly provided connection string to the processor...
        _connectionString = connectionString
        _InitializeProcessors()

    End Sub

    ''' <summary>
    ''' Initializes the processors.
    ''' </summary>
    Private Sub _InitializeProcessors()

        _torrensCertificateProcessor = New Lazy(Of TorrensCertificateProcessor)(Function() _LoadTorrensCertificateProcessor)

    End Sub

    ''' <summary>
    ''' Loads the torrens certificate processor.
    ''' </summary>
    Private Function _LoadTorrensCertificateProcessor() As TorrensCertificateProcessor

        ' A whitespace-only value such as "  " counts as no connection string, so the default
        ' constructor is used.
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return New TorrensCertificateProcessor
        Else
            Return New TorrensCertificateProcessor(_connectionString)
        End If

    End Function


    ''' <summary>
    ''' No argument checks are made here, so a null entity reaches the processor as given.
    ''' </summary>
    Public Sub AddTorrensCertificateEntity(certificateToAdd As TorrensCertificateEntity)

        _torrensCertificateProcessor.Value.AddTorrensCertificateEntity(certificateToAdd)

    End Sub


    Public Function GetAutoDocumentIndexingOption() As Boolean

        Return _torrensCertificateProcessor.Value.GetAutoDocumentIndexingOption()

    End Function


    Public Function GetCertificateTypesForSelection(criteria As TorrensCertificateLookupItemCriteria) As List(Of StandardComboBoxItem)

        Return _torrensCertificateProcessor.Value.GetCertificateTypesForSelection(criteria)

    End Function


    Public Function GetCertificateInternalTypeForCertificateType(certificateTypeId As Integer) As TorrensCertificateInternalTypes

        Return _torrensCertificateProcessor.Value.GetCertificateInternalTypeForCertificateType(certificateTypeId)

    End Function

End Class
