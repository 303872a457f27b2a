Namespace Arguments

    ''' <summary>
    ''' The details stored for a server.
    ''' </summary>
    Public Class DPServerInfoArgs
        Public Property ServerName As String
        Public Property DocuProVersion As String
    End Class

End Namespace
