Namespace Criteria

    ''' <summary>
    ''' Identifies a stored option: its key, and the user it belongs to (Nothing for a global option).
    ''' </summary>
    Public Class OptionCriteria
        Public Property OptionKey As String
        Public Property UserId As Integer?
        Public Property OptionValue As String
        Public Property BooleanReturnValueIfOptionDoesntExist As Boolean
    End Class

End Namespace
