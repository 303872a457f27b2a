Namespace Arguments

    ''' <summary>
    ''' An event to log: who did what. The time is taken when it is stored.
    ''' </summary>
    Public Class EventLogArgs
        Public Property UserId As Integer
        Public Property EventDescription As String
    End Class

End Namespace
