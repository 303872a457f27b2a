Namespace POCO

    ''' <summary>
    ''' Plain data holder: an id, a display name and a report kind taken from Enums.ReportTypes.
    ''' </summary>
    Public Class ReportDefinition
        Public Property ReportDefinitionId As Integer
        Public Property ReportDefinitionName As String
        Public Property ReportType As Enums.ReportTypes
    End Class

End Namespace
