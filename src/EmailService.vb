' Supplies email features: address validation delegated to an EmailProcessor, and a settings
' object for the email search results form assembled from stored options. The options are read
' through a utilities processor. Both processors are created lazily on first use, from the
' connection string fixed at construction; a blank string selects their parameterless
' constructors. Option Strict On here makes the port conversion use explicit CInt.
Option Strict On
Imports DocuProCommon.Core
Imports DocuProCommon.Criteria
Imports DocuProCommon.Email.InitializationInfo
Imports Processors

Public Class EmailService

    ''' <summary>
    ''' Each processor is created once, on the first .Value access, and reused for the life of this
    ''' service instance.
    ''' </summary>
    Private _emailProcessor As Lazy(Of EmailProcessor)
    Private _utilitiesProcessor As Lazy(Of UtilitiesProcesor)
    ''' <summary>
    ''' Only set by a constructor. When it stays empty, both loaders choose the processors'
    ''' parameterless constructors.
    ''' </summary>
    Private ReadOnly _connectionString As String = String.Empty

#Region "Constructor"
    Public Sub New()
        _InitializeProcessors()
    End Sub

    ''' <summary>
    ''' A null or whitespace-only argument behaves the same as the parameterless constructor,
    ''' because the loaders test with String.IsNullOrWhiteSpace.
    ''' </summary>
    Public Sub New(connectionString As String)
        _connectionString = connectionString
        _InitializeProcessors()
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Creates only the Lazy wrappers; no processor exists until a public method reads .Value.
    ''' </summary>
    Private Sub _InitializeProcessors()
        _emailProcessor = New Lazy(Of EmailProcessor)(Function() _LoadEmailProcessor())
        _utilitiesProcessor = New Lazy(Of UtilitiesProcesor)(Function() _LoadUtilitiesProcessor())
    End Sub

    ''' <summary>
    ''' A blank connection string, for example "" or " ", selects the parameterless constructor; any
    ''' other value is passed through unchanged.
    ''' </summary>
    Private Function _LoadEmailProcessor() As EmailProcessor
        If (String.IsNullOrWhiteSpace(_connectionString)) Then
            Return New EmailProcessor()
        End If
        Return New EmailProcessor(_connectionString)
    End Function

    Private Function _LoadUtilitiesProcessor() As UtilitiesProcesor
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return (New UtilitiesProcesor())
        End If
        Return (New UtilitiesProcesor(_connectionString))
    End Function
#End Region

#Region "Public Methods"
    Public Function AreAnyEmailAddressesInvalid(emailAddresses As List(Of String)) As Boolean
        ' The null check runs before .Value, so it is evaluated before the email processor is
        ' created.
        Argument.IsNotNull(emailAddresses,  "emailAddresses")
        Return _emailProcessor.Value.AreAnyEmailAddressesInvalid(emailAddresses)
    End Function

    ''' <summary>
    ''' Declared to return Object although it always returns an
    ''' EmailSearchResultImagesInitializationInfo, so callers must cast the result. The default
    ''' body, subject, disclaimer text and "use_email_disclaimer" flag are read without a UserId.
    ''' Every other setting is read with the given userId.
    ''' </summary>
    Public Function GetEmailSearchResultsFormInitializationInfo(userId As Int32) As Object
        Dim prs As New EmailSearchResultImagesInitializationInfo()
        ' The port is read as text here and converted to a number further down, once the other
        ' settings are filled.
        Dim port As String = _utilitiesProcessor.Value.GetOption(
                                                                New OptionCriteria() With {
                                                                                             .UserId = userId,
                                                                                             .OptionKey = "email_port"
                                                                                          }
                                                                )
        prs.DefaultEmailBody = _utilitiesProcessor.Value.GetOption(
                                                                    New OptionCriteria() With {
                                                                                                .OptionKey = "email_default_body"
                                                                                              }
                                                                   )
        prs.DefaultEmailSubject = _utilitiesProcessor.Value.GetOption(
                                                                        New OptionCriteria() With {
                                                                                                     .OptionKey = "email_default_subject"
                                                                                                  }
                                                                       )
        prs.EmailDisclaimer = _utilitiesProcessor.Value.GetOption(
                                                                     New OptionCriteria() With {
                                                                                                 .OptionKey = "email_disclaimer"
                                                                                               }
                                                                    )
        prs.EmailFromAddress = _utilitiesProcessor.Value.GetOption(
                                                                     New OptionCriteria() With {
                                                                                                 .UserId = userId,
                                                                                                 .OptionKey = "email_address"
                                                                                               }
                                                                    )
        prs.EmailFromName = _utilitiesProcessor.Value.GetOption(
                                                                     New OptionCriteria() With {
                                                                                                 .UserId = userId,
                                                                                                 .OptionKey = "email_name"
                                                                                               }
                                                                    )
        prs.EmailPassword = _utilitiesProcessor.Value.GetOption(
                                                                     New OptionCriteria() With {
                                                                                                 .UserId = userId,
                                                                                                 .OptionKey = "email_pass"
                                                                                               }
                                                                    )
        ' Val reads the leading number in the text. "587" gives 587, while "", "abc" or "-25" give
        ' 0 because of the > 0 test. "25.7" gives 26, since CInt rounds the Double. A value beyond
        ' the Int32 range makes CInt throw OverflowException.
        prs.EmailPort = CInt(If(Val(port) > 0, Val(port), 0))
        ' GetBooleanOption is called without BooleanReturnValueIfOptionDoesntExist, so a missing
        ' option yields whatever that option criteria defaults to.
        prs.EmailRequiresAuthorization = _utilitiesProcessor.Value.GetBooleanOption(
                                                                     New OptionCriteria() With {
                                                                                                 .UserId = userId,
                                                                                                 .OptionKey = "email_auth"
                                                                                               })
        prs.EmailServer = _utilitiesProcessor.Value.GetOption(
                                                                     New OptionCriteria() With {
                                                                                                 .UserId = userId,
                                                                                                 .OptionKey = "email_server"
                                                                                               })
        prs.EmailsIncludeDisclaimer = _utilitiesProcessor.Value.GetBooleanOption(
                                                                     New OptionCriteria() With {
                                                                                                 .OptionKey = "use_email_disclaimer"
                                                                                               })
        prs.EmailUsingSSL = _utilitiesProcessor.Value.GetBooleanOption(
                                                                     New OptionCriteria() With {
                                                                                                 .UserId = userId,
                                                                                                 .OptionKey = "email_ssl"
                                                                                               })
        prs.EmailUsername = _utilitiesProcessor.Value.GetOption(
                                                                     New OptionCriteria() With {
                                                                                                 .UserId = userId,
                                                                                                 .OptionKey = "email_user"
                                                                                               })
        ' The saved form state is read per user, so each user's layout of the search results form
        ' is restored separately.
        prs.FormState = _utilitiesProcessor.Value.GetOption(
                                                                     New OptionCriteria() With {
                                                                                                 .UserId = userId,
                                                                                                 .OptionKey = "email_document_search_results_form_state"
                                                                                               })
        prs.SendEmailConfirmations = _utilitiesProcessor.Value.GetBooleanOption(
                                                                     New OptionCriteria() With {
                                                                                                 .UserId = userId,
                                                                                                 .OptionKey = "email_confirm"
                                                                                               })

        Return prs

    End Function

    Public Function IsEmailAddressValid(emailAddress As String) As Boolean
        ' Unlike AreAnyEmailAddressesInvalid, no argument check is made here; the address goes
        ' straight to the processor.
        Return _emailProcessor.Value.IsEmailAddressValid(emailAddress)
    End Function

#End Region

End Class
