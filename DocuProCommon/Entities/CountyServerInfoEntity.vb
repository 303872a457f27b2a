Namespace Entities

    ''' <summary>
    ''' The server fields of DPServerInfoArgs, plus the county id and the time of the update.
    ''' </summary>
    Public Class CountyServerInfoEntity
        Public Property CountyId As Integer
        Public Property ServerName As String
        Public Property DocuProVersion As String
        Public Property UpdatedOn As Date
    End Class

End Namespace
