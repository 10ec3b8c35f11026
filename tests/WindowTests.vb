''' <summary>
''' The main window's own jobs, through its default instance: its controls and menus, the saved
''' server settings, Browse, the conversion log views, the test mapping, the connection checks and
''' the date box. A button ignores PerformClick while its window is hidden, so the tests that press
''' one show the window first; Dispose closes it after each test.
''' </summary>
Public Class WindowTests
    Implements IDisposable

    ''' <summary>Shows the window (its Load restores the saved boxes), then makes the workspace.</summary>
    Private Shared Function Shown() As Workspace
        Workspace.MainWindow.Show()
        Return New Workspace
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposed, not only hidden: Mono fails to free a painted window's buffers when it finalizes
        ' it at the runner's exit (and exits with 1). The next test gets a new default instance.
        ZenmeLix.My.MyProject.Forms.frmMain = Nothing
    End Sub

    ''' <summary>
    ''' Runs job while a timer hands the first form shown other than the main window (or any form,
    ''' with orMainWindow) to answer, which closes it; what answer throws is thrown again once job
    ''' has returned.
    ''' </summary>
    Private Shared Sub AnsweringDialog(ByVal job As Action, ByVal answer As Action(Of Form), Optional ByVal orMainWindow As Boolean = False)
        Dim timer As New Timer With {.Interval = 100}, failure As Exception = Nothing
        AddHandler timer.Tick, Sub()
                                   Dim dialog = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso (orMainWindow OrElse f IsNot Workspace.MainWindow))
                                   If dialog Is Nothing Then Return
                                   timer.Stop()
                                   Try
                                       answer(dialog)
                                   Catch ex As Exception
                                       failure = ex
                                       dialog.Close()
                                   End Try
                               End Sub
        timer.Start()
        Try
            job()
        Finally
            timer.Dispose()
        End Try
        If failure IsNot Nothing Then Throw failure
    End Sub

    <Fact>
    Public Sub StartsShowingEveryControlAndMenuAndExits()
        AnsweringDialog(AddressOf Program.Main, Sub(w As frmMain)
            Assert.Same(Workspace.MainWindow, w)
            For Each name In {"radDb", "txtSrcServer", "txtSrcData", "radSrc", "txtSrcFiles", "txtDestSql", "txtDestDatabase", "txtLogFolder", "txtSrcImages",
                              "btnImageBrowse", "chkInst", "chkSubdiv", "chkCust", "chkDocs", "chkNames", "chkLegal", "chkPartyAddress", "chkRelated", "chkParcel",
                              "chkImages", "chkDataTable", "radAddDocs", "radUpdateDocs", "cboDepartments", "txtDate", "cboDeptImageList", "radMove", "radCopySkip",
                              "radCopyOverwrite", "btnTest", "btnConvert", "stsMain", "mnuMain"}
                Dim control = w.Controls.Find(name, True).Single()
                Assert.True(control.Visible AndAlso control.Parent.ClientRectangle.Contains(control.Bounds), name & " is not shown")
            Next
            Assert.Equal({w.lblStatus, w.prgStatus}, w.stsMain.Items.Cast(Of ToolStripItem))
            Assert.Equal("File: Save server settings, Exit | Connections: Check source, Check destination | " &
                         "View: View conversion log, View conversion log (shared connection) | Reports: Conversion report, Doc count report, " &
                         "Marriage license balance report, Titles balancing report, Find documents without images",
                         String.Join(" | ", w.mnuMain.Items.Cast(Of ToolStripMenuItem).Select(Function(m) m.Text & ": " &
                             String.Join(", ", m.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text)))).Replace("&", ""))
            w.ExitToolStripMenuItem.PerformClick()
            Assert.False(w.Visible, "File > Exit left the window open")
        End Sub, orMainWindow:=True)
    End Sub

    <Fact>
    Public Sub SavedServerSettingsSurviveARestart()
        Dim boxes = Function(f As frmMain) {f.txtSrcServer, f.txtSrcData, f.txtSrcFiles, f.txtDestSql, f.txtDestDatabase, f.txtLogFolder, f.txtSrcImages}
        For Each box In boxes(Workspace.MainWindow)
            box.Text = box.Name & " value"
        Next
        Try
            Workspace.MainWindow.SaveServerSettingsToolStripMenuItem.PerformClick()
            ZenmeLix.My.MyProject.Forms.frmMain = Nothing
            Dim restarted = Workspace.MainWindow
            Assert.All(boxes(restarted), Sub(box) Assert.Equal("", box.Text))
            restarted.Show()
            Assert.Equal(boxes(restarted).Select(Function(box) box.Name & " value"), boxes(restarted).Select(Function(box) box.Text))
        Finally
            If GetAllSettings("ZenmeLix", "Settings") IsNot Nothing Then DeleteSetting("ZenmeLix")
        End Try
    End Sub

    <Fact>
    Public Sub BrowseFillsTheImageFolderBox()
        Dim ws = Shown(), w = Workspace.MainWindow
        Dim chosen = IO.Path.Combine(ws.Root, "logs")
        w.dlgFolder.SelectedPath = chosen
        Dim press = Sub(button As String) AnsweringDialog(Sub() w.btnImageBrowse.PerformClick(),
                                                          Sub(dialog) dialog.Controls.OfType(Of Button).Single(Function(b) b.Text = button).PerformClick())
        press("Cancel")
        Assert.Equal(IO.Path.Combine(ws.Root, "images"), w.txtSrcImages.Text)
        press("OK")
        Assert.Equal(chosen, w.txtSrcImages.Text)
    End Sub

    <Fact>
    Public Sub ConvertButtonRunsAConversionAndBothViewConversionLogItemsListItsLog()
        Dim ws = Shown()
        ws.SourceDatabase("CREATE TABLE InstTable (CODE text); INSERT INTO InstTable VALUES ('DEED');")
        Workspace.MainWindow.chkInst.Checked = True
        Assert.Equal({"Conversion complete!"}, Workspace.AnsweringMessageBoxes(Sub() Workspace.MainWindow.btnConvert.PerformClick()))
        Assert.True(Workspace.MainWindow.btnConvert.Enabled)
        Workspace.MainWindow.txtSrcServer.Text = ws.Root ' the log is the destination's
        Dim logged = ws.Rows("SELECT Comment FROM ConversionLog ORDER BY LogId").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()).ToList()
        Assert.Equal("Begin conversion", logged.First())
        For Each item In {Workspace.MainWindow.ViewConversionLogToolStripMenuItem, Workspace.MainWindow.ViewConversionLogToolStripMenuItem1}
            Dim listed As New List(Of String)
            AnsweringDialog(Sub() item.PerformClick(),
                            Sub(dialog)
                                listed.AddRange(DirectCast(dialog, Conversions.frmLog).grdLog.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("Comment").Value.ToString()))
                                dialog.Close()
                            End Sub)
            Assert.Equal(logged, listed)
        Next
        ' The source server now names a folder without the source, so the instruments section fails:
        ' the run stops with its error, yet closes the text log and gives the form back.
        Assert.ThrowsAny(Of Exception)(Sub() Workspace.MainWindow.btnConvert.PerformClick())
        Assert.True(Workspace.MainWindow.btnConvert.Enabled)
        Assert.StartsWith("Begin conversion", My.Computer.FileSystem.ReadAllText(IO.Path.Combine(ws.Root, "logs", "ConversionLog.txt")))
    End Sub

    <Fact>
    Public Sub TestButtonLoadsTheMappingOfTheSourceRadio()
        Dim ws = Shown(), w = Workspace.MainWindow
        Assert.Equal({"Conversion Variables set with testing values for OLE Connection."}, Workspace.AnsweringMessageBoxes(Sub() w.btnTest.PerformClick()))
        Assert.Equal("General|Properties|[Codes-Docs]|DeathRecords|", String.Join("|", modMain.documentsTable, modMain.legalsTable, modMain.instrumentsTable, modMain.deathTable, modMain.feeField))
        w.radSrc.Checked = True
        Assert.Equal({"Conversion Variables set with testing values for ODBC Connection."}, Workspace.AnsweringMessageBoxes(Sub() w.btnTest.PerformClick()))
        Assert.Equal("|||DeathData.TXT|Fee1", String.Join("|", modMain.documentsTable, modMain.legalsTable, modMain.instrumentsTable, modMain.deathTable, modMain.feeField))
    End Sub

    <Fact>
    Public Sub ConnectionChecksAnswerWhetherTheDatabaseIsThere()
        Dim ws As New Workspace, w = Workspace.MainWindow
        ' The source on another server than the destination, so neither check can read the other's boxes.
        Workspace.Execute(IO.Path.Combine(ws.Root, "Source.db"), "CREATE TABLE InstTable (CODE text);")
        w.txtSrcServer.Text = ws.Root
        Dim check = Function() Workspace.AnsweringMessageBoxes(Sub()
                                                                   w.CheckSourceToolStripMenuItem.PerformClick()
                                                                   w.CheckDestinationToolStripMenuItem.PerformClick()
                                                               End Sub)
        w.txtDestDatabase.Text = "Missing"
        Assert.Equal({"Successfully connected to database", "Could not connect to database"}, check())
        w.txtDestDatabase.Text = "County"
        w.txtSrcData.Text = "Missing"
        Assert.Equal({"Could not connect to database", "Successfully connected to database"}, check())
    End Sub

    <Fact>
    Public Sub DateBoxReformatsATypedDateWhenTheUserLeavesIt()
        Dim ws = Shown(), w = Workspace.MainWindow
        w.txtDate.Select()
        w.txtDate.Text = "3-15-98"
        w.txtLogFolder.Select()
        Assert.Equal("03/15/1998", w.txtDate.Text)
    End Sub

    <Fact>
    Public Sub AutoFormatDateReadsTheTypedFormsAndKeepsOtherText()
        For Each typed In {"031598", "03151998", "3/15/98", "3-15-1998", " 03/15/1998 "}
            Assert.Equal("03/15/1998", GlobalMethods.AutoFormatDate(typed))
        Next
        For Each typed In {"13/45/99", "02/30/1998", "0315", "abc", ""}
            Assert.Equal(typed, GlobalMethods.AutoFormatDate(typed))
        Next
    End Sub
End Class
