''' <summary>
''' Departments.
''' </summary>
Public Class DepartmentProcessor
    Inherits BaseProcessor

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    ''' <summary>
    ''' The departments whose ids are in criteria.DepartmentIDFilters (all when it is Nothing), by
    ''' name, after the additional first item when criteria asks for it.
    ''' </summary>
    Public Function GetDepartmentsForSelection(criteria As DepartmentCriteria) As List(Of StandardComboBoxItem)
        Return SelectionItems("SELECT department_name AS display_text, department_id AS value FROM departments " &
                              "WHERE @filters::integer[] IS NULL OR department_id = ANY(@filters) ORDER BY department_name",
                              New With {.filters = criteria.DepartmentIDFilters?.ToArray()},
                              criteria.IncludeAdditionalItemFirst, criteria.AdditionalFirstItemText)
    End Function

End Class
