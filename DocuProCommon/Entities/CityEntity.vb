Namespace Entities

    ''' <summary>
    ''' A city and, when asked for, the names of its subdivisions.
    ''' </summary>
    Public Class CityEntity
        Public Property CityId As Integer
        Public Property CityName As String
        Public Property Subdivisions As New List(Of String)
    End Class

End Namespace
