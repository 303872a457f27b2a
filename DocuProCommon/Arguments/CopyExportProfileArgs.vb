Namespace Arguments

    ''' <summary>
    ''' Which export profile to copy, and the name and workstation the copy gets.
    ''' </summary>
    Public Class CopyExportProfileArgs
        Public Property ProfileId As Integer
        Public Property NewProfileName As String
        Public Property WorkstationName As String
    End Class

End Namespace
