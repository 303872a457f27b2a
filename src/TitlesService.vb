Imports DocuProCommon.Arguments
Imports DocuProCommon.Core
Imports DocuProCommon.Criteria
Imports DocuProCommon.Enums
Imports DocuProCommon.POCO
Imports Processors

Public Class TitlesService
    Private _titlesProcessor As Lazy(Of TitlesProcessor)
    Private ReadOnly _connectionString As String = String.Empty

    Sub New()

        'this constructor will take advantage of the default connection string
        'that's supplied the application...
        _InitializeProcessors()

    End Sub


    Sub New(connectionString As String)

        'this constructor is used to pass the newly provided connection string to the processor...
        _connectionString = connectionString
        _InitializeProcessors()

    End Sub

    ''' <summary>
    ''' Initializes the processors.
    ''' </summary>
    Private Sub _InitializeProcessors()

        ' The processor is built on the first .Value access, not here. Lazy's default mode builds
        ' it only once even under concurrent calls, and if the processor constructor throws, that
        ' exception is cached and rethrown on every later call.
        _titlesProcessor = New Lazy(Of TitlesProcessor)(Function() _LoadTitlesProcessor)

    End Sub

    ''' <summary>
    ''' Loads the titles processor.
    ''' </summary>
    Private Function _LoadTitlesProcessor() As TitlesProcessor

        ' An empty, Nothing or whitespace connection string, including the one the parameterless
        ' constructor leaves in place, selects the processor's default connection.
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return New TitlesProcessor()
        Else
            Return New TitlesProcessor(_connectionString)
        End If
    End Function


    Public Function DoesTitleNumberExist(titleNumberToCheck As String, titleIdToIgnore As Integer) As Boolean

        Return _titlesProcessor.Value.DoesTitleNumberExist(titleNumberToCheck, titleIdToIgnore)

    End Function


    Public Function GetLiens(criteria As LienCriteria) As List(Of Lien)

        Argument.IsNotNull(criteria, "criteria")

        Return _titlesProcessor.Value.GetLiens(criteria)

    End Function

    ''' <summary>
    ''' Gets the next title number.
    ''' </summary>
    Public Function GetNextTitleNumber(formatReturnValue As Boolean) As String

        Return _titlesProcessor.Value.GetNextTitleNumber(formatReturnValue)

    End Function

    Public Function GetTitlesWithUnreleasedLiensByDocumentID(documentId As Integer) As List(Of TitleLien)

        Argument.IsNumericAndGreaterThanZero(documentId, "documentId")

        Return _titlesProcessor.Value.GetTitlesWithUnreleasedLiensByDocumentID(documentId)

    End Function


    ''' <summary>
    ''' Terminates and releases liens.
    ''' </summary>
    ''' <param name="arguments">The arguments.</param>
    Public Sub TerminateAndReleaseLiens(arguments As LienTerminationArguments)

        Argument.IsNotNull(arguments, "arguments")

        Argument.IsNotNull(arguments.Liens, "criteria.Liens")
        ' These nested checks run only after arguments itself is known not to be Nothing;
        ' reversing the order would raise a NullReferenceException instead of the argument error.
        Argument.IsNotNull(arguments.TerminationDocumentId, "criteria.TerminationDocumentId")

        _titlesProcessor.Value.TerminateAndReleaseLiens(arguments)

    End Sub

End Class
