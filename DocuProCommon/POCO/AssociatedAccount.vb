Namespace POCO

    ''' <summary>
    ''' An account and the account group it belongs to, if any.
    ''' </summary>
    Public Class AssociatedAccount
        Public Property AccountId As Integer
        Public Property AccountName As String
        Public Property AccountGroupId As Integer?
    End Class

End Namespace
