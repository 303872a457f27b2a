Namespace Entities

    ''' <summary>
    ''' An item of the book vault tree; ParentId is Nothing for a top item.
    ''' </summary>
    Public Class BookVaultEntity
        Public Property BookVaultId As Integer
        Public Property ParentId As Integer?
        Public Property Name As String
        Public Property IsRemoved As Boolean
        Public Property IsPrivate As Boolean
    End Class

End Namespace
