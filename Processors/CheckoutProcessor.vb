''' <summary>
''' Checks items out to one user, workstation and application at a time.
''' </summary>
Public Class CheckoutProcessor
    Inherits BaseProcessor

    Private Const CheckoutSelect As String =
        "SELECT c.checkout_id, c.item_id, c.item_type, c.user_id, u.user_name, c.workstation, c.application_id, c.checkout_date " &
        "FROM checkouts c LEFT JOIN users u ON u.user_id = c.user_id "
    Private Const ItemFilter As String = "item_id = @itemId AND item_type = @itemType"
    Private Const HolderFilter As String = " AND user_id = @userId AND workstation IS NOT DISTINCT FROM @workstation AND application_id IS NOT DISTINCT FROM @applicationId"

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    ''' <summary>
    ''' Who holds the item; IsCheckedOut is set when it is held by another user, workstation or
    ''' application than the one asking.
    ''' </summary>
    Public Function IsCheckedOut(itemId As Integer, itemType As Integer, userId As Integer, workstation As String, applicationId As String) As CheckoutResponse
        Dim holder As CheckOutItem = Query(Of CheckOutItem)(CheckoutSelect & "WHERE " & ItemFilter, New With {itemId, itemType}).FirstOrDefault()
        If holder Is Nothing Then Return New CheckoutResponse
        Return New CheckoutResponse With {
            .IsCheckedOut = holder.UserId <> userId OrElse holder.Workstation <> workstation OrElse holder.ApplicationId <> applicationId,
            .UserId = holder.UserId, .UserName = holder.UserName, .Workstation = holder.Workstation,
            .ApplicationId = holder.ApplicationId, .CheckoutDate = holder.CheckoutDate}
    End Function

    ''' <summary>
    ''' Checks the item out unless it is checked out already.
    ''' </summary>
    Public Sub CheckOut(itemId As Integer, itemType As Integer, userId As Integer, workstation As String, applicationId As String)
        Execute("INSERT INTO checkouts (item_id, item_type, user_id, workstation, application_id) " &
                "VALUES (@itemId, @itemType, @userId, @workstation, @applicationId) ON CONFLICT DO NOTHING",
                New With {itemId, itemType, userId, workstation, applicationId})
    End Sub

    ''' <summary>
    ''' Releases the item when this user, workstation and application hold it.
    ''' </summary>
    Public Sub CheckIn(itemId As Integer, itemType As Integer, userId As Integer, workstation As String, applicationId As String)
        Execute("DELETE FROM checkouts WHERE " & ItemFilter & HolderFilter, New With {itemId, itemType, userId, workstation, applicationId})
    End Sub

    ''' <summary>
    ''' Releases the item whoever holds it.
    ''' </summary>
    Public Sub CheckIn(itemId As Integer, itemType As Integer)
        Execute("DELETE FROM checkouts WHERE " & ItemFilter, New With {itemId, itemType})
    End Sub

    Public Function GetCheckouts() As List(Of CheckOutItem)
        Return Query(Of CheckOutItem)(CheckoutSelect & "ORDER BY c.checkout_date, c.checkout_id")
    End Function

    Public Sub DeleteCheckout(checkoutId As Integer)
        Execute("DELETE FROM checkouts WHERE checkout_id = @checkoutId", New With {checkoutId})
    End Sub

End Class
