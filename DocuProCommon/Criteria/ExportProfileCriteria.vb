Namespace Criteria

    ''' <summary>
    ''' Limits export profiles to one workstation; Nothing lists them all.
    ''' </summary>
    Public Class ExportProfileCriteria
        Public Property WorkstationName As String
    End Class

End Namespace
