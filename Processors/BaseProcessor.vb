''' <summary>
''' Holds a processor's connection string and opens its PostgreSQL connections. The parameterless
''' constructor uses the application's default connection string, the environment variable
''' SERVICES_CONNECTION_STRING.
''' </summary>
Public MustInherit Class BaseProcessor

    Public Const ConnectionStringVariable As String = "SERVICES_CONNECTION_STRING"

    Protected ReadOnly ConnectionString As String

    Shared Sub New()
        DefaultTypeMap.MatchNamesWithUnderscores = True
    End Sub

    Protected Sub New()
        Me.New(Environment.GetEnvironmentVariable(ConnectionStringVariable))
    End Sub

    Protected Sub New(connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) Then
            Throw New InvalidOperationException("No connection string: set " & ConnectionStringVariable & ".")
        End If
        Me.ConnectionString = connectionString
    End Sub

    ''' <summary>
    ''' Opens a new connection; the caller disposes it.
    ''' </summary>
    Protected Function OpenConnection() As NpgsqlConnection
        Dim connection As New NpgsqlConnection(ConnectionString)
        connection.Open()
        Return connection
    End Function

    ''' <summary>
    ''' Runs a statement on a connection of its own.
    ''' </summary>
    Protected Sub Execute(sql As String, Optional param As Object = Nothing)
        Using connection = OpenConnection()
            connection.Execute(sql, param)
        End Using
    End Sub

    ''' <summary>
    ''' The first column of the first row, or the type's default when there is none.
    ''' </summary>
    Protected Function ExecuteScalar(Of T)(sql As String, Optional param As Object = Nothing) As T
        Using connection = OpenConnection()
            Return connection.ExecuteScalar(Of T)(sql, param)
        End Using
    End Function

    ''' <summary>
    ''' The rows of a query, each mapped to T.
    ''' </summary>
    Protected Function Query(Of T)(sql As String, Optional param As Object = Nothing) As List(Of T)
        Using connection = OpenConnection()
            Return connection.Query(Of T)(sql, param).ToList()
        End Using
    End Function

    ''' <summary>
    ''' A UtilitiesProcesor on this processor's connection string, for stored options and the event log.
    ''' </summary>
    Protected Function Utilities() As UtilitiesProcesor
        Return New UtilitiesProcesor(ConnectionString)
    End Function

    ''' <summary>
    ''' The items of a selection query (display_text, value), after a first item with firstItemText
    ''' and value 0 when includeFirstItem is set.
    ''' </summary>
    Protected Function SelectionItems(sql As String, param As Object, includeFirstItem As Boolean, Optional firstItemText As String = "") As List(Of StandardComboBoxItem)
        Dim items As New List(Of StandardComboBoxItem)
        If includeFirstItem Then items.Add(New StandardComboBoxItem With {.DisplayText = If(firstItemText, String.Empty)})
        items.AddRange(Query(Of StandardComboBoxItem)(sql, param))
        Return items
    End Function

    ''' <summary>
    ''' Runs a delete; when other rows still refer to the row, nothing is deleted and the one
    ''' validation item returned gives inUseMessage.
    ''' </summary>
    Protected Function DeleteUnlessInUse(sql As String, param As Object, inUseMessage As String) As List(Of ValidationItem)
        Try
            Execute(sql, param)
            Return New List(Of ValidationItem)
        Catch ex As PostgresException When ex.SqlState = PostgresErrorCodes.ForeignKeyViolation
            Return New List(Of ValidationItem) From {New ValidationItem With {.PropertyName = ex.TableName, .Message = inUseMessage}}
        End Try
    End Function

End Class
