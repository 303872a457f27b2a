''' <summary>
''' Cities, subdivisions, surveys and the legal descriptions of documents.
''' </summary>
Public Class LegalsProcessor
    Inherits BaseProcessor

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Public Function GetCityEntities(includeSubdivisions As Boolean) As List(Of CityEntity)
        ' Two queries in all, not one per city: subdivisions are fetched once and matched to
        ' cities in memory by CityId.
        Dim cities As List(Of CityEntity) = Query(Of CityEntity)("SELECT city_id, city_name FROM cities ORDER BY city_name")
        If includeSubdivisions Then
            Dim subdivisions = Query(Of (CityId As Integer, SubdivisionName As String))("SELECT city_id, subdivision_name FROM subdivisions ORDER BY subdivision_name")
            For Each city As CityEntity In cities
                ' The filter keeps query order, so each city's subdivisions stay sorted by name; a
                ' subdivision whose city_id matches no city is left out. Subdivisions must already
                ' be a list on each city, as AddRange is called on it.
                city.Subdivisions.AddRange(From subdivision In subdivisions Where subdivision.CityId = city.CityId Select subdivision.SubdivisionName)
            Next
        End If
        Return cities
    End Function

    ''' <summary>
    ''' The survey names used in legal descriptions, each once, sorted.
    ''' </summary>
    Public Function GetSurveyNamesForDropDown() As List(Of String)
        ' NULL survey names fail the <> '' test as well, so both missing and empty names are left
        ' out.
        Return Query(Of String)("SELECT DISTINCT survey_name FROM legals WHERE survey_name <> '' ORDER BY survey_name")
    End Function

    Public Function GetDocumentLegals(documentId As Long) As List(Of Legal)
        ' LEFT JOINs keep legals with no city or subdivision, whose names then come back NULL.
        Return Query(Of Legal)(
            "SELECT l.legal_id, l.document_id, c.city_name, s.subdivision_name, l.survey_name, l.lot, l.block FROM legals l " &
            "LEFT JOIN cities c ON c.city_id = l.city_id LEFT JOIN subdivisions s ON s.subdivision_id = l.subdivision_id " &
            "WHERE l.document_id = @documentId ORDER BY l.legal_id", New With {documentId})
    End Function

End Class
