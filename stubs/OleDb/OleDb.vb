' Stand-in for System.Data's OleDb classes: the Jet/Access engine can't be had here, and Mono's
' OleDb is not implemented. Only the members that Form1 calls are here. The work is handed to
' SQLite (Mono.Data.Sqlite) on the file that Data Source names; a file that is not there yet is
' made from the schema shipped beside it (the same name ending in .sql). Statements are run as
' Jet runs them: @name placeholders bound by position in the order of the Add calls, + joining
' text, table-qualified columns after SET and [Table.column] names.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' Each OleDbCommand call rewrites its text for SQLite and builds a fresh SqliteCommand on the
    ''' connection's SqliteConnection, turning Boolean values into 1 or 0 and Nothing into DBNull.
    ''' Execute calls, the reader's Read and Close, and the connection's Close all lock the
    ''' OleDbConnection object, so work on one connection runs one call at a time.
    ''' </summary>
    Public Enum OleDbType
        [Boolean] = 11
        VarChar = 200
    End Enum

    Public Class OleDbConnection
        Public Property ConnectionString As String
        Friend Sqlite As SqliteConnection

        Public Sub Open()
            If Sqlite IsNot Nothing Then Throw New InvalidOperationException("The connection is already open.")
            Dim dataSource As String = Regex.Match(ConnectionString, "Data Source=([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value
            dataSource = dataSource.Replace("\"c, Path.DirectorySeparatorChar)
            Dim isNew As Boolean = Not File.Exists(dataSource)
            Dim connection As New SqliteConnection("Data Source=" & dataSource & ";Version=3")
            connection.Open()
            If isNew Then
                Using schema As New SqliteCommand(File.ReadAllText(Path.ChangeExtension(dataSource, ".sql")), connection)
                    schema.ExecuteNonQuery()
                End Using
            End If
            Sqlite = connection
        End Sub

        Public Sub Close()
            If Sqlite IsNot Nothing Then
                SyncLock Me
                    Sqlite.Close()
                    Sqlite = Nothing
                End SyncLock
            End If
        End Sub
    End Class

    Public Class OleDbParameter
        Friend Name As String
        Public Property Value As Object
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Items As New List(Of OleDbParameter)

        Public Function Add(ByVal name As String, ByVal type As OleDbType) As OleDbParameter
            Dim parameter As New OleDbParameter With {.Name = name}
            Items.Add(parameter)
            Return parameter
        End Function

        ''' <summary>
        ''' Both Add overloads ignore the type and the size, so a parameter keeps only its name and
        ''' value, unlike System.Data, whose OleDbParameter records its OleDbType and Size.
        ''' </summary>
        Public Function Add(ByVal name As String, ByVal type As OleDbType, ByVal size As Integer) As OleDbParameter
            Return Add(name, type)
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As OleDbParameter
            Get
                Dim found As OleDbParameter = Items.Find(Function(p) String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase))
                If found Is Nothing Then Throw New IndexOutOfRangeException("No parameter named " & name & ".")
                Return found
            End Get
        End Property
    End Class

    Public Class OleDbCommand
        Public Property Connection As OleDbConnection
        Public Property CommandText As String
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Function ExecuteNonQuery() As Integer
            SyncLock Connection
                Return MakeCommand().ExecuteNonQuery()
            End SyncLock
        End Function

        Public Function ExecuteScalar() As Object
            SyncLock Connection
                Return MakeCommand().ExecuteScalar()
            End SyncLock
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            SyncLock Connection
                Return New OleDbDataReader(MakeCommand().ExecuteReader(), Connection)
            End SyncLock
        End Function

        Private Function MakeCommand() As SqliteCommand
            If Connection Is Nothing OrElse Connection.Sqlite Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
            Dim command As New SqliteCommand(ToSqlite(CommandText), Connection.Sqlite)
            For Each parameter As OleDbParameter In Parameters.Items
                Dim value As Object = parameter.Value
                If TypeOf value Is Boolean Then value = If(CBool(value), 1, 0)
                command.Parameters.Add(New SqliteParameter() With {.Value = If(value, DBNull.Value)})
            Next
            Return command
        End Function

        ' Turns Jet's SQL into SQLite's. Text inside quotes is left as it is.
        Private Shared Function ToSqlite(ByVal sql As String) As String
            Dim parts As String() = sql.Split("'"c)
            For i As Integer = 0 To parts.Length - 1 Step 2
                Dim part As String = parts(i)
                part = Regex.Replace(part, "\[(\w+)\.(\w+)\]", "[$1].[$2]")
                part = Regex.Replace(part, "@\w+", "?")
                part = part.Replace("+", "||")
                parts(i) = part
            Next
            sql = String.Join("'", parts)
            Dim setClause As Match = Regex.Match(sql, "^\s*UPDATE\s.*?\sSET\s(.*?)(\sWHERE\s|$)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If setClause.Success Then
                Dim columns As String = Regex.Replace(setClause.Groups(1).Value, "\[\w+\]\.(\[\w+\]\s*=)", "$1")
                sql = sql.Substring(0, setClause.Groups(1).Index) & columns & sql.Substring(setClause.Groups(1).Index + setClause.Groups(1).Length)
            End If
            Return sql
        End Function
    End Class

    Public Class OleDbDataReader
        Private ReadOnly reader As SqliteDataReader
        Private ReadOnly connection As OleDbConnection

        Friend Sub New(ByVal reader As SqliteDataReader, ByVal connection As OleDbConnection)
            Me.reader = reader
            Me.connection = connection
        End Sub

        Public Function Read() As Boolean
            SyncLock connection
                Return reader.Read()
            End SyncLock
        End Function

        Public Function GetString(ByVal ordinal As Integer) As String
            Return reader.GetString(ordinal)
        End Function

        Public Sub Close()
            SyncLock connection
                reader.Close()
            End SyncLock
        End Sub
    End Class
End Namespace
