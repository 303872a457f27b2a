''' <summary>
''' Business registrations.
''' </summary>
Public Class BusinessRegistrationProcessor
    Inherits BaseProcessor

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    ''' <summary>
    ''' The id of the registration the document recorded; 0 when none.
    ''' </summary>
    Public Function GetBusinessRegistrationIdByDocumentId(documentId As Integer) As Integer
        Return ExecuteScalar(Of Integer)("SELECT business_registration_id FROM business_registrations WHERE document_id = @documentId ORDER BY business_registration_id LIMIT 1",
                                         New With {documentId})
    End Function

End Class
