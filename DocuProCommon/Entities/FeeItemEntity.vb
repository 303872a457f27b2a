Namespace Entities

    ''' <summary>
    ''' A fee amount within a fee structure for one instrument; Amount is Decimal, so money stays
    ''' exact.
    ''' </summary>
    Public Class FeeItemEntity
        Public Property FeeItemId As Integer
        Public Property FeeStructureId As Integer
        Public Property InstrumentId As Integer
        Public Property FeeItemName As String
        Public Property Amount As Decimal
    End Class

End Namespace
