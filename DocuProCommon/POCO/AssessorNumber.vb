Namespace POCO

    ''' <summary>
    ''' An assessor number stored against one document.
    ''' </summary>
    Public Class AssessorNumber
        Public Property AssessorNumberId As Int32
        Public Property DocumentId As Int32
        Public Property Number As String
    End Class

End Namespace
