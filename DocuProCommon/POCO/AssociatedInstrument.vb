Namespace POCO

    ''' <summary>
    ''' An instrument and the item (book type or custom field group) it is associated with, if any.
    ''' </summary>
    Public Class AssociatedInstrument
        Public Property InstrumentId As Integer
        Public Property InstrumentName As String
        Public Property AssociatedId As Integer?
    End Class

End Namespace
