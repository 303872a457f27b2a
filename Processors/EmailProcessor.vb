''' <summary>
''' Checks e-mail addresses. The checks need no database, so the connection string is not kept.
''' </summary>
Public Class EmailProcessor

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
    End Sub

    ''' <summary>
    ''' True for a plain address (no display name) that parses as an e-mail address.
    ''' </summary>
    Public Function IsEmailAddressValid(emailAddress As String) As Boolean
        Dim parsed As MailAddress = Nothing
        Return MailAddress.TryCreate(emailAddress, parsed) AndAlso parsed.Address = emailAddress.Trim()
    End Function

    Public Function AreAnyEmailAddressesInvalid(emailAddresses As List(Of String)) As Boolean
        Return emailAddresses.Any(Function(emailAddress) Not IsEmailAddressValid(emailAddress))
    End Function

End Class
