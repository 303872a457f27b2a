Namespace Core

    ''' <summary>
    ''' Guard checks for method arguments; each throws an ArgumentException kind naming the argument.
    ''' </summary>
    Public NotInheritable Class Argument

        ''' <summary>
        ''' Throws ArgumentNullException naming the argument when value is Nothing; any other object
        ''' passes, including an empty string.
        ''' </summary>
        Public Shared Sub IsNotNull(value As Object, name As String)
            If value Is Nothing Then Throw New ArgumentNullException(name)
        End Sub

        ''' <summary>
        ''' Rejects Nothing, an empty string and white space only, such as "  ", with
        ''' ArgumentException.
        ''' </summary>
        Public Shared Sub IsNotNullOrWhiteSpace(value As String, name As String)
            If String.IsNullOrWhiteSpace(value) Then Throw New ArgumentException("Value cannot be blank.", name)
        End Sub

        ''' <summary>
        ''' Throws ArgumentOutOfRangeException for 0 and below, and the exception carries the
        ''' rejected value; 1 is the smallest value that passes.
        ''' </summary>
        Public Shared Sub IsNumericAndGreaterThanZero(value As Integer, name As String)
            If value <= 0 Then Throw New ArgumentOutOfRangeException(name, value, "Value must be greater than zero.")
        End Sub

        ''' <summary>
        ''' Checks run in order: blank text, then text that does not parse as an Integer, such as
        ''' "1.5" or a number beyond Integer range, then a parsed value of 0 or less, so "0" fails
        ''' only at the last step.
        ''' </summary>
        Public Shared Sub IsNumericStringNotNullAndGreaterThanZero(value As String, name As String)
            Dim number As Integer
            IsNotNullOrWhiteSpace(value, name)
            If Not Integer.TryParse(value, number) Then Throw New ArgumentException("Value must be a whole number.", name)
            IsNumericAndGreaterThanZero(number, name)
        End Sub

    End Class

End Namespace
