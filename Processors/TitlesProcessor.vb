''' <summary>
''' Titles and the liens recorded against them.
''' </summary>
Public Class TitlesProcessor
    Inherits BaseProcessor

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Public Function DoesTitleNumberExist(titleNumberToCheck As String, titleIdToIgnore As Integer) As Boolean
        Return ExecuteScalar(Of Boolean)("SELECT EXISTS (SELECT 1 FROM titles WHERE title_number = trim(@titleNumberToCheck) AND title_id <> @titleIdToIgnore)",
                                         New With {titleNumberToCheck, titleIdToIgnore})
    End Function

    ''' <summary>
    ''' One more than the highest numeric title number (1 when there is none); formatted, it has
    ''' thousands separators.
    ''' </summary>
    Public Function GetNextTitleNumber(formatReturnValue As Boolean) As String
        Dim nextNumber As Long = ExecuteScalar(Of Long)("SELECT coalesce(max(title_number::bigint), 0) + 1 FROM titles WHERE title_number ~ '^[0-9]+$'")
        Return nextNumber.ToString(If(formatReturnValue, "N0", "D"), CultureInfo.InvariantCulture)
    End Function

    Public Function GetLiens(criteria As LienCriteria) As List(Of Lien)
        Return Query(Of Lien)("SELECT lien_id, title_id, lien_holder, document_id, is_released, termination_document_id FROM liens " &
                              "WHERE (@TitleId::integer IS NULL OR title_id = @TitleId) AND NOT (@UnreleasedOnly AND is_released) ORDER BY lien_id", criteria)
    End Function

    ''' <summary>
    ''' The titles, with each lien, whose liens recorded by the document are not yet released.
    ''' </summary>
    Public Function GetTitlesWithUnreleasedLiensByDocumentID(documentId As Integer) As List(Of TitleLien)
        Return Query(Of TitleLien)("SELECT t.title_id, t.title_number, l.lien_id, l.lien_holder FROM liens l JOIN titles t ON t.title_id = l.title_id " &
                                   "WHERE l.document_id = @documentId AND NOT l.is_released ORDER BY t.title_number, l.lien_id", New With {documentId})
    End Function

    ''' <summary>
    ''' Releases the liens, recording the document that terminates them.
    ''' </summary>
    Public Sub TerminateAndReleaseLiens(arguments As LienTerminationArguments)
        Execute("UPDATE liens SET is_released = true, termination_document_id = @TerminationDocumentId WHERE lien_id = ANY(@lienIds)",
                New With {arguments.TerminationDocumentId, .lienIds = arguments.Liens.Select(Function(lien) lien.LienId).ToArray()})
    End Sub

End Class
