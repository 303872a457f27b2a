Namespace Criteria

    ''' <summary>
    ''' A document's parties, only those of PartyType when it is set.
    ''' </summary>
    Public Class PartyCriteria
        Public Property DocumentId As Integer
        Public Property PartyType As Enums.PartyTypes?
    End Class

End Namespace
