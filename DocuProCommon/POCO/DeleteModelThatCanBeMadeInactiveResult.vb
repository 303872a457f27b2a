Namespace POCO

    ''' <summary>
    ''' What a delete did: the row was deleted, or, being in use, made inactive.
    ''' </summary>
    Public Class DeleteModelThatCanBeMadeInactiveResult
        Public Property WasDeleted As Boolean
        Public Property WasMadeInactive As Boolean
    End Class

End Namespace
