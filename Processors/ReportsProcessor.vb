''' <summary>
''' Report definitions.
''' </summary>
Public Class ReportsProcessor
    Inherits BaseProcessor

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Public Function GetReportDefinitionComboBoxItemsByReportType(reportType As ReportTypes) As List(Of StandardComboBoxItem)
        ' Each item shows a definition's name as its text and carries its id as its value; only
        ' definitions of the given report type are listed, sorted by name.
        Return Query(Of StandardComboBoxItem)(
            "SELECT report_definition_name AS display_text, report_definition_id AS value FROM report_definitions WHERE report_type = @reportType " &
            "ORDER BY report_definition_name", New With {reportType})
    End Function

End Class
