Namespace POCO.Lookups

    ''' <summary>
    ''' An item of a selection list: the text shown and its string value.
    ''' </summary>
    Public Class StringValueComboBoxItem
        Public Property DisplayText As String
        Public Property Value As String
    End Class

End Namespace
