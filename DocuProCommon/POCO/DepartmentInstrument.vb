Namespace POCO

    ''' <summary>
    ''' A department's instrument and the fee structure it uses.
    ''' </summary>
    Public Class DepartmentInstrument
        Public Property DepartmentId As Integer
        Public Property InstrumentId As Integer
        Public Property InstrumentName As String
        Public Property FeeStructureId As Integer?
    End Class

End Namespace
