Namespace Entities

    ''' <summary>
    ''' Stored account group holding only the id and name, without the AccountIds list of
    ''' POCO.AccountGroup.
    ''' </summary>
    Public Class AccountGroupEntity
        Public Property AccountGroupId As Integer
        Public Property AccountGroupName As String
    End Class

End Namespace
