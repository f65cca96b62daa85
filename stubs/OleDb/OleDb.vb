' Stand-in for the Jet OLE DB provider, which Mono lacks: only the members the program calls,
' handed on to SQLite through Mono.Data.Sqlite. The database is the file named in Data Source,
' taken from the current folder; it is a SQLite database.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly Sqlite As SqliteConnection

        Public Sub New(ByVal connectionString As String)
            Dim source As String = connectionString.Split(";"c).First(Function(p) p.Trim().StartsWith("Data Source=", StringComparison.OrdinalIgnoreCase))
            Dim file As String = source.Substring(source.LastIndexOfAny({"\"c, "/"c, "="c}) + 1)
            Sqlite = New SqliteConnection("Data Source=" & file)
        End Sub

        Public Sub Open()
            Sqlite.Open()
        End Sub
    End Class

    Public Class OleDbCommand
        Private ReadOnly command As SqliteCommand

        Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection)
            ' Jet's last autonumber of the connection is SQLite's last rowid.
            command = New SqliteCommand(sql.Replace("@@IDENTITY", "last_insert_rowid()"), connection.Sqlite)
            Parameters = New OleDbParameterCollection(command)
        End Sub

        Public ReadOnly Property Parameters As OleDbParameterCollection

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(command.ExecuteReader())
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return command.ExecuteNonQuery()
        End Function

        Public Function ExecuteScalar() As Object
            Return command.ExecuteScalar()
        End Function
    End Class

    Public Class OleDbParameterCollection
        Private ReadOnly command As SqliteCommand

        Friend Sub New(ByVal command As SqliteCommand)
            Me.command = command
        End Sub

        ' As in Jet, each ? is bound by position; the name is not used.
        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            command.Parameters.Add(New SqliteParameter With {.Value = value})
        End Sub
    End Class

    Public Class OleDbDataReader
        Private ReadOnly reader As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            Me.reader = reader
        End Sub

        Public ReadOnly Property HasRows As Boolean
            Get
                Return reader.HasRows
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                ' Mono.Data.Sqlite reads REAL as Single; Jet's number columns give Double.
                Dim i As Integer = reader.GetOrdinal(name)
                Return If(reader.GetFieldType(i) Is GetType(Single) AndAlso Not reader.IsDBNull(i), reader.GetDouble(i), reader(i))
            End Get
        End Property

        Public Function Read() As Boolean
            Return reader.Read()
        End Function

        Public Sub Close()
            reader.Close()
        End Sub
    End Class

End Namespace
