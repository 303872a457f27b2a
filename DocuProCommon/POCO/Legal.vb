Namespace POCO

    ''' <summary>
    ''' A legal description of the land a document concerns.
    ''' </summary>
    Public Class Legal
        Public Property LegalId As Integer
        Public Property DocumentId As Integer
        Public Property CityName As String
        Public Property SubdivisionName As String
        Public Property SurveyName As String
        Public Property Lot As String
        Public Property Block As String
    End Class

End Namespace
