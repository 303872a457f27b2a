Namespace Email.InitializationInfo

    ''' <summary>
    ''' Settings handed to the form that e-mails search-result images: default subject and body,
    ''' sender, mail server connection and disclaimer choices.
    ''' </summary>
    Public Class EmailSearchResultImagesInitializationInfo
        Public Property DefaultEmailBody As String
        Public Property DefaultEmailSubject As String
        Public Property EmailDisclaimer As String
        Public Property EmailFromAddress As String
        Public Property EmailFromName As String
        Public Property EmailPassword As String
        Public Property EmailServer As String
        Public Property EmailUsername As String
        Public Property FormState As String
        ''' <summary>
        ''' An Integer property, so it reads 0 when never set.
        ''' </summary>
        Public Property EmailPort As Integer
        Public Property EmailRequiresAuthorization As Boolean
        Public Property EmailsIncludeDisclaimer As Boolean
        Public Property EmailUsingSSL As Boolean
        Public Property SendEmailConfirmations As Boolean
    End Class

End Namespace
