Namespace POCO.Lookups

    ''' <summary>
    ''' An item of a selection list: the text shown and its integer value.
    ''' </summary>
    Public Class StandardComboBoxItem
        Public Property DisplayText As String
        Public Property Value As Integer
    End Class

End Namespace
