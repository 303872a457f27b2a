''' <summary>
''' Exposes one lookup, from a document id to a business registration id, by forwarding it to a
''' BusinessRegistrationProcessor built lazily on the first call. The constructor taking a
''' connection string only stores it; the processor is created later, using that string unless it is
''' null, empty or whitespace, in which case the parameterless processor constructor runs. Repeated
''' calls on one service object reuse the same processor instance.
''' </summary>
Public Class BusinessRegistrationService
#Region "Class Level Variables"
    Private _businessRegistrationProcessor As Lazy(Of Processors.BusinessRegistrationProcessor)

    Private ReadOnly _connectionString As String = String.Empty
#End Region

#Region "Initialization"
    Public Sub New()
        _InitializeProcessors()
    End Sub

    Public Sub New(connectionString As String)
        _connectionString = connectionString
        _InitializeProcessors()
    End Sub

    Private Sub _InitializeProcessors()
        _businessRegistrationProcessor = New Lazy(Of Processors.BusinessRegistrationProcessor)(AddressOf _LoadBusinessRegistrationProcessor)
    End Sub

    Private Function _LoadBusinessRegistrationProcessor() As Processors.BusinessRegistrationProcessor
        Dim businessRegistrationProcessor As Processors.BusinessRegistrationProcessor
        If (String.IsNullOrWhiteSpace(_connectionString)) Then
            businessRegistrationProcessor = New Processors.BusinessRegistrationProcessor()
        Else
            businessRegistrationProcessor = New Processors.BusinessRegistrationProcessor(_connectionString)
        End If

        Return businessRegistrationProcessor
    End Function
#End Region

#Region "BusinessRegistrationProcessor Methods"
    Public Function GetBusinessRegistrationIdByDocumentId(documentId As Integer) As Integer
        Return _businessRegistrationProcessor.Value.GetBusinessRegistrationIdByDocumentId(documentId)
    End Function
#End Region
End Class
