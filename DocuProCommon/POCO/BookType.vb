Namespace POCO

    ''' <summary>
    ''' A book type; an auto book numbers new documents' books and pages itself.
    ''' </summary>
    Public Class BookType
        Public Property BookTypeId As Int32
        Public Property BookTypeName As String
        Public Property IsAutoBook As Boolean
        Public Property CurrentBookNumber As String
        Public Property NextAvailablePage As Int32 = 1
        Public Property MaxPages As Int32
        Public Property AllowOverage As Boolean
        Public Property AutoRoll As Boolean
        Public Property IncrementType As Enums.IncrementTypes = Enums.IncrementTypes.ByOne
    End Class

End Namespace
