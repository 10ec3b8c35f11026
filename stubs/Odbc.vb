' Stand-in for System.Data.Odbc with the Microsoft Text ODBC driver off Windows: "Driver={...};dbq=F" is an
' in-memory SQLite database with a table for each *.txt and *.csv file in folder F (see SqliteCore.vb).
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite
Imports ZenmeLix.Stubs

Namespace Global.System.Data.Odbc

    Public Class OdbcConnection
        Inherits StubConnection

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Friend Overrides Function Connect() As SqliteConnection
            Return Core.OpenTextFolder(ConnectionString)
        End Function

        ''' <summary>A table answers to its file name with or without the extension: DeathData.TXT is DeathData.</summary>
        Friend Overrides Function Rewrite(sql As String) As String
            Return Core.RewriteTSql(Regex.Replace(If(sql, ""), "\.(txt|csv)\b", "", RegexOptions.IgnoreCase))
        End Function
    End Class

    Public Class OdbcCommand
        Inherits StubCommand(Of OdbcConnection, OdbcDataReader)

        Public Sub New()
        End Sub

        Public Sub New(sql As String, con As OdbcConnection)
            CommandText = sql
            Connection = con
        End Sub
    End Class

    Public Class OdbcDataReader
        Inherits StubDataReader
    End Class

    Public Class OdbcDataAdapter
        Inherits StubDataAdapter(Of OdbcCommand)

        Public Sub New()
        End Sub

        Public Sub New(cmd As OdbcCommand)
            SelectCommand = cmd
        End Sub
    End Class

End Namespace
