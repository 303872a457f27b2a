Namespace POCO

    Public Class Account
        Public Property AccountId As Integer
        Public Property AccountName As String
        ''' <summary>
        ''' A new account starts active; AccountGroupId stays Nothing until the account is put in a
        ''' group.
        ''' </summary>
        Public Property IsActive As Boolean = True
        Public Property AccountGroupId As Integer?
    End Class

End Namespace
