' Wraps a BookVaultProcessor for vault and image records, flag updates, counts and table
' truncation, creating that processor on first use. The constructor choice decides only which
' processor constructor runs later: a null, empty or whitespace connection string falls back to
' the parameterless one. Every method passes its arguments straight through and shares the same
' lazily built processor for the life of the service object.
Imports DocuProCommon.Entities


Public Class BookVaultService

#Region "Class Level Variables"
    Private _bookVaultProcessor As Lazy(Of Processors.BookVaultProcessor)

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
        _bookVaultProcessor = New Lazy(Of Processors.BookVaultProcessor)(AddressOf _LoadBookVaultProcessor)
    End Sub

    Private Function _LoadBookVaultProcessor() As Processors.BookVaultProcessor
        Dim bookVaultProcessor As Processors.BookVaultProcessor
        ' Example: New BookVaultService(Nothing) leaves the field Nothing, IsNullOrWhiteSpace
        ' returns True, and the parameterless processor constructor is used.
        If (String.IsNullOrWhiteSpace(_connectionString)) Then
            bookVaultProcessor = New Processors.BookVaultProcessor()
        Else
            bookVaultProcessor = New Processors.BookVaultProcessor(_connectionString)
        End If

        Return bookVaultProcessor
    End Function
#End Region

#Region "BookVaultProcessor Methods"
    ''' <summary>
    ''' Returns a nullable Integer, so callers must handle Nothing as well as a number; the value
    ''' comes straight from the processor.
    ''' </summary>
    Public Function GetParentId(bookVaultId As Integer) As Integer?
        Return _bookVaultProcessor.Value.GetParentId(bookVaultId)

    End Function

    ''' <summary>
    ''' Declared ByRef, so the caller's own variable, not a copy of it, is what gets passed on to
    ''' the processor call.
    ''' </summary>
    Public Sub SaveVault(ByRef vaultEntity As BookVaultEntity)
        _bookVaultProcessor.Value.SaveVault(vaultEntity)
    End Sub

    Public Sub SaveImage(ByRef imageEntity As BookVaultImageEntity)
        _bookVaultProcessor.Value.SaveImage(imageEntity)
    End Sub

    Public Sub UpdateRemovedFlag(bookVaultID As Integer, removed As Boolean)
        _bookVaultProcessor.Value.UpdateRemovedFlag(bookVaultID, removed)
    End Sub

    Public Sub UpdateRestrictedFlag(bookVaultId As Integer, isPrivate As Boolean)
        _bookVaultProcessor.Value.UpdateRestrictedFlag(bookVaultId, isPrivate)
    End Sub

    Public Sub UpdateBookVaultItemName(bookVaultID As Integer, name As String)
        _bookVaultProcessor.Value.UpdateBookVaultItemName(bookVaultID, name)
    End Sub

    Public Function GetVaultCount() As Integer
        Return _bookVaultProcessor.Value.GetVaultCount()
    End Function

    Public Function GetImagesCount() As Integer
        Return _bookVaultProcessor.Value.GetImagesCount()

    End Function


    Public Sub TruncateTables()
        _bookVaultProcessor.Value.TruncateTables()
    End Sub


#End Region
End Class
