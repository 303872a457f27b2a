''' <summary>
''' The historical index: a tree of listings and their page images.
''' </summary>
Public Class HistoricalIndexProcessor
    Inherits ImageTreeProcessor

    ''' <summary>
    ''' Every inherited query runs against historical_index keyed by historical_index_id and
    ''' historical_index_images keyed by historical_index_image_id, the image key being made by
    ''' trimming the trailing s from the table name.
    ''' </summary>
    Public Sub New()
        MyBase.New("historical_index", "historical_index_images")
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString, "historical_index", "historical_index_images")
    End Sub

    ''' <summary>
    ''' ByRef hands the listing back with the id the insert returned when it was new (id 0); an
    ''' update keeps the id it had.
    ''' </summary>
    Public Sub SaveListing(ByRef listingEntity As HistoricalIndexListingEntity)
        listingEntity.HistoricalIndexId = SaveItem(listingEntity, listingEntity.HistoricalIndexId)
    End Sub

    Public Sub SaveImage(ByRef imageEntity As HistoricalIndexImageEntity)
        imageEntity.HistoricalIndexImageId = SaveImageRow(imageEntity, imageEntity.HistoricalIndexImageId)
    End Sub

    Public Sub UpdateHistoricalIndexItemName(historicalIndexId As Integer, name As String)
        UpdateItemName(historicalIndexId, name)
    End Sub

    Public Function GetListingsCount() As Integer
        Return GetItemsCount()
    End Function

End Class
