''' <summary>
''' The book vault: a tree of items and their page images.
''' </summary>
Public Class BookVaultProcessor
    Inherits ImageTreeProcessor

    ''' <summary>
    ''' Binds the shared ImageTreeProcessor logic to the book_vault item table and the
    ''' book_vault_images image table.
    ''' </summary>
    Public Sub New()
        MyBase.New("book_vault", "book_vault_images")
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString, "book_vault", "book_vault_images")
    End Sub

    ''' <summary>
    ''' The id returned by SaveItem is written back onto the entity, so a caller holding it sees the
    ''' stored key.
    ''' </summary>
    Public Sub SaveVault(ByRef vaultEntity As BookVaultEntity)
        vaultEntity.BookVaultId = SaveItem(vaultEntity, vaultEntity.BookVaultId)
    End Sub

    ''' <summary>
    ''' The id returned by SaveImageRow is written back onto the image entity in the same way.
    ''' </summary>
    Public Sub SaveImage(ByRef imageEntity As BookVaultImageEntity)
        imageEntity.BookVaultImageId = SaveImageRow(imageEntity, imageEntity.BookVaultImageId)
    End Sub

    Public Sub UpdateBookVaultItemName(bookVaultID As Integer, name As String)
        UpdateItemName(bookVaultID, name)
    End Sub

    Public Function GetVaultCount() As Integer
        Return GetItemsCount()
    End Function

End Class
