''' <summary>
''' A fresh database, migrated through UtilitiesService, made beside the one that
''' SERVICES_CONNECTION_STRING names; every database it makes is dropped at the end.
''' </summary>
Public Class DatabaseFixture
    Implements IDisposable

    ''' <summary>
    ''' Holds the name of every database CreateDatabase made, so Dispose can drop each one,
    ''' including extra databases a test asks for after construction.
    ''' </summary>
    Private ReadOnly _databases As New List(Of String)

    Public ReadOnly Property ConnectionString As String

    Public Sub New()
        ' The constructor makes one database and runs all migrations on it. Through IClassFixture,
        ' each test class that takes this fixture shares one instance, and so shares one migrated
        ' database.
        ConnectionString = CreateDatabase()
        Call New UtilitiesService(ConnectionString).PerformDatabaseMigrations()
    End Sub

    ''' <summary>Makes an empty database and returns its connection string.</summary>
    Public Function CreateDatabase() As String
        Dim builder As New NpgsqlConnectionStringBuilder(Environment.GetEnvironmentVariable("SERVICES_CONNECTION_STRING"))
        ' A GUID in "N" form is 32 hex digits with no dashes, so each call gets a unique name that
        ' can go straight into the unparameterised CREATE and DROP statements.
        Dim name As String = "services_test_" & Guid.NewGuid().ToString("N")
        ' CREATE DATABASE runs on the connection string from the environment variable, not on
        ' ConnectionString, because the new database does not exist yet.
        _AsServer($"CREATE DATABASE {name}")
        _databases.Add(name)
        builder.Database = name
        Return builder.ConnectionString
    End Function

    Public Function Query(Of T)(sql As String, Optional param As Object = Nothing) As List(Of T)
        Using connection As New NpgsqlConnection(ConnectionString)
            Return connection.Query(Of T)(sql, param).ToList()
        End Using
    End Function

    Public Function AddUser(userName As String) As Integer
        Return Query(Of Integer)("INSERT INTO users (user_name) VALUES (@userName) RETURNING user_id", New With {userName}).Single()
    End Function

    Public Function AddDepartment(name As String) As Integer
        Return Query(Of Integer)("INSERT INTO departments (department_name) VALUES (@name) RETURNING department_id", New With {name}).Single()
    End Function

    Public Function AddDocuments(ParamArray numbers As String()) As List(Of Integer)
        ' Inserts one row per number through unnest, all in a newly added department named
        ' Documents with the fixed record date 2020-02-03, and returns the new document ids.
        Return Query(Of Integer)("INSERT INTO documents (document_number, department_id, record_date) SELECT number, @departmentId, '2020-02-03' FROM unnest(@numbers) number RETURNING document_id",
                                 New With {numbers, .departmentId = AddDepartment("Documents")})
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Pooled connections to the test databases are cleared first, and WITH (FORCE) ends any
        ' that are still open, so each DROP can go ahead.
        NpgsqlConnection.ClearAllPools()
        For Each name As String In _databases
            _AsServer($"DROP DATABASE IF EXISTS {name} WITH (FORCE)")
        Next
    End Sub

    Private Shared Sub _AsServer(sql As String)
        Using connection As New NpgsqlConnection(Environment.GetEnvironmentVariable("SERVICES_CONNECTION_STRING"))
            connection.Execute(sql)
        End Using
    End Sub

End Class
