Namespace POCO

    ''' <summary>
    ''' Whether an item is checked out to someone other than the asker, and who holds it when it
    ''' is checked out at all.
    ''' </summary>
    Public Class CheckoutResponse
        Public Property IsCheckedOut As Boolean
        Public Property UserId As Integer
        Public Property UserName As String
        Public Property Workstation As String
        Public Property ApplicationId As String
        Public Property CheckoutDate As Date?
    End Class

End Namespace
