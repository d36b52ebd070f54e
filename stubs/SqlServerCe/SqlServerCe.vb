' Stand-in for SQL Server Compact (System.Data.SqlServerCe): its engine is native Windows code and
' can't be had here. Only the members the program calls. The work is handed on to SQLite through
' Microsoft.Data.Sqlite: an .sdf file here is a plain SQLite file.
Namespace System.Data.SqlServerCe

    Public Enum ResultSetOptions
        Updatable = 2
    End Enum

    Public Class SqlCeConnection
        Implements IDisposable

        Private ReadOnly _connection As SqliteConnection

        ''' <summary>
        ''' Only Data Source counts: |DataDirectory| is the AppDomain's "DataDirectory" data and a
        ''' backslash a folder separator. Password, Mode and Max Database Size have no effect.
        ''' </summary>
        Public Sub New(connectionString As String)
            Dim source As String = Regex.Match(connectionString, "Data Source\s*=\s*([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value
            source = source.Replace("\"c, Path.DirectorySeparatorChar).Replace("|DataDirectory|", CStr(AppDomain.CurrentDomain.GetData("DataDirectory")))
            ' ReadWrite without Create: only an existing file opens, as with SQL Server Compact.
            _connection = New SqliteConnection(New SqliteConnectionStringBuilder With {
                .DataSource = source, .Mode = SqliteOpenMode.ReadWrite, .Pooling = False}.ToString())
        End Sub

        Public Sub Open()
            _connection.Open()
        End Sub

        Public Sub Close()
            _connection.Close()
        End Sub

        Public Function CreateCommand() As SqlCeCommand
            Return New SqlCeCommand(_connection.CreateCommand())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _connection.Dispose()
        End Sub

    End Class

    Public Class SqlCeCommand

        Private Const COLUMNS_VIEW As String = "(SELECT m.name AS table_name, c.name AS column_name, c.cid + 1 AS ordinal_position" &
            " FROM sqlite_master AS m JOIN pragma_table_info(m.name) AS c WHERE m.type = 'table')"

        Private ReadOnly _command As SqliteCommand

        Friend Sub New(command As SqliteCommand)
            _command = command
        End Sub

        Public Property CommandText As String

        Public ReadOnly Property Parameters As SqliteParameterCollection
            Get
                Return _command.Parameters
            End Get
        End Property

        ''' <summary>
        ''' The SQL as written, with what SQLite lacks turned into its own: INFORMATION_SCHEMA.COLUMNS
        ''' and TOP(n).
        ''' </summary>
        Private Function Prepared() As SqliteCommand
            Dim sql As String = Regex.Replace(CommandText, "INFORMATION_SCHEMA\.COLUMNS", COLUMNS_VIEW, RegexOptions.IgnoreCase)
            Dim top As Match = Regex.Match(sql, "\bTOP\s*\(\s*(\d+)\s*\)", RegexOptions.IgnoreCase)
            If top.Success Then
                sql = sql.Remove(top.Index, top.Length) & " LIMIT " & top.Groups(1).Value
            End If
            _command.CommandText = sql
            Return _command
        End Function

        Public Function ExecuteReader() As SqlCeDataReader
            Return New SqlCeDataReader(Prepared().ExecuteReader())
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return Prepared().ExecuteNonQuery()
        End Function

        ''' <summary>
        ''' A result set over the table that the SELECT reads; only inserting is offered.
        ''' </summary>
        Public Function ExecuteResultSet(options As ResultSetOptions) As SqlCeResultSet
            Dim table As String = Regex.Match(CommandText, "\bFROM\s+(\w+)", RegexOptions.IgnoreCase).Groups(1).Value
            Dim columns As New List(Of String)
            Using command As SqliteCommand = _command.Connection.CreateCommand()
                command.CommandText = "SELECT name FROM pragma_table_info(@table) ORDER BY cid"
                command.Parameters.AddWithValue("@table", table)
                Using reader As SqliteDataReader = command.ExecuteReader()
                    While reader.Read()
                        columns.Add(reader.GetString(0))
                    End While
                End Using
            End Using
            Return New SqlCeResultSet(_command.Connection, table, columns)
        End Function

    End Class

    Public Class SqlCeDataReader

        Private ReadOnly _reader As SqliteDataReader

        Friend Sub New(reader As SqliteDataReader)
            _reader = reader
        End Sub

        Public Function Read() As Boolean
            Return _reader.Read()
        End Function

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return _reader(name)
            End Get
        End Property

        Public Function GetValue(ordinal As Integer) As Object
            Return _reader.GetValue(ordinal)
        End Function

    End Class

    Public Class SqlCeResultSet

        Private ReadOnly _connection As SqliteConnection
        Private ReadOnly _table As String
        Private ReadOnly _columns As List(Of String)

        Friend Sub New(connection As SqliteConnection, table As String, columns As List(Of String))
            _connection = connection
            _table = table
            _columns = columns
        End Sub

        Public Function CreateRecord() As SqlCeUpdatableRecord
            Return New SqlCeUpdatableRecord(_columns.Count)
        End Function

        ''' <summary>
        ''' Inserts the record's values, value i into column i; a column left unset keeps its default.
        ''' </summary>
        Public Sub Insert(record As SqlCeUpdatableRecord)
            Dim names As New List(Of String)
            Dim values As New List(Of String)
            Using command As SqliteCommand = _connection.CreateCommand()
                For i As Integer = 0 To _columns.Count - 1
                    If record.Values(i) IsNot Nothing Then
                        names.Add("""" & _columns(i) & """")
                        values.Add("@p" & i)
                        command.Parameters.AddWithValue("@p" & i, record.Values(i))
                    End If
                Next
                command.CommandText = "INSERT INTO """ & _table & """ (" & String.Join(",", names) & ") VALUES (" & String.Join(",", values) & ")"
                command.ExecuteNonQuery()
            End Using
        End Sub

    End Class

    Public Class SqlCeUpdatableRecord

        Friend ReadOnly Values As Object()

        Friend Sub New(count As Integer)
            Values = New Object(count - 1) {}
        End Sub

        Public Sub SetValue(ordinal As Integer, value As Object)
            Values(ordinal) = value
        End Sub

    End Class

End Namespace
