Namespace POCO

    ''' <summary>
    ''' One workflow state a document entered, when it did so and the id of the user involved.
    ''' </summary>
    Public Class DocumentWorkflowState
        Public Property DocumentWorkflowStateId As Int32
        Public Property DocumentId As Int32
        Public Property StateName As String
        Public Property StateDate As Date
        Public Property UserId As Int32
    End Class

End Namespace
