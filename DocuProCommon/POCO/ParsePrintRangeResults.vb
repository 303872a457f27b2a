Namespace POCO

    ''' <summary>
    ''' The pages a print range names, or why it is invalid.
    ''' </summary>
    Public Class ParsePrintRangeResults
        Public Property IsValid As Boolean
        Public Property ErrorMessage As String
        Public Property PagesToPrint As New List(Of Integer)
    End Class

End Namespace
