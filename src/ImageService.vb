' Serves a document's image data in three shapes (ImageInfo, ImageEntity and PrintImageInfo lists)
' and writes image changes back. Everything goes through one ImageProcessor created on first use.
' That same instance handles both reads and updates for the life of the service object, and the
' optional connection string chosen at construction decides how it is built.
Imports DocuProCommon.Entities
Imports DocuProCommon.POCO
Imports Processors

Public Class ImageService
    Private _imageProcessor As Lazy(Of ImageProcessor)
    Private ReadOnly _connectionString As String = String.Empty

#Region "Constructors"
    Public Sub New()
        _InitializeProcessors()
    End Sub
    Public Sub New(connectionString As String)
        _connectionString = connectionString
        _InitializeProcessors()
    End Sub
#End Region

#Region "Private Methods"
    Private Sub _InitializeProcessors()
        ' Lazy defers the processor and runs the loader below at most once per service instance.
        _imageProcessor = New Lazy(Of ImageProcessor)(AddressOf _LoadImageProcessor)
    End Sub
    Private Function _LoadImageProcessor() As ImageProcessor
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return (New ImageProcessor())
        Else
            Return (New ImageProcessor(_connectionString))
        End If
    End Function
#End Region

#Region "Method Wrappers"
    Public Function GetImagesByDocumentId(documentId As Integer) As List(Of ImageInfo)
        Return (_imageProcessor.Value).GetImagesByDocumentId(documentId)
    End Function
    Public Function GetImageEntitiesForDocument(documentId As Integer) As List(Of ImageEntity)
        Return (_imageProcessor.Value).GetImageEntitiesForDocument(documentId)
    End Function
    Public Function GetPrintImageInfosForDocument(documentId As Integer) As List(Of PrintImageInfo)
        Return (_imageProcessor.Value).GetPrintImageInfosForDocument(documentId)
    End Function
    Public Sub UpdateImage(currentImage As ImageEntity)
        Call (_imageProcessor.Value).UpdateImage(currentImage)
    End Sub
    ''' <summary>
    ''' The relative path and the file name are sent as separate values, so any joining of the two
    ''' is left to the processor.
    ''' </summary>
    Public Sub UpdateImageFileAndPath(imageId As Integer, relativePath As String, fileName As String)
        Call (_imageProcessor.Value).UpdateImageFileAndPath(imageId, relativePath, fileName)
    End Sub
#End Region

End Class
