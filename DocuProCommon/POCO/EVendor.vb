Namespace POCO

    ''' <summary>
    ''' An e-recording vendor; StandardVendorCode names one of the standard vendors.
    ''' </summary>
    Public Class EVendor
        Public Property EVendorId As Integer
        Public Property VendorName As String
        Public Property StandardVendorCode As String
    End Class

End Namespace
