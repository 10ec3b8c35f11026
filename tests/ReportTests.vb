''' <summary>
''' The Reports menu: the four reports written into the log folder, and Find documents without images.
''' </summary>
Public Class ReportTests

    ''' <summary>
    ''' Departments 1 RECORDER, 2 MARRIAGE, 3 MARRIAGE APPLICATIONS, 4 UCC; TITLE by code, MVT by name.
    ''' </summary>
    Private Const Destination As String =
        "INSERT INTO Instruments (InstrumentCode, InstrumentName) VALUES ('WD', 'Warranty deed'), ('TITLE', 'Title'), ('MVT', 'Motor vehicle title'), ('ML', 'Marriage license');" &
        "INSERT INTO Documents (DocNumber, DepartmentID, RecordDateTime, Paid) VALUES ('R1', 1, '2019-03-01 10:00:00', 10), ('R2', 1, '2020-05-01 10:00:00', 20)," &
        " ('R3', 1, '2019-06-01 10:00:00', 5.5), ('M1', 2, '2019-02-01 10:00:00', 30), ('M2', 2, '2020-02-01 10:00:00', 30), ('A1', 3, '2020-07-01 10:00:00', 12.25), ('U1', 4, '2020-01-01 10:00:00', 100);" &
        "INSERT INTO DocumentInstruments (DocID, InstrumentID) VALUES (1, 1), (2, 2), (3, 3), (4, 4), (5, 4), (6, 4), (7, 1);" &
        "INSERT INTO Images (DocID, PageNumber) VALUES (1, 1), (1, 2), (2, 1), (4, 1);"

    ''' <summary>Clicks the menu item (asserting it shows no box) and returns the report's lines after its dated title, blanks collapsed, joined by ";".</summary>
    Private Shared Function Report(ByVal ws As Workspace, ByVal item As ToolStripMenuItem, ByVal file As String) As String
        ' AnsweringMessageBoxes returns the texts of the boxes shown, so an empty result means the
        ' report ran without a box.
        Assert.Empty(Workspace.AnsweringMessageBoxes(Sub() item.PerformClick()))
        ' Splits on either line ending. Skip(1) below then drops the dated title line.
        Dim lines = My.Computer.FileSystem.ReadAllText(IO.Path.Combine(ws.Root, "logs", file)).Split({vbCrLf, vbLf}, StringSplitOptions.None)
        ' Runs of spaces collapse to one, so column padding does not matter. A trailing blank line
        ' leaves a final ";".
        Return String.Join(";", lines.Skip(1).Select(Function(l) String.Join(" ", l.Split({" "c}, StringSplitOptions.RemoveEmptyEntries))))
    End Function

    <Fact>
    Public Sub DocCountReportCountsDocumentsAndImagesPerDepartmentAndInstrumentAndIsReplacedOnARerun()
        Dim ws As New Workspace
        Workspace.Execute(ws.Destination, Destination)
        ' RECORDER has R1 WD with 2 images, R2 TITLE with 1 and R3 MVT with none, giving 3 and 3.
        ' Instruments sort by code within each department and departments sort by name. The totals
        ' are 7 documents and 4 images.
        Assert.Equal("Department / Instrument Documents Images;MARRIAGE;ML 2 1;Total MARRIAGE 2 1;MARRIAGE APPLICATIONS;ML 1 0;Total MARRIAGE APPLICATIONS 1 0;" &
                     "RECORDER;MVT 1 0;TITLE 1 1;WD 1 2;Total RECORDER 3 3;UCC;WD 1 0;Total UCC 1 0;Total 7 4;",
                     Report(ws, Workspace.MainWindow.DocCountReportToolStripMenuItem, "DocCountsReport.txt"))

        ' Document 8, U2 in UCC, has a WD instrument and one image.
        Workspace.Execute(ws.Destination, "INSERT INTO Documents (DocNumber, DepartmentID) VALUES ('U2', 4); INSERT INTO DocumentInstruments (DocID, InstrumentID) VALUES (8, 1); INSERT INTO Images (DocID) VALUES (8);")
        Dim rerun = Report(ws, Workspace.MainWindow.DocCountReportToolStripMenuItem, "DocCountsReport.txt")
        Assert.EndsWith(";UCC;WD 2 1;Total UCC 2 1;Total 8 5;", rerun)
        Assert.DoesNotContain("Total 7 4", rerun)
        ' Only one title line survives after Skip(1), so a rerun replaces the file rather than
        ' appending to it.
        Assert.DoesNotContain("Document counts", rerun)
    End Sub

    <Fact>
    Public Sub MarriageLicenseReportBalancesTheMarriageDepartmentsPerYear()
        Dim ws As New Workspace
        Workspace.Execute(ws.Destination, Destination)
        ' Departments 2 and 3 count together. 2019 has M1 at 30, and 2020 has M2 at 30 plus A1 at
        ' 12.25, 42.25. Paid is shown with two decimals.
        Assert.Equal("Year Documents Paid;2019 1 30.00;2020 2 42.25;Total 3 72.25;",
                     Report(ws, Workspace.MainWindow.MarriageLicenseReportToolStripMenuItem, "MarriageLicenseBalanceReport.txt"))
    End Sub

    <Fact>
    Public Sub TitlesReportBalancesTheDocumentsWithATitleInstrumentCodeOrNamePerYear()
        Dim ws As New Workspace
        Workspace.Execute(ws.Destination, Destination)
        ' R2 counts by the code TITLE (2020, 20.00) and R3 by its name (2019, 5.50). R1's WD is
        ' left out.
        Assert.Equal("Year Documents Paid;2019 1 5.50;2020 1 20.00;Total 2 25.50;",
                     Report(ws, Workspace.MainWindow.TitlesReportToolStripMenuItem, "TitlesBalancingReport.txt"))
    End Sub

    <Fact>
    Public Sub ConversionReportCountsTheLogBySectionAndTypeAndListsItsProblemEntries()
        Dim ws As New Workspace
        ws.SourceDatabase(ConversionTests.OleSource)
        Workspace.MainWindow.SetOLEVariables()
        Workspace.MainWindow.chkInst.Checked = True
        Workspace.MainWindow.chkDocs.Checked = True
        ' A real conversion fills the log, so the report has both counts and problem entries.
        Workspace.AnsweringMessageBoxes(Sub() Workspace.MainWindow.Convert())

        Dim written = Report(ws, Workspace.MainWindow.ReportsToolStripMenuItem, "ConversionReport.txt")
        Dim counts = ws.Rows("SELECT ConversionSection, Type, COUNT(*) FROM ConversionLog GROUP BY ConversionSection, Type ORDER BY ConversionSection, Type").Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray))
        Assert.Contains(";Conversion End Conversion 1;Conversion Start Conversion 1;", written)
        ' The report starts with one count line per section and type, in the same order as the
        ' query, then a blank line.
        Assert.StartsWith("Section Type Entries;" & String.Join(";", counts) & ";;", written)

        Dim problems = ws.Rows("SELECT DocNumber, Type FROM ConversionLog WHERE Type NOT LIKE 'Start %' AND Type NOT LIKE 'End %' ORDER BY LogId")
        Assert.NotEmpty(problems.Rows)
        ' The problem entries follow the first blank line. Start and end entries are excluded, as
        ' in the query.
        Dim entries = written.Split({";;"}, StringSplitOptions.None)(1).Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal(problems.Rows.Count, entries.Length)
        ' Each entry begins with number, section and type, separated by " | ".
        Assert.StartsWith(problems.Rows(0)(0) & " | Documents | " & problems.Rows(0)(1) & " | ", entries(0))
        Assert.DoesNotContain(" | Start ", written)
        Assert.DoesNotContain(" | End ", written)
        ' The status label ends on the last entry's count.
        Assert.Equal(String.Format("Writing log entry {0} of {0}", entries.Length), Workspace.MainWindow.lblStatus.Text)
    End Sub

    <Fact>
    Public Sub FindDocumentsWithoutImagesLogsEachUnderTheNoImageSectionOnOkAndNoneOnCancel()
        Dim ws As New Workspace
        ws.SourceDatabase("CREATE TABLE Empty (a text)")
        ' This run converts no documents. The Destination rows are inserted after it.
        Workspace.AnsweringMessageBoxes(Sub() Workspace.MainWindow.Convert())
        Workspace.Execute(ws.Destination, Destination)
        Const NoImage As String = "SELECT DocNumber, DocID, ConversionSection, Type, Comment FROM ConversionLog WHERE Type = 'No Image Converted' ORDER BY DocID"
        ' Documents 3, 5, 6 and 7 (R3, M2, A1, U1) have no Images rows.
        Dim asked = "There are 4 documents without images, now creating an error message for each one."

        ' Cancel on the first box is followed by one more message, and nothing is logged.
        Assert.Equal({asked, "Cancel pressed, no errors have been created."},
                     Workspace.AnsweringMessageBoxes(Sub() Workspace.MainWindow.FindDocsWithoutImagesToolStripMenuItem.PerformClick(), DialogResult.Cancel))
        Assert.Empty(ws.Rows(NoImage).Rows)

        Assert.Equal({asked, "Done creating errors for the 4 documents without images."},
                     Workspace.AnsweringMessageBoxes(Sub() Workspace.MainWindow.FindDocsWithoutImagesToolStripMenuItem.PerformClick()))
        ' One entry per imageless document, under section No_Image and ordered by DocID.
        Assert.Equal("R3|3|No_Image|No Image Converted|No Image Converted;M2|5|No_Image|No Image Converted|No Image Converted;" &
                     "A1|6|No_Image|No Image Converted|No Image Converted;U1|7|No_Image|No Image Converted|No Image Converted",
                     String.Join(";", ws.Rows(NoImage).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray))))
    End Sub
End Class
