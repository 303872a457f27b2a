Namespace Entities

    ''' <summary>
    ''' A state row holding the id, abbreviation and full name.
    ''' </summary>
    Public Class MarriageStateEntity
        Public Property MarriageStateId As Integer
        Public Property StateAbbreviation As String
        Public Property StateName As String
    End Class

End Namespace
