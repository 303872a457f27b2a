Imports DocuProCommon.Core
Imports DocuProCommon.POCO
Imports Processors

Public Class WorkflowService
    Private _workflowProcessor As Lazy(Of WorkflowProcessor)
    Private ReadOnly _connectionString As String = String.Empty

	Sub New()
		'this constructor will take advantage of the default connection string
		'that's supplied the application...
		_InitializeProcessors()
	End Sub


	Sub New(connectionString As String)
		'this constructor is used to pass the newly provided connection string to the processor...
		_connectionString = connectionString
		_InitializeProcessors()
	End Sub

	''' <summary>
	''' Initializes the processors.
	''' </summary>
	Private Sub _InitializeProcessors()
		' Created on the first .Value access; a constructor failure is cached by Lazy and rethrown
		' on later calls.
		_workflowProcessor = New Lazy(Of WorkflowProcessor)(Function() _LoadWorkflowProcessor)
	End Sub

	Private Function _LoadWorkflowProcessor() As WorkflowProcessor
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return New WorkflowProcessor()
        Else
            Return New WorkflowProcessor(_connectionString)
        End If
    End Function


    Public Function GetDocumentCurrentState(documentId As Integer) As DocumentWorkflowState

        ' documentId is turned into its decimal text because this check takes a string. For
        ' example, 42 becomes "42", and 0 or -5 become "0" or "-5".
        Argument.IsNumericStringNotNullAndGreaterThanZero(CStr(documentId), "documentId")

        Return _workflowProcessor.Value.GetDocumentCurrentState(documentId)

    End Function

End Class
