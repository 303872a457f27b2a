Namespace Criteria

    ''' <summary>
    ''' Criteria holding the id of the document whose assessor numbers are wanted.
    ''' </summary>
    Public Class AssessorNumberCriteria
        Public Property DocumentId As Int32
    End Class

End Namespace
