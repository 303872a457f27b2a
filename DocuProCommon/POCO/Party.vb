Namespace POCO

    ''' <summary>
    ''' A named party to a document; a PartyType of 0 means it is neither grantor nor grantee.
    ''' </summary>
    Public Class Party
        Public Property PartyId As Integer
        Public Property DocumentId As Integer
        Public Property PartyType As Enums.PartyTypes
        Public Property PartyName As String
    End Class

End Namespace
