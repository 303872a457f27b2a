' Gives access to historical index listings and images. It reads parent ids and counts, saves
' entities, clears tables, and updates per-item flags and names. Every method forwards to one
' HistoricalIndexProcessor held in a Lazy, so construction costs nothing and all calls on an
' instance share that processor once it exists. A blank connection string falls back to the
' processor's default constructor.
Imports DocuProCommon.Entities
Imports Processors

Public Class HistoricalIndexService
    Private _historicalIndexProcessor As Lazy(Of HistoricalIndexProcessor)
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
        _historicalIndexProcessor = New Lazy(Of HistoricalIndexProcessor)(AddressOf _LoadHistoricalIndexProcessor)
    End Sub
    Private Function _LoadHistoricalIndexProcessor() As HistoricalIndexProcessor
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return (New HistoricalIndexProcessor())
        Else
            Return (New HistoricalIndexProcessor(_connectionString))
        End If
    End Function
#End Region

#Region "Method Wrappers"
    ''' <summary>
    ''' The Nullable result is returned unchanged, so callers must handle the no-value case
    ''' themselves.
    ''' </summary>
    Public Function GetParentId(historicalIndexId As Integer) As System.Nullable(Of Integer)
        Return (_historicalIndexProcessor.Value).GetParentId(historicalIndexId)
    End Function
    ''' <summary>
    ''' Because the parameter is ByRef, the caller's variable itself is what gets handed on to
    ''' SaveListing, not a separate local.
    ''' </summary>
    Public Sub SaveListing(ByRef listingEntity As HistoricalIndexListingEntity)
        Call (_historicalIndexProcessor.Value).SaveListing(listingEntity)
    End Sub
    ''' <summary>
    ''' Uses the same ByRef pass-through as SaveListing.
    ''' </summary>
    Public Sub SaveImage(ByRef imageEntity As HistoricalIndexImageEntity)
        Call (_historicalIndexProcessor.Value).SaveImage(imageEntity)
    End Sub
    Public Function GetListingsCount() As Integer
        Return (_historicalIndexProcessor.Value).GetListingsCount()
    End Function
    Public Function GetImagesCount() As Integer
        Return (_historicalIndexProcessor.Value).GetImagesCount()
    End Function
    Public Sub TruncateTables()
        Call (_historicalIndexProcessor.Value).TruncateTables()
    End Sub
    ''' <summary>
    ''' The flag updates and the rename take only an id, so each item is addressed purely by
    ''' historicalIndexId.
    ''' </summary>
    Public Sub UpdateRemovedFlag(historicalIndexId As Integer, removed As Boolean)
        Call (_historicalIndexProcessor.Value).UpdateRemovedFlag(historicalIndexId, removed)
    End Sub
    Public Sub UpdateRestrictedFlag(historicalIndexId As Integer, isPrivate As Boolean)
        Call (_historicalIndexProcessor.Value).UpdateRestrictedFlag(historicalIndexId, isPrivate)
    End Sub
    Public Sub UpdateHistoricalIndexItemName(historicalIndexId As Integer, name As String)
        Call (_historicalIndexProcessor.Value).UpdateHistoricalIndexItemName(historicalIndexId, name)
    End Sub
#End Region
End Class
