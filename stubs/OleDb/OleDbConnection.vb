' Stand-in for System.Data.OleDb.OleDbConnection and OleDbSchemaGuid (Jet OLE DB 4.0 on Windows): Mono's
' OleDb is not implemented, so this hands the connection on to SQLite through Mono.Data.Sqlite. The
' "Data Source" of the connection string names the database file, which is a SQLite file; Provider and
' "Jet OLEDB:Database Password" are ignored. Compiled into each project that uses OleDb.
Imports System.Data
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend NotInheritable Class OleDbConnection
        Implements IDisposable

        Private _ConnectionString As String
        Friend Sqlite As SqliteConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Property ConnectionString() As String
            Get
                Return _ConnectionString
            End Get
            Set(ByVal value As String)
                _ConnectionString = value
                ' Jet writes Windows paths; the file must exist, as Jet opens no new database.
                Dim file As String = Regex.Match(value, "(?:^|;)\s*Data Source\s*=\s*([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value.Trim
                Sqlite = New SqliteConnection("Data Source=" & file.Replace("\"c, IO.Path.DirectorySeparatorChar) & ";FailIfMissing=True")
            End Set
        End Property

        Public ReadOnly Property State() As ConnectionState
            Get
                If Sqlite Is Nothing Then Return ConnectionState.Closed
                Return Sqlite.State
            End Get
        End Property

        Public Sub Open()
            Try
                Sqlite.Open()
            Catch ex As SqliteException
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Sub

        Public Sub Close()
            If Sqlite IsNot Nothing Then Sqlite.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        ''' <summary>
        ''' Tables gives TABLE_NAME and TABLE_TYPE ("TABLE" or "VIEW"), Columns gives TABLE_NAME and
        ''' COLUMN_NAME; the third restriction, when given, is the table name.
        ''' </summary>
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
            Dim sql As String = "SELECT name AS TABLE_NAME, upper(type) AS TABLE_TYPE FROM sqlite_master m"
            If schema = OleDbSchemaGuid.Columns Then sql = "SELECT m.name AS TABLE_NAME, c.name AS COLUMN_NAME FROM sqlite_master m, pragma_table_info(m.name) c"
            sql &= " WHERE m.type IN ('table', 'view') AND m.name NOT LIKE 'sqlite_%' AND (@name IS NULL OR m.name = @name) ORDER BY 1"
            Dim table As New DataTable
            Using command As New SqliteCommand(sql, Sqlite)
                command.Parameters.AddWithValue("@name", If(restrictions IsNot Nothing AndAlso restrictions.Length > 2 AndAlso restrictions(2) IsNot Nothing, restrictions(2), DBNull.Value))
                Using reader As SqliteDataReader = command.ExecuteReader()
                    table.Columns.Add(reader.GetName(0))
                    table.Columns.Add(reader.GetName(1))
                    While reader.Read()
                        table.Rows.Add(reader.GetString(0), reader.GetString(1))
                    End While
                End Using
            End Using
            Return table
        End Function

    End Class

    Friend NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
        Public Shared ReadOnly Columns As New Guid("c8b52214-5cf3-11ce-ade5-00aa0044773d")
    End Class

    ''' <summary>Every SQL or database error of the stand-in; the callers catch exactly this type.</summary>
    Friend NotInheritable Class OleDbException
        Inherits Exception

        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

End Namespace
