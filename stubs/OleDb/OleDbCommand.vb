' Stand-in for System.Data.OleDb.OleDbCommand, OleDbParameter and OleDbType (Jet OLE DB 4.0 on Windows):
' runs the command on SQLite through Mono.Data.Sqlite. The given Jet SQL is translated where SQLite
' has another form: DELETE * FROM, SELECT TOP n, #MM-dd-yyyy# dates, ALTER TABLE … ADD CONSTRAINT …
' PRIMARY KEY, and index names, which Jet keeps per table and SQLite per database. Parameters fill the
' ? placeholders by position; dates are stored and compared as text 'yyyy-MM-dd[ HH:mm:ss]'.
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend NotInheritable Class OleDbCommand

        Public Property CommandText As String
        Public Property Connection As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Function ExecuteReader() As OleDbDataReader
            Try
                Return New OleDbDataReader(ToSqlite().ExecuteReader())
            Catch ex As SqliteException
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Function

        Public Function ExecuteNonQuery() As Integer
            Try
                Using command As SqliteCommand = ToSqlite()
                    Return command.ExecuteNonQuery()
                End Using
            Catch ex As SqliteException
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Function

        ''' <summary>SQLite runs each command to its end on the caller's thread, so nothing is left to cancel.</summary>
        Public Sub Cancel()
        End Sub

        Public Sub Dispose()
        End Sub

        Private Function ToSqlite() As SqliteCommand
            Dim sql As String = Regex.Replace(CommandText, "^\s*DELETE\s+\*\s+FROM\b", "DELETE FROM", RegexOptions.IgnoreCase)
            Dim top As Match = Regex.Match(sql, "^(\s*SELECT\s+(?:DISTINCT\s+)?)TOP\s+(\d+)\s+", RegexOptions.IgnoreCase)
            If top.Success Then sql = top.Groups(1).Value & sql.Substring(top.Length).TrimEnd(" "c, ";"c) & " LIMIT " & top.Groups(2).Value
            sql = Regex.Replace(sql, "#(\d{1,2})[-/](\d{1,2})[-/](\d{4})#", Function(m As Match) String.Format("'{0}-{1:00}-{2:00}'", m.Groups(3).Value, CInt(m.Groups(1).Value), CInt(m.Groups(2).Value)))
            sql = Regex.Replace(sql, "^\s*ALTER\s+TABLE\s+(\w+)\s+ADD\s+CONSTRAINT\s+(\w+)\s+PRIMARY\s+KEY\s*", "CREATE UNIQUE INDEX ${1}_${2} ON ${1} ", RegexOptions.IgnoreCase)
            sql = Regex.Replace(sql, "^\s*CREATE\s+INDEX\s+(\w+)\s+ON\s+(\w+)", "CREATE INDEX ${2}_${1} ON ${2}", RegexOptions.IgnoreCase)

            Dim command As New SqliteCommand(sql, Connection.Sqlite)
            For Each parameter As OleDbParameter In Parameters
                Dim value As Object = parameter.Value
                If TypeOf value Is Date Then value = CDate(value).ToString(If(CDate(value).TimeOfDay = TimeSpan.Zero, "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss"), Globalization.CultureInfo.InvariantCulture)
                command.Parameters.Add(New SqliteParameter With {.Value = If(value, DBNull.Value)})
            Next
            Return command
        End Function

    End Class

    Friend NotInheritable Class OleDbParameterCollection
        Inherits List(Of OleDbParameter)

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Add(New OleDbParameter With {.Value = value})
            Return Item(Count - 1)
        End Function

        Public Overloads Function Add(ByVal parameterName As String, ByVal type As OleDbType) As OleDbParameter
            Return AddWithValue(parameterName, Nothing)
        End Function
    End Class

    Friend NotInheritable Class OleDbParameter
        Public Property Value As Object
    End Class

    Friend Enum OleDbType
        [Date] = 7
    End Enum

End Namespace
