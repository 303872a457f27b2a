Namespace iDocSync

    ''' <summary>
    ''' What an export check or export found: IsValid is False when Messages say why it can't run.
    ''' </summary>
    Public Class iDocExportResults
        Public Property IsValid As Boolean = True
        Public Property Messages As New List(Of String)
        Public Property ExportedCount As Integer
        Public Property ExportFile As String
    End Class

End Namespace
