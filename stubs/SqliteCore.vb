' Stand-in core shared by the SqlClient, OLE DB and ODBC stand-ins (stubs/): connections, commands,
' readers and adapters over SQLite (Mono.Data.Sqlite), plus the few T-SQL rewrites the program needs.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.ZenmeLix.Stubs

    ''' <summary>Base of SqlConnection, OleDbConnection and OdbcConnection.</summary>
    Public MustInherit Class StubConnection
        Implements IDisposable

        Friend Inner As SqliteConnection

        Public Property ConnectionString As String

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(Inner Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        Public Sub Open()
            ' A second Open is ignored here, while SqlConnection throws InvalidOperationException
            ' when it is opened twice.
            If Inner Is Nothing Then Inner = Connect()
        End Sub

        Public Sub Close()
            If Inner IsNot Nothing Then Inner.Dispose()
            Inner = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        Friend MustOverride Function Connect() As SqliteConnection

        Friend Overridable Function Rewrite(sql As String) As String
            Return Core.RewriteTSql(sql)
        End Function
    End Class

    ''' <summary>Parameters of a command; AddWithValue sends Nothing and DBNull as NULL.</summary>
    Public Class StubParameters
        Friend ReadOnly List As New List(Of SqliteParameter)

        Public Function AddWithValue(name As String, value As Object) As SqliteParameter
            ' SqlClient rejects a parameter whose Value is Nothing when the command runs; here
            ' Nothing becomes NULL just as DBNull does.
            Dim p As New SqliteParameter(name, If(value, DBNull.Value))
            List.Add(p)
            Return p
        End Function
    End Class

    ''' <summary>Base of the three commands; a fresh SQLite command runs each time.</summary>
    Public MustInherit Class StubCommandBase
        Implements IDisposable

        Public Property CommandText As String
        ''' <summary>
        ''' Kept only to be set and read: Prepare never passes it to the SQLite command, unlike
        ''' SqlCommand, which stops a command after this many seconds.
        ''' </summary>
        Public Property CommandTimeout As Integer = 30
        Public ReadOnly Property Parameters As New StubParameters
        Friend MustOverride ReadOnly Property BaseConnection As StubConnection

        Private Function Prepare() As SqliteCommand
            Dim con = BaseConnection
            If con Is Nothing OrElse con.Inner Is Nothing Then Throw New InvalidOperationException("The command needs an open connection.")
            Dim cmd = con.Inner.CreateCommand()
            cmd.CommandText = con.Rewrite(CommandText)
            For Each p In Parameters.List
                cmd.Parameters.Add(New SqliteParameter(p.ParameterName, p.Value))
            Next
            Return cmd
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd = Prepare()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Dim r = Query(New StubDataReader, 1)
            Return If(r.Rows.Count = 0 OrElse r.FieldCount = 0, Nothing, r.Rows(0)(0))
        End Function

        ''' <summary>Runs the query and reads all its rows into the given reader (no statement stays open).</summary>
        Friend Function Query(Of T As StubDataReader)(reader As T, Optional max As Integer = Integer.MaxValue) As T
            Using cmd = Prepare(), r = cmd.ExecuteReader()
                For i = 0 To r.FieldCount - 1
                    reader.Names.Add(r.GetName(i))
                Next
                While reader.Rows.Count < max AndAlso r.Read()
                    Dim row(r.FieldCount - 1) As Object
                    For i = 0 To r.FieldCount - 1
                        Try
                            row(i) = r.GetValue(i)
                        Catch ex As FormatException ' e.g. text in a datetime column
                            row(i) = r.GetString(i)
                        End Try
                    Next
                    reader.Rows.Add(row)
                End While
            End Using
            Return reader
        End Function

        ''' <summary>
        ''' Does nothing: each run's SQLite command is disposed by the Using in ExecuteNonQuery or
        ''' Query, so a command holds nothing between runs.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public MustInherit Class StubCommand(Of TConnection As StubConnection, TReader As {StubDataReader, New})
        Inherits StubCommandBase

        Public Property Connection As TConnection

        Friend Overrides ReadOnly Property BaseConnection As StubConnection
            Get
                Return Connection
            End Get
        End Property

        Public Function ExecuteReader() As TReader
            Return Query(New TReader)
        End Function
    End Class

    ''' <summary>Base of the three readers: the rows of one query, columns found by name ignoring case.</summary>
    Public Class StubDataReader
        Implements IDisposable

        Friend ReadOnly Names As New List(Of String)
        Friend ReadOnly Rows As New List(Of Object())
        Private _row As Integer = -1

        Public Function Read() As Boolean
            _row += 1
            Return _row < Rows.Count
        End Function

        Default Public ReadOnly Property Item(i As Integer) As Object
            Get
                ' Before the first Read this indexes row -1 and throws
                ' ArgumentOutOfRangeException, where SqlDataReader throws
                ' InvalidOperationException for reading with no current row.
                Return Rows(_row)(i)
            End Get
        End Property

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Dim i = Names.FindIndex(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
                If i < 0 Then Throw New IndexOutOfRangeException(name)
                Return Item(i)
            End Get
        End Property

        Public ReadOnly Property FieldCount As Integer
            Get
                Return Names.Count
            End Get
        End Property

        Public ReadOnly Property HasRows As Boolean
            Get
                Return Rows.Count > 0
            End Get
        End Property

        Public Function GetName(i As Integer) As String
            Return Names(i)
        End Function

        Public Sub Close()
            _row = Rows.Count
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public MustInherit Class StubDataAdapter(Of TCommand As StubCommandBase)
        Public Property SelectCommand As TCommand

        ''' <summary>Adds the query's rows (and any missing columns, typed Object) to the table.</summary>
        Public Function Fill(table As DataTable) As Integer
            ' Like the real adapters, a closed connection is opened for the fill and closed again.
            Dim con = SelectCommand.BaseConnection
            Dim wasClosed = con.Inner Is Nothing
            If wasClosed Then con.Open()
            Dim r = SelectCommand.Query(New StubDataReader)
            If wasClosed Then con.Close()
            For Each n In r.Names
                If Not table.Columns.Contains(n) Then table.Columns.Add(n, GetType(Object))
            Next
            For Each row In r.Rows
                Dim dr = table.NewRow()
                For i = 0 To row.Length - 1
                    dr(r.Names(i)) = row(i)
                Next
                table.Rows.Add(dr)
            Next
            Return r.Rows.Count
        End Function
    End Class

    Friend Module Core

        ''' <summary>The key=value pairs of a connection string, keys without regard to case.</summary>
        Function Keys(connectionString As String) As Dictionary(Of String, String)
            Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            ' Splits on every semicolon, so a quoted value holding ';' is cut apart, which the
            ' real connection string parsers keep whole; a part with no key before '=' is dropped,
            ' where they throw.
            For Each part In (If(connectionString, "")).Split(";"c)
                Dim eq = part.IndexOf("="c)
                If eq > 0 Then d(part.Substring(0, eq).Trim()) = part.Substring(eq + 1).Trim()
            Next
            Return d
        End Function

        ''' <summary>"Data Source=S;Initial Catalog=D" opens the existing SQLite file S/D.db.</summary>
        Function OpenDatabase(connectionString As String) As SqliteConnection
            Dim k = Keys(connectionString)
            Dim server = If(k.ContainsKey("Data Source"), k("Data Source"), "")
            Dim db = If(k.ContainsKey("Initial Catalog"), k("Initial Catalog"), "")
            Dim file = Path.Combine(server.Replace("\", "/"), db & ".db")
            If db = "" OrElse Not New FileInfo(file).Exists Then
                Throw New InvalidOperationException(String.Format("Cannot open database ""{0}"" on server ""{1}"": {2} does not exist.", db, server, Path.GetFullPath(file)))
            End If
            ' Mono.Data.Sqlite runs "PRAGMA journal_mode=<Journal Mode>" (default Delete) on every Open, and retries
            ' a busy database for Default Timeout seconds.
            Dim con As New SqliteConnection("Data Source=" & file & ";Journal Mode=WAL;Default Timeout=10;FailIfMissing=True")
            con.Open()
            Return con
        End Function

        ''' <summary>"dbq=F": an in-memory database with a table (all columns text) for each *.txt and *.csv in F.</summary>
        Function OpenTextFolder(connectionString As String) As SqliteConnection
            Dim k = Keys(connectionString)
            Dim dir As New DirectoryInfo(If(k.ContainsKey("dbq"), k("dbq"), "").Replace("\", "/"))
            If Not dir.Exists Then Throw New InvalidOperationException("The text file folder """ & dir.FullName & """ does not exist.")
            Dim con As New SqliteConnection("Data Source=:memory:")
            con.Open()
            Dim tables As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Using tx = con.BeginTransaction()
                For Each f In dir.GetFiles().OrderBy(Function(x) x.Name)
                    Dim ext = f.Extension.ToLowerInvariant()
                    If (ext = ".txt" OrElse ext = ".csv") AndAlso tables.Add(Path.GetFileNameWithoutExtension(f.Name)) Then LoadTextFile(con, f)
                Next
                tx.Commit()
            End Using
            Return con
        End Function

        Private Function Q(name As String) As String
            Return """" & name.Replace("""", """""") & """"
        End Function

        Private Sub LoadTextFile(con As SqliteConnection, f As FileInfo)
            Dim table = Path.GetFileNameWithoutExtension(f.Name)
            ' UTF-8 when the bytes are valid UTF-8, otherwise ANSI (Windows-1252) as the Windows driver reads it.
            Dim bytes As Byte()
            Using s = f.OpenRead(), m As New MemoryStream
                s.CopyTo(m)
                bytes = m.ToArray()
            End Using
            Dim text As String
            Try
                text = New UTF8Encoding(False, True).GetString(bytes).TrimStart(ChrW(&HFEFF))
            Catch ex As DecoderFallbackException
                text = Encoding.GetEncoding(1252).GetString(bytes)
            End Try
            Dim rows = ParseCsv(text)
            If rows.Count = 0 Then Return
            Dim cols = rows(0).Select(Function(c, i) If(String.IsNullOrWhiteSpace(c), "F" & (i + 1), c.Trim())).ToList()
            Using cmd = con.CreateCommand()
                cmd.CommandText = "CREATE TABLE " & Q(table) & " (" & String.Join(", ", cols.Select(Function(c) Q(c) & " TEXT COLLATE NOCASE")) & ")"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "INSERT INTO " & Q(table) & " VALUES (" & String.Join(", ", cols.Select(Function(c, i) "@p" & i)) & ")"
                For i = 0 To cols.Count - 1
                    cmd.Parameters.Add(New SqliteParameter("@p" & i))
                Next
                For Each row In rows.Skip(1)
                    For i = 0 To cols.Count - 1
                        cmd.Parameters(i).Value = If(i < row.Count AndAlso row(i) IsNot Nothing, row(i), DBNull.Value)
                    Next
                    cmd.ExecuteNonQuery()
                Next
            End Using
        End Sub

        ''' <summary>Comma-separated lines; values may be double-quoted ("" is a quote); empty values are Nothing.</summary>
        Function ParseCsv(text As String) As List(Of List(Of String))
            Dim rows As New List(Of List(Of String))
            Dim row As New List(Of String)
            Dim sb As New StringBuilder
            Dim quoted = False, inQuotes = False
            Dim endField = Sub()
                               row.Add(If(sb.Length = 0, Nothing, sb.ToString()))
                               sb.Clear()
                           End Sub
            Dim i = 0
            While i <= text.Length
                Dim c = If(i < text.Length, text(i), ControlChars.Lf)
                If inQuotes Then
                    If c <> """"c Then
                        sb.Append(c)
                    ElseIf i + 1 < text.Length AndAlso text(i + 1) = """"c Then
                        sb.Append(c)
                        i += 1
                    Else
                        inQuotes = False
                    End If
                ElseIf c = """"c Then
                    inQuotes = True
                    quoted = True
                ElseIf c = ","c Then
                    endField()
                ElseIf c = ControlChars.Lf OrElse c = ControlChars.Cr Then
                    If row.Count > 0 OrElse sb.Length > 0 OrElse quoted Then
                        endField()
                        rows.Add(row)
                    End If
                    row = New List(Of String)
                    sb.Clear()
                    quoted = False
                Else
                    sb.Append(c)
                End If
                i += 1
            End While
            Return rows
        End Function

        ''' <summary>The T-SQL that SQLite lacks, only as far as the program uses it.</summary>
        Function RewriteTSql(sql As String) As String
            If sql Is Nothing Then Return sql
            Const opts = RegexOptions.IgnoreCase Or RegexOptions.Singleline
            ' SELECT [DISTINCT] TOP n ... -> SELECT [DISTINCT] ... LIMIT n
            sql = Regex.Replace(sql, "^\s*SELECT\s+(DISTINCT\s+)?TOP\s*\(?\s*(\d+)\s*\)?\s+(.*?)[\s;]*$", "SELECT $1$3 LIMIT $2", opts)
            sql = Regex.Replace(sql, "\bn?varchar\s*\(\s*max\s*\)", "TEXT", opts)
            ' int IDENTITY(1,1) [NOT NULL] with its PRIMARY KEY [CLUSTERED] constraint -> INTEGER PRIMARY KEY AUTOINCREMENT
            If Regex.IsMatch(sql, "\bIDENTITY\s*\(", opts) Then
                sql = Regex.Replace(sql, "\b(big)?int\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)(\s+NOT\s+NULL)?", "INTEGER PRIMARY KEY AUTOINCREMENT", opts)
                sql = Regex.Replace(sql, "\s*,?\s*CONSTRAINT\s+\S+\s+PRIMARY\s+KEY\s*(NON)?(CLUSTERED)?\s*\([^)]*\)", "", opts)
            End If
            ' Index names are per table in SQL Server, per database in SQLite.
            sql = Regex.Replace(sql, "^\s*CREATE\s+(UNIQUE\s+)?(NON)?(CLUSTERED\s+)?INDEX\s+\[?(\w+)\]?\s+ON\s+\[?(\w+)\]?", "CREATE $1INDEX [$5_$4] ON [$5]", opts)
            ' A table that has never had a row inserted yields 0 here, where SQL Server's
            ' IDENT_CURRENT gives the seed.
            sql = Regex.Replace(sql, "\bIDENT_CURRENT\s*\(\s*('[^']*'|@\w+)\s*\)",
                                "(SELECT IFNULL(MAX(seq), 0) FROM sqlite_sequence WHERE name = $1 COLLATE NOCASE)", opts)
            ' Every table reports schema 'dbo' and type 'BASE TABLE'; views, which SQL Server
            ' lists with TABLE_TYPE 'VIEW', are left out.
            sql = Regex.Replace(sql, "\[?\bINFORMATION_SCHEMA\]?\.\[?TABLES\b\]?",
                                "(SELECT 'dbo' AS TABLE_SCHEMA, name COLLATE NOCASE AS TABLE_NAME, 'BASE TABLE' AS TABLE_TYPE FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%')", opts)
            Return sql
        End Function
    End Module

End Namespace
