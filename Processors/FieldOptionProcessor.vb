''' <summary>
''' How each field of a form is shown and checked.
''' </summary>
Public Class FieldOptionProcessor
    Inherits BaseProcessor

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Public Function GetFieldOptions(formID As Integer) As List(Of FieldOption)
        Return Query(Of FieldOption)("SELECT form_id, field_name, is_visible, is_required, default_value FROM field_options WHERE form_id = @formID ORDER BY field_name", New With {formID})
    End Function

    ''' <summary>
    ''' Stores each option, replacing the one stored for the same form and field.
    ''' </summary>
    Public Sub SaveFieldOptions(options As List(Of FieldOption))
        Execute("INSERT INTO field_options (form_id, field_name, is_visible, is_required, default_value) VALUES (@FormId, @FieldName, @IsVisible, @IsRequired, @DefaultValue) " &
                "ON CONFLICT (form_id, field_name) DO UPDATE SET is_visible = EXCLUDED.is_visible, is_required = EXCLUDED.is_required, default_value = EXCLUDED.default_value",
                options)
    End Sub

End Class
