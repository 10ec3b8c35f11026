Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A fresh folder for one test: a destination database made from stubs/Destination.sql (server
''' "srv", database "County"), a log folder, and the main window's boxes pointed at them. The
''' conversion mapping in modMain is put back to its defaults first.
''' </summary>
Public Class Workspace
    ''' <summary>The main window's default instance, the one modMain reads.</summary>
    Public Shared ReadOnly Property MainWindow As frmMain
        Get
            Return ZenmeLix.My.MyProject.Forms.frmMain
        End Get
    End Property

    Public Shared Sub CreateFolder(ByVal path As String)
        Call New IO.DirectoryInfo(path).Create()
    End Sub

    Public ReadOnly Root As String
    Public ReadOnly Destination As String

    Private Shared ReadOnly DefaultMapping As Dictionary(Of Reflection.FieldInfo, Object) =
        GetType(modMain).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).
            Where(Function(f) Not f.IsLiteral).ToDictionary(Function(f) f, Function(f) f.GetValue(Nothing))

    Public Sub New()
        For Each field In DefaultMapping
            field.Key.SetValue(Nothing, field.Value)
        Next
        Root = IO.Path.Combine(IO.Path.GetTempPath(), "zenmelix-" & Guid.NewGuid().ToString("N"))
        CreateFolder(IO.Path.Combine(Root, "srv"))
        CreateFolder(IO.Path.Combine(Root, "logs"))
        Destination = IO.Path.Combine(Root, "srv", "County.db")
        Execute(Destination, My.Computer.FileSystem.ReadAllText(IO.Path.Combine(RepoRoot(), "stubs", "Destination.sql")))

        MainWindow.txtDestSql.Text = IO.Path.Combine(Root, "srv")
        MainWindow.txtDestDatabase.Text = "County"
        MainWindow.txtLogFolder.Text = IO.Path.Combine(Root, "logs")
        MainWindow.txtSrcServer.Text = IO.Path.Combine(Root, "srv")
        MainWindow.txtSrcData.Text = "Source"
        MainWindow.txtSrcFiles.Text = IO.Path.Combine(Root, "text")
        MainWindow.txtSrcImages.Text = IO.Path.Combine(Root, "images")
        MainWindow.radDb.Checked = True
        MainWindow.radAddDocs.Checked = True
        MainWindow.cboDepartments.Text = modMain.LAND_DEPT
        For Each box In {MainWindow.chkInst, MainWindow.chkSubdiv, MainWindow.chkCust, MainWindow.chkDocs, MainWindow.chkNames, MainWindow.chkLegal, MainWindow.chkRelated, MainWindow.chkImages}
            box.Checked = False
        Next
    End Sub

    Public Shared Function RepoRoot() As String
        Dim dir As IO.DirectoryInfo = New IO.FileInfo(New Uri(GetType(Workspace).Assembly.CodeBase).LocalPath).Directory
        Do Until New IO.FileInfo(IO.Path.Combine(dir.FullName, "stubs", "Destination.sql")).Exists
            dir = dir.Parent
        Loop
        Return dir.FullName
    End Function

    ''' <summary>The source database file (server srv, database Source), made from sql.</summary>
    Public Sub SourceDatabase(ByVal sql As String)
        Execute(IO.Path.Combine(Root, "srv", "Source.db"), sql)
    End Sub

    ''' <summary>A text file of the ODBC source folder.</summary>
    Public Sub SourceText(ByVal fileName As String, ByVal ParamArray lines() As String)
        CreateFolder(IO.Path.Combine(Root, "text"))
        My.Computer.FileSystem.WriteAllText(IO.Path.Combine(Root, "text", fileName), String.Join(vbCrLf, lines) & vbCrLf, False)
    End Sub

    Public Shared Sub Execute(ByVal file As String, ByVal sql As String)
        Using con As New SqliteConnection("Data Source=" & file & ";Journal Mode=WAL"), cmd = con.CreateCommand()
            con.Open()
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The rows of sql on the destination database.</summary>
    Public Function Rows(ByVal sql As String) As DataTable
        Dim table As New DataTable
        Using con As New SqliteConnection("Data Source=" & Destination & ";Journal Mode=WAL"), adapter As New SqliteDataAdapter(sql, con)
            adapter.Fill(table)
        End Using
        Return table
    End Function

    Public Function Scalar(ByVal sql As String) As Object
        Return Rows(sql).Rows(0)(0)
    End Function

    ''' <summary>
    ''' Runs job while a timer answers each message box it shows with OK; returns the boxes' texts.
    ''' </summary>
    Public Shared Function AnsweringMessageBoxes(ByVal job As Action, Optional ByVal answer As DialogResult = DialogResult.OK) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                       texts.Add(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                                       box.DialogResult = answer
                                   Next
                               End Sub
        timer.Start()
        Try
            job()
        Finally
            timer.Dispose()
        End Try
        Return texts
    End Function
End Class
