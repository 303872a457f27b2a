' Reads and saves a form's field options through one lazily created FieldOptionProcessor, which
' both wrappers share once it is built.
Imports DocuProCommon.POCO
Imports Processors

Public Class FieldOptionService
    Private _fieldOptionProcessor As Lazy(Of FieldOptionProcessor)
    Private ReadOnly _connectionString As String = String.Empty

#Region "Constructors"
    Public Sub New()
        _InitializeProcessors()
    End Sub
    Public Sub New(connectionString As String)
        _connectionString = connectionString
        _InitializeProcessors()
    End Sub
#End Region

#Region "Private Methods"
    Private Sub _InitializeProcessors()
        ' Only the factory is stored here; no processor exists until GetFieldOptions or
        ' SaveFieldOptions reads Value.
        _fieldOptionProcessor = New Lazy(Of FieldOptionProcessor)(AddressOf _LoadFieldOptionProcessor)
    End Sub
    Private Function _LoadFieldOptionProcessor() As FieldOptionProcessor
        ' A missing or blank connection string selects the processor's parameterless constructor;
        ' any other value is passed through.
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return (New FieldOptionProcessor())
        Else
            Return (New FieldOptionProcessor(_connectionString))
        End If
    End Function
#End Region

#Region "Method Wrappers"
    Public Function GetFieldOptions(formID As Integer) As List(Of FieldOption)
        Return (_fieldOptionProcessor.Value).GetFieldOptions(formID)
    End Function
    Public Sub SaveFieldOptions(options As List(Of FieldOption))
        Call (_fieldOptionProcessor.Value).SaveFieldOptions(options)
    End Sub
#End Region

End Class
