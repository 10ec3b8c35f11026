Imports System.Data.SqlClient

Namespace Conversions

    ''' <summary>
    ''' Lists the destination's ConversionLog rows in a grid. It reads through con when the caller
    ''' gives one, otherwise through a connection of its own to ServerName/DatabaseName.
    ''' </summary>
    Public Class frmLog
        Inherits System.Windows.Forms.Form

        ''' <summary>The destination SQL Server.</summary>
        Public ServerName As String
        ''' <summary>The destination database.</summary>
        Public DatabaseName As String
        ''' <summary>A connection to read through instead of opening one; may be Nothing.</summary>
        Public con As SqlConnection

        Friend WithEvents grdLog As System.Windows.Forms.DataGridView

        Public Sub New()
            Me.grdLog = New System.Windows.Forms.DataGridView()
            Me.grdLog.Name = "grdLog"
            Me.grdLog.Dock = System.Windows.Forms.DockStyle.Fill
            Me.grdLog.ReadOnly = True
            Me.grdLog.AllowUserToAddRows = False
            Me.grdLog.AllowUserToDeleteRows = False

            Me.Name = "frmLog"
            Me.Text = "Conversion log"
            Me.ClientSize = New System.Drawing.Size(900, 500)
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Controls.Add(Me.grdLog)

            AddHandler Me.Load, AddressOf Me.frmLog_Load
        End Sub

        ''' <summary>
        ''' Fills the grid with the ConversionLog table, oldest entry first.
        ''' </summary>
        Private Sub frmLog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim table As New DataTable("ConversionLog")
            Dim logConnection As SqlConnection = If(con, New SqlConnection("Data Source=" & ServerName & ";Initial Catalog=" & DatabaseName & ";Integrated Security=SSPI;"))
            ' The adapter opens a closed connection for the fill and closes it again.
            Dim adapter As New SqlDataAdapter(New SqlCommand("SELECT * FROM ConversionLog ORDER BY LogId", logConnection))
            adapter.Fill(table)
            Me.grdLog.DataSource = table
        End Sub

    End Class

End Namespace
