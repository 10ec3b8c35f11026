Public Class SmokeTests
    <Fact>
    Public Sub ConvertInstrumentsFromDatabase()
        Dim ws As New Workspace
        ws.SourceDatabase("CREATE TABLE InstTable (CODE text); INSERT INTO InstTable VALUES ('DEED'), ('MORT'), ('DEED');")
        Workspace.MainWindow.chkInst.Checked = True
        Dim boxes = Workspace.AnsweringMessageBoxes(Sub() Workspace.MainWindow.Convert())
        Assert.Equal({"Conversion complete!"}, boxes)
        Assert.Equal(5L, ws.Scalar("SELECT COUNT(*) FROM Instruments"))
    End Sub
End Class
