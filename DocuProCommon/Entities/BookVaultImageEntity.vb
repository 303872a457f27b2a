Namespace Entities

    ''' <summary>
    ''' One page image of a book vault item, linked to it by BookVaultId.
    ''' </summary>
    Public Class BookVaultImageEntity
        Public Property BookVaultImageId As Integer
        Public Property BookVaultId As Integer
        Public Property PageNumber As Integer
        Public Property FileName As String
    End Class

End Namespace
