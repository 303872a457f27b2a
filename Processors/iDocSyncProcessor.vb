''' <summary>
''' Exports documents to iDoc: a tab-separated file of the selected documents written into a folder.
''' </summary>
Public Class iDocSyncProcessor
    Inherits BaseProcessor

    Private Const FilterWhere As String = " FROM documents WHERE starts_with(document_number, coalesce(@filter, ''))"

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    ''' <summary>
    ''' Checks that the folder exists and that the filter selects documents.
    ''' </summary>
    Public Function PerformInitialExportValidation(filter As String, filePath As String) As iDocSync.iDocExportResults
        Dim results As New iDocSync.iDocExportResults
        If String.IsNullOrWhiteSpace(filePath) OrElse Not Directory.Exists(filePath) Then results.Messages.Add($"The export folder '{filePath}' does not exist.")
        If ExecuteScalar(Of Integer)("SELECT count(*)" & FilterWhere, New With {filter}) = 0 Then
            results.Messages.Add($"No documents match the filter '{filter}'.")
        End If
        results.IsValid = results.Messages.Count = 0
        Return results
    End Function

    ''' <summary>
    ''' Records in the event log, as the system user, that an export has started.
    ''' </summary>
    Public Sub PerformInitialExportLogging()
        Dim utilitiesProcessor As UtilitiesProcesor = Utilities()
        utilitiesProcessor.AddEventLog(New EventLogArgs With {.UserId = utilitiesProcessor.GetSystemUserId(), .EventDescription = "iDoc export started"})
    End Sub

    ''' <summary>
    ''' Writes the selected documents (id, number, recorded date, book, page) into a new file in the
    ''' folder, after the same checks as PerformInitialExportValidation.
    ''' </summary>
    Public Function DoExport(criteria As iDocExportCriteria) As iDocSync.iDocExportResults
        Dim results As iDocSync.iDocExportResults = PerformInitialExportValidation(criteria.Filter, criteria.FilePath)
        If Not results.IsValid Then Return results
        Dim documents = Query(Of DocumentEntity)("SELECT document_id, document_number, record_date, book, page" & FilterWhere & " ORDER BY document_number", New With {criteria.Filter})
        results.ExportFile = Path.Combine(criteria.FilePath, $"idoc_export_{Date.Now:yyyyMMddHHmmssfff}.txt")
        File.WriteAllLines(results.ExportFile, {"DocumentId" & vbTab & "DocumentNumber" & vbTab & "RecordDate" & vbTab & "Book" & vbTab & "Page"}.Concat(
                           documents.Select(Function(document) String.Join(vbTab, document.DocumentId, document.DocumentNumber, document.RecordDate?.ToString("yyyy-MM-dd HH:mm:ss"), document.Book, document.Page))))
        results.ExportedCount = documents.Count
        Return results
    End Function

End Class
