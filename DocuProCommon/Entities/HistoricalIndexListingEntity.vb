Namespace Entities

    ''' <summary>
    ''' A listing of the historical index tree; ParentId is Nothing for a top listing.
    ''' </summary>
    Public Class HistoricalIndexListingEntity
        Public Property HistoricalIndexId As Integer
        Public Property ParentId As Integer?
        Public Property Name As String
        Public Property IsRemoved As Boolean
        Public Property IsPrivate As Boolean
    End Class

End Namespace
