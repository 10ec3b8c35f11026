''' <summary>
''' The Images section of frmMain.Convert: source image rows linked to the OLE source's documents,
''' their files copied or moved into the dated department folders, multi-page TIFFs split a page a file.
''' </summary>
Public Class ImageTests
    ' K1 (1998-100) is recorded 1998-03-15 and K2 (1998-101) 1998-03-16; gone.tif is never made.
    ' a.tif's name holds a tab, which the conversion removes and logs.
    Private Const ImageIndex As String =
        "CREATE TABLE ImageIndex (Key text, File text, Page text);" &
        "INSERT INTO ImageIndex VALUES ('K1', 'BOOK1\a" & vbTab & ".tif', '1'), ('K1', 'BOOK1\gone.tif', '2'), ('K2', 'BOOK1\b.tif', '1'), ('K2', 'BOOK1\three.tif', '2');"

    ''' <summary>
    ''' Taken from the current culture, so the expected dated folder matches the run under any
    ''' culture. Both documents are recorded in month 3.
    ''' </summary>
    Private Shared ReadOnly Month As String = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.GetAbbreviatedMonthName(3)

    ''' <summary>Documents and images converted in one run, with the copy/move choice ticked.</summary>
    Private Shared Function ConvertWithImages(ByVal choice As RadioButton, Optional ByVal prepare As Action(Of Workspace) = Nothing) As Workspace
        Dim ws As New Workspace
        ws.SourceDatabase(ConversionTests.OleSource & ImageIndex)
        ' The store root goes into the destination's Options, so the images land under
        ' store\Images below the workspace.
        Workspace.Execute(ws.Destination, "INSERT INTO Options VALUES ('resource_path', '" & ws.Root & "/store')")
        ' Only a.tif, b.tif and three.tif are created on disk. The index names a.tif with a tab in
        ' it and also names gone.tif.
        Workspace.CreateFolder(Book(ws))
        For Each pair In {"one-page.tif a.tif", "one-page.tif b.tif", "three-pages.tif three.tif"}
            My.Computer.FileSystem.CopyFile(IO.Path.Combine(Workspace.RepoRoot(), "tests", "data", pair.Split(" "c)(0)), IO.Path.Combine(Book(ws), pair.Split(" "c)(1)))
        Next
        Workspace.MainWindow.SetOLEVariables()
        modMain.imagesTable = "ImageIndex"
        modMain.sImageDocumentNumField = "Key"
        modMain.sImageFileField = "File"
        modMain.sImagePageField = "Page"
        ' Left blank; the asserted paths show the images filed under RECORDER.
        Workspace.MainWindow.cboDeptImageList.Text = ""
        choice.Checked = True
        Workspace.MainWindow.chkDocs.Checked = True
        Workspace.MainWindow.chkImages.Checked = True
        ' Runs after all setup and before Convert, so a test can seed the store first.
        If prepare IsNot Nothing Then prepare(ws)
        Workspace.AnsweringMessageBoxes(Sub() Workspace.MainWindow.Convert())
        Return ws
    End Function

    Private Shared Function Book(ByVal ws As Workspace) As String
        Return IO.Path.Combine(ws.Root, "images", "BOOK1")
    End Function

    ''' <summary>
    ''' The path is department, year, month name and day under store\Images. The day is 15 for K1
    ''' and 16 for K2.
    ''' </summary>
    Private Shared Function Dated(ByVal ws As Workspace, ByVal day As String) As String
        Return IO.Path.Combine(ws.Root, "store", "Images", "RECORDER", "1998", Month, day)
    End Function

    Private Shared Function Names(ByVal folder As String) As String()
        Dim dir As New IO.DirectoryInfo(folder)
        ' The ordinal sort puts "K…" before "b…". A missing folder gives an empty array, so a
        ' folder the run never made can still be asserted.
        Return If(dir.Exists, dir.GetFiles().Select(Function(f) f.Name).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray(), {})
    End Function

    Private Shared Function Choices() As RadioButton()
        Return {Workspace.MainWindow.radMove, Workspace.MainWindow.radCopySkip, Workspace.MainWindow.radCopyOverwrite}
    End Function

    <Fact>
    Public Sub PlacesEachPageInItsDocumentsDatedFolderAndRecordsIt()
        For Each choice In Choices()
            ' Each choice gets a fresh workspace and source.
            Dim ws = ConvertWithImages(choice)

            Assert.Equal({"a.tif"}, Names(Dated(ws, "15")))
            ' three.tif starts at index page 2 and is split into one file per page, named from the
            ' key and a four-digit page number, K20002 to K20004.
            Assert.Equal({"K20002.tif", "K20003.tif", "K20004.tif", "b.tif"}, Names(Dated(ws, "16")))
            ' Each split file is one page of three.tif (white, gray, black), in order.
            Dim shades = {2, 3, 4}.Select(Function(p)
                                              ' The image is read from bytes in memory rather than
                                              ' from the file path, so the file itself is not left
                                              ' open.
                                              Using page = Drawing.Image.FromStream(New IO.MemoryStream(My.Computer.FileSystem.ReadAllBytes(IO.Path.Combine(Dated(ws, "16"), "K2000" & p & ".tif"))))
                                                  ' Each split file must be a single frame. The red
                                                  ' value at pixel (5,5) tells its page: 255, then
                                                  ' 126, then 0.
                                                  Return page.GetFrameCount(Drawing.Imaging.FrameDimension.Page) & ":" & CType(page, Drawing.Bitmap).GetPixel(5, 5).R
                                              End Using
                                          End Function)
            Assert.Equal({"1:255", "1:126", "1:0"}, shades)
            ' RelativePath is stored with backslashes, relative to store\Images.
            Dim folder15 = "RECORDER\1998\" & Month & "\15", folder16 = "RECORDER\1998\" & Month & "\16"
            Assert.Equal({"1998-100|a.tif|" & folder15 & "|1", "1998-101|b.tif|" & folder16 & "|1", "1998-101|K20002.tif|" & folder16 & "|2",
                          "1998-101|K20003.tif|" & folder16 & "|3", "1998-101|K20004.tif|" & folder16 & "|4"},
                         ws.Rows("SELECT d.DocNumber, i.FileName, i.RelativePath, i.PageNumber FROM Images i JOIN Documents d ON d.DocID = i.DocID ORDER BY i.ImageID").
                             Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
            ' The tab in a.tif's name, logged once for the file name and once for its folder.
            Assert.Equal("K1|Invalid Character|BOOK1\a.tif|1;K1|Invalid Character|BOOK1\a.tif|1", String.Join(";", ws.Rows("SELECT DocNumber, Type, NewValue, DocID FROM ConversionLog WHERE ConversionSection = 'Images' AND Type NOT LIKE 'Start%' AND Type NOT LIKE 'End%'").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray))))
            ' gone.tif never exists, so K1 counts 1 page. K2 counts b.tif plus three split pages,
            ' 4.
            Assert.Equal("1998-100|1;1998-101|4", String.Join(";", ws.Rows("SELECT DocNumber, Pages FROM Documents ORDER BY DocNumber").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray))))
            ' Move takes every source file away, the multi-page original too; the copies keep them.
            If choice Is Workspace.MainWindow.radMove Then
                Assert.Empty(Names(Book(ws)))
            Else
                ' The copy modes leave all three originals in place; the split pages are not
                ' written back to BOOK1.
                Assert.Subset(New HashSet(Of String)(Names(Book(ws))), New HashSet(Of String)({"a.tif", "b.tif", "three.tif"}))
            End If
        Next
    End Sub

    <Fact>
    Public Sub OnlyCopyOverwriteReplacesAFileAlreadyInTheStore()
        For Each choice In Choices()
            Dim ws = ConvertWithImages(choice, Sub(w)
                                                   Workspace.CreateFolder(Dated(w, "15"))
                                                   ' A stale a.tif containing "old" sits where the run
                                                   ' will put K1's page.
                                                   My.Computer.FileSystem.WriteAllBytes(IO.Path.Combine(Dated(w, "15"), "a.tif"), Text.Encoding.ASCII.GetBytes("old"), False)
                                               End Sub)

            Dim stored = My.Computer.FileSystem.ReadAllBytes(IO.Path.Combine(Dated(ws, "15"), "a.tif"))
            Dim overwrite = choice Is Workspace.MainWindow.radCopyOverwrite
            ' Only copy-overwrite replaces it with the one-page TIFF. Move and copy-skip keep
            ' "old".
            Assert.Equal(If(overwrite, My.Computer.FileSystem.ReadAllBytes(IO.Path.Combine(Workspace.RepoRoot(), "tests", "data", "one-page.tif")), Text.Encoding.ASCII.GetBytes("old")), stored)
            ' The modes that keep the old file note it in the text log.
            Assert.Equal(Not overwrite, My.Computer.FileSystem.ReadAllText(IO.Path.Combine(ws.Root, "logs", "ConversionLog.txt")).Contains("a.tif image file already exists"))
            ' A move that could not happen leaves the source where it was.
            Assert.Contains("a.tif", Names(Book(ws)))
            ' The page still counts even though its file was not placed.
            Assert.Equal(1L, ws.Scalar("SELECT Pages FROM Documents WHERE DocNumber = '1998-100'"))
        Next
    End Sub
End Class
