Namespace POCO

    ''' <summary>
    ''' One checkout record: which item and of what type, held by which user, from which workstation
    ''' and application, and since when.
    ''' </summary>
    Public Class CheckOutItem
        Public Property CheckoutId As Integer
        Public Property ItemId As Integer
        Public Property ItemType As Integer
        Public Property UserId As Integer
        Public Property UserName As String
        Public Property Workstation As String
        Public Property ApplicationId As String
        Public Property CheckoutDate As Date
    End Class

End Namespace
