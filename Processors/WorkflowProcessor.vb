''' <summary>
''' The workflow states documents pass through.
''' </summary>
Public Class WorkflowProcessor
    Inherits BaseProcessor

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    ''' <summary>
    ''' The document's latest state; Nothing when it has none.
    ''' </summary>
    Public Function GetDocumentCurrentState(documentId As Integer) As DocumentWorkflowState
        Return Query(Of DocumentWorkflowState)(
            "SELECT document_workflow_state_id, document_id, state_name, state_date, user_id FROM document_workflow_states WHERE document_id = @documentId " &
            "ORDER BY state_date DESC, document_workflow_state_id DESC LIMIT 1", New With {documentId}).FirstOrDefault()
    End Function

End Class
