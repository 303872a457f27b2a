Namespace POCO

    ''' <summary>
    ''' An account group and the ids of the accounts that belong to it.
    ''' </summary>
    Public Class AccountGroup
        Public Property AccountGroupId As Integer
        Public Property AccountGroupName As String
        Public Property AccountIds As New List(Of Integer)
    End Class

End Namespace
