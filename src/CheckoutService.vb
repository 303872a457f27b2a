' Forwards check-out, check-in, listing and deletion calls for items identified by id and type to
' a CheckoutProcessor created on first use. A null, empty or whitespace connection string leads to
' the processor's parameterless constructor; otherwise the string is passed in. All calls on one
' service object share that single processor instance.
Imports DocuProCommon.POCO

Public Class CheckoutService

#Region "Class Level Variables"
    Private _checkoutProcessor As Lazy(Of Processors.CheckoutProcessor)

    Private ReadOnly _connectionString As String = String.Empty
#End Region

#Region "Initialization"
    Public Sub New()

        _InitializeProcessors()
    End Sub

    Public Sub New(connectionString As String)
        _connectionString = connectionString

        _InitializeProcessors()
    End Sub

    Private Sub _InitializeProcessors()
        _checkoutProcessor = New Lazy(Of Processors.CheckoutProcessor)(AddressOf _LoadCheckoutProcessor)
    End Sub

    Private Function _LoadCheckoutProcessor() As Processors.CheckoutProcessor
        Dim checkoutProcessor As Processors.CheckoutProcessor
        If (String.IsNullOrWhiteSpace(_connectionString)) Then
            checkoutProcessor = New Processors.CheckoutProcessor()
        Else
            checkoutProcessor = New Processors.CheckoutProcessor(_connectionString)
        End If

        Return checkoutProcessor
    End Function
#End Region

#Region "CheckoutProcessor Methods"
    ''' <summary>
    ''' Returns the processor's CheckoutResponse unchanged; this wrapper does not itself check out
    ''' the item.
    ''' </summary>
    Public Function IsCheckedOut(itemId As Integer, itemType As Integer, userId As Integer, workstation As String, applicationId As String) As CheckoutResponse
        Return _checkoutProcessor.Value.IsCheckedOut(itemId, itemType, userId, workstation, applicationId)
    End Function

    Public Sub CheckIn(itemId As Integer, itemType As Integer, userId As Integer, workstation As String, applicationId As String)
        _checkoutProcessor.Value.CheckIn(itemId, itemType, userId, workstation, applicationId)
    End Sub

    ''' <summary>
    ''' This overload passes only the item id and type, unlike the five-argument version that also
    ''' sends user, workstation and application id; which checkouts it clears is decided by the
    ''' processor.
    ''' </summary>
    Public Sub CheckIn(itemId As Integer, itemType As Integer)
        _checkoutProcessor.Value.CheckIn(itemId, itemType)
    End Sub

    Public Function GetCheckouts() As List(Of CheckOutItem)
        Return _checkoutProcessor.Value.GetCheckouts()
    End Function

    Public Sub CheckOut(itemId As Integer, itemType As Integer, userId As Integer, workstation As String, applicationId As String)
        _checkoutProcessor.Value.CheckOut(itemId, itemType, userId, workstation, applicationId)
    End Sub

    Public Sub DeleteCheckout(checkoutId As Integer)
        _checkoutProcessor.Value.DeleteCheckout(checkoutId)
    End Sub

#End Region

End Class
