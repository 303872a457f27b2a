Namespace POCO

    ''' <summary>
    ''' How a field of a form is shown and checked.
    ''' </summary>
    Public Class FieldOption
        Public Property FormId As Integer
        Public Property FieldName As String
        Public Property IsVisible As Boolean
        Public Property IsRequired As Boolean
        Public Property DefaultValue As String
    End Class

End Namespace
