Namespace Entities

    ''' <summary>
    ''' A workstation's program and operating system versions for a county, with the time of the
    ''' update.
    ''' </summary>
    Public Class CountyWorkstationDetailEntity
        Public Property CountyId As Integer
        Public Property WorkstationName As String
        Public Property DocuProVersion As String
        Public Property OsVersion As String
        Public Property UpdatedOn As Date
    End Class

End Namespace
