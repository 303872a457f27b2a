Namespace Core

    ''' <summary>
    ''' One problem found by a validation: the property it concerns and why.
    ''' </summary>
    Public Class ValidationItem
        Public Property PropertyName As String
        Public Property Message As String
    End Class

End Namespace
