Namespace POCO.InitializationInfo

    ''' <summary>
    ''' Settings for the start page: rights to view documents, the record limit and three custom
    ''' legal labels, each with a flag to show it.
    ''' </summary>
    Public Class StartPageInitializationInfo
        Public Property CanViewRestrictedDocuments As Boolean
        Public Property CanViewNonValidatedDocuments As Boolean
        Public Property AssessorLabel As String
        Public Property MaxRecords As Integer
        ''' <summary>
        ''' Each CustomLegalLabelN pairs with the ShowCustomLegalLabelN of the same number.
        ''' </summary>
        Public Property CustomLegalLabel1 As String
        Public Property CustomLegalLabel2 As String
        Public Property CustomLegalLabel3 As String
        Public Property ShowCustomLegalLabel1 As Boolean
        Public Property ShowCustomLegalLabel2 As Boolean
        Public Property ShowCustomLegalLabel3 As Boolean
    End Class

End Namespace
