''' <summary>
''' The page images of documents.
''' </summary>
Public Class ImageProcessor
    Inherits BaseProcessor

    ''' <summary>
    ''' concat_ws skips NULL parts, so 'books/1' and 'p1.tif' give 'books/1/p1.tif', while a NULL
    ''' relative_path gives just the file name with no leading slash.
    ''' </summary>
    Private Const ImagePath As String = "concat_ws('/', relative_path, file_name) AS image_path"
    ''' <summary>
    ''' Shared tail of all three per-document queries; the leading space keeps it apart from the
    ''' column list, and page_number order makes list position follow page order.
    ''' </summary>
    Private Const DocumentPages As String = " FROM images WHERE document_id = @documentId ORDER BY page_number"

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Public Function GetImagesByDocumentId(documentId As Integer) As List(Of ImageInfo)
        Return Query(Of ImageInfo)("SELECT image_id, page_number, is_private, " & ImagePath & DocumentPages, New With {documentId})
    End Function

    Public Function GetImageEntitiesForDocument(documentId As Integer) As List(Of ImageEntity)
        Return Query(Of ImageEntity)("SELECT image_id, document_id, page_number, is_private, relative_path, file_name" & DocumentPages, New With {documentId})
    End Function

    Public Function GetPrintImageInfosForDocument(documentId As Integer) As List(Of PrintImageInfo)
        Return Query(Of PrintImageInfo)("SELECT page_number, " & ImagePath & DocumentPages, New With {documentId})
    End Function

    Public Sub UpdateImage(image As ImageEntity)
        ' Writes all five columns from the entity, so a caller changing one field must pass an
        ' entity carrying the rest, such as one from GetImageEntitiesForDocument.
        Execute("UPDATE images SET document_id = @DocumentId, page_number = @PageNumber, is_private = @IsPrivate, relative_path = @RelativePath, file_name = @FileName " &
                "WHERE image_id = @ImageId", image)
    End Sub

    Public Sub UpdateImageFileAndPath(imageId As Integer, relativePath As String, fileName As String)
        Execute("UPDATE images SET relative_path = @relativePath, file_name = @fileName WHERE image_id = @imageId", New With {imageId, relativePath, fileName})
    End Sub

End Class
