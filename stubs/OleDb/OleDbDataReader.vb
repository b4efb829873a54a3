' Stand-in for System.Data.OleDb.OleDbDataReader (Jet OLE DB 4.0 on Windows): reads a Mono.Data.Sqlite
' result and gives each value the type Jet gives it: SINGLE as Single, BYTE as Byte, INTEGER as Integer
' (SQLite stores all numbers as 64-bit or double); YESNO comes as Boolean and DATE as Date already.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend NotInheritable Class OleDbDataReader

        Private ReadOnly _Reader As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            _Reader = reader
        End Sub

        Public Function Read() As Boolean
            Try
                Return _Reader.Read()
            Catch ex As SqliteException
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Function

        Public ReadOnly Property HasRows() As Boolean
            Get
                Return _Reader.HasRows
            End Get
        End Property

        Public ReadOnly Property FieldCount() As Integer
            Get
                Return _Reader.FieldCount
            End Get
        End Property

        Public Function GetName(ByVal index As Integer) As String
            Return _Reader.GetName(index)
        End Function

        Default Public ReadOnly Property Item(ByVal index As Integer) As Object
            Get
                Dim value As Object = _Reader.GetValue(index)
                If TypeOf value Is DBNull Then Return value
                Select Case _Reader.GetDataTypeName(index).Split("("c)(0).Trim.ToUpperInvariant
                    Case "SINGLE"
                        Return Convert.ToSingle(value)
                    Case "BYTE"
                        Return Convert.ToByte(value)
                    Case "SHORT", "SMALLINT"
                        Return Convert.ToInt16(value)
                    Case "INTEGER", "LONG", "INT", "COUNTER"
                        Return Convert.ToInt32(value)
                End Select
                Return value
            End Get
        End Property

        ''' <summary>Like Jet, an unknown column name throws IndexOutOfRangeException.</summary>
        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                For index As Integer = 0 To _Reader.FieldCount - 1
                    If String.Equals(_Reader.GetName(index), name, StringComparison.OrdinalIgnoreCase) Then Return Item(index)
                Next
                Throw New IndexOutOfRangeException(name)
            End Get
        End Property

        Public Sub Close()
            _Reader.Close()
        End Sub

    End Class

End Namespace
