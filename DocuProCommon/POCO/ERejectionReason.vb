Namespace POCO

    Public Class ERejectionReason
        Public Property ERejectionReasonId As Integer
        Public Property Description As String
        ''' <summary>
        ''' A new rejection reason starts active.
        ''' </summary>
        Public Property IsActive As Boolean = True
    End Class

End Namespace
