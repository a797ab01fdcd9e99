' Stand-in for SQL Server's client (System.Data.SqlClient): SqlConnection, SqlCommand,
' SqlDataReader, SqlTransaction and the parameter list, with only the members the parts call.
' Each call is handed on to SQLite through Mono's Mono.Data.Sqlite; the SQL text passes unchanged
' (only SQL Server's "SELECT TOP (n)" becomes SQLite's LIMIT n), so SQL that SQLite does not
' accept fails as a server would refuse it.
' The database file: "Data Source=<file>.db" in the connection string, else the environment setting
' SQL_DATABASE_FILE, else <temp>/soltazo_sql/soltazo.db. On each open the tables of the schema file
' sql_schema.sql (006_LanmeTor/src, copied beside the program) are created where absent. No licence row is shipped or made.
' A part takes it with <Import Project="../../stubs/SqlClient.props" /> (this file, Mono.Data.Sqlite and the
' schema); its types take the place of System.Data's own there.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.SqlClient

    Public Class SqlConnection
        Implements IDisposable

        Friend ReadOnly Inner As SqliteConnection
        Private ReadOnly file_name As String

        Public Sub New(ByVal connectionString As String)
            file_name = DatabaseFile(connectionString)
            Inner = New SqliteConnection("Data Source=" & file_name & ";Version=3")
        End Sub

        Public Shared Function DatabaseFile(ByVal connectionString As String) As String
            For Each part As String In If(connectionString, "").Split(";"c)
                Dim pair() As String = part.Split(New Char() {"="c}, 2)
                If pair.Length = 2 AndAlso pair(0).Trim().ToUpperInvariant() = "DATA SOURCE" AndAlso pair(1).Trim().ToLowerInvariant().EndsWith(".db") Then
                    Return pair(1).Trim()
                End If
            Next
            Dim file_name As String = Environment.GetEnvironmentVariable("SQL_DATABASE_FILE")
            If String.IsNullOrEmpty(file_name) Then file_name = Path.Combine(Path.GetTempPath(), "soltazo_sql", "soltazo.db")
            Return file_name
        End Function

        Public Sub Open()
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(file_name)))
            Inner.Open()
            Dim schema As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sql_schema.sql")
            If File.Exists(schema) Then
                Using create As New SqliteCommand(File.ReadAllText(schema), Inner)
                    create.ExecuteNonQuery()
                End Using
            End If
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class SqlTransaction
    End Class

    Public Class SqlCommand
        Implements IDisposable

        Private ReadOnly inner As SqliteCommand
        Public ReadOnly Parameters As SqlParameterCollection

        Public Sub New(ByVal commandText As String, ByVal connection As SqlConnection)
            ' SQL Server's "SELECT TOP (n) ..." is SQLite's "SELECT ... LIMIT n".
            Dim top As Match = Regex.Match(commandText, "^(\s*select\s+)top\s*\(\s*(\d+)\s*\)\s*", RegexOptions.IgnoreCase)
            If top.Success Then commandText = top.Groups(1).Value & commandText.Substring(top.Length) & " limit " & top.Groups(2).Value
            inner = New SqliteCommand(commandText, connection.Inner)
            Parameters = New SqlParameterCollection(inner)
        End Sub

        ' The transaction argument is taken as the server's would be; SQLite runs each command on
        ' its own.
        Public Sub New(ByVal commandText As String, ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
            Me.New(commandText, connection)
        End Sub

        Public Function ExecuteReader() As SqlDataReader
            Return New SqlDataReader(inner.ExecuteReader())
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return inner.ExecuteNonQuery()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            inner.Dispose()
        End Sub
    End Class

    Public Class SqlParameterCollection
        Private ReadOnly command As SqliteCommand

        Friend Sub New(ByVal command As SqliteCommand)
            Me.command = command
        End Sub

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As SqliteParameter
            Return command.Parameters.AddWithValue(parameterName, value)
        End Function
    End Class

    Public Class SqlDataReader
        Implements IDisposable

        Private ReadOnly inner As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            inner = reader
        End Sub

        Public Function Read() As Boolean
            Return inner.Read()
        End Function

        Public ReadOnly Property HasRows As Boolean
            Get
                Return inner.HasRows
            End Get
        End Property

        ' A column missing from the result throws IndexOutOfRangeException, as the server's reader does.
        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return inner(name)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return inner(ordinal)
            End Get
        End Property

        Public ReadOnly Property IsClosed As Boolean
            Get
                Return inner.IsClosed
            End Get
        End Property

        Public Sub Close()
            inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            inner.Dispose()
        End Sub
    End Class

End Namespace
