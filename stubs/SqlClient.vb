' Stand-in for System.Data.SqlClient (SQL Server) off Windows: "Data Source=S;Initial Catalog=D"
' is the SQLite file S/D.db, reached through the core in SqliteCore.vb.
Imports Mono.Data.Sqlite
Imports ZenmeLix.Stubs

Namespace Global.System.Data.SqlClient

    Public Class SqlConnection
        Inherits StubConnection

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Friend Overrides Function Connect() As SqliteConnection
            Return Core.OpenDatabase(ConnectionString)
        End Function
    End Class

    Public Class SqlCommand
        Inherits StubCommand(Of SqlConnection, SqlDataReader)

        Public Sub New()
        End Sub

        Public Sub New(sql As String, con As SqlConnection)
            CommandText = sql
            Connection = con
        End Sub

        ''' <summary>Accepted and ignored: each SQLite statement commits on its own.</summary>
        Public Property Transaction As SqlTransaction
    End Class

    Public Class SqlDataReader
        Inherits StubDataReader
    End Class

    Public Class SqlDataAdapter
        Inherits StubDataAdapter(Of SqlCommand)

        Public Sub New()
        End Sub

        Public Sub New(cmd As SqlCommand)
            SelectCommand = cmd
        End Sub
    End Class

    Public Class SqlTransaction
    End Class

End Namespace
