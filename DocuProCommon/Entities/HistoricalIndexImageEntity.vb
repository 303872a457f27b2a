Namespace Entities

    ''' <summary>
    ''' One page image of a historical index listing, linked to HistoricalIndexListingEntity by
    ''' HistoricalIndexId.
    ''' </summary>
    Public Class HistoricalIndexImageEntity
        Public Property HistoricalIndexImageId As Integer
        Public Property HistoricalIndexId As Integer
        Public Property PageNumber As Integer
        Public Property FileName As String
    End Class

End Namespace
