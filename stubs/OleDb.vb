' Stand-in for System.Data.OleDb (the SQLOLEDB provider) off Windows: "Provider=SQLOLEDB.1;...;Initial Catalog=D;Data Source=S;"
' is the SQLite file S/D.db, reached through the core in SqliteCore.vb.
Imports Mono.Data.Sqlite
Imports ZenmeLix.Stubs

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Inherits StubConnection

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Only stores the string, while the real OleDbConnection parses it on assignment and
        ''' throws ArgumentException when it is malformed.
        ''' </summary>
        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Friend Overrides Function Connect() As SqliteConnection
            Return Core.OpenDatabase(ConnectionString)
        End Function
    End Class

    Public Class OleDbCommand
        Inherits StubCommand(Of OleDbConnection, OleDbDataReader)

        Public Sub New()
        End Sub

        Public Sub New(sql As String, con As OleDbConnection)
            CommandText = sql
            Connection = con
        End Sub
    End Class

    Public Class OleDbDataReader
        Inherits StubDataReader
    End Class

    Public Class OleDbDataAdapter
        Inherits StubDataAdapter(Of OleDbCommand)

        Public Sub New()
        End Sub

        Public Sub New(cmd As OleDbCommand)
            SelectCommand = cmd
        End Sub
    End Class

End Namespace
