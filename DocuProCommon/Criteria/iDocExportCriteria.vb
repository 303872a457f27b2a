Namespace Criteria

    ''' <summary>
    ''' Exports the documents whose numbers start with Filter into the folder FilePath.
    ''' </summary>
    Public Class iDocExportCriteria
        Public Property Filter As String
        Public Property FilePath As String
    End Class

End Namespace
