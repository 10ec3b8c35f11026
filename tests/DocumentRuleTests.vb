''' <summary>
''' The rules under a document conversion: receipts and fees, legals' cities and subdivisions, update
''' mode, and the cleaning, cutting and logging of bad source values.
''' </summary>
Public Class DocumentRuleTests
    ''' <summary>
    ''' Column order for every InstTable.txt row below; the last column, Id, is the source key that
    ''' later turns up as ConversionKey.DocumentID (A1 for the first row, and so on).
    ''' </summary>
    Private Const TextHeader As String = "CODE,FEENUM,MMDD,YEAR,RECTIME,RECAMPM,BOOK,PAGE,INSTDATE,PAGECNT,PAYMENT,INSTAMOUNT,RETNAME1,RETNAME2,RETNAME3,RETNAME4,RETZIP5,RETZIP4,RETDATE,Id"

    ''' <summary>The rows of sql as "a|b;c|d", dates as yyyy-MM-dd HH:mm and numbers without trailing zeros.</summary>
    Private Shared Function Text(ByVal ws As Workspace, ByVal sql As String) As String
        ' Each row becomes its values joined by "|", and rows are joined by ";". Dates are written
        ' with minutes only, and everything else goes through {0:0.##}. So 15.00 gives "15", 2.50
        ' gives "2.5", and a DBNull from a LEFT JOIN gives an empty field. That is why an unpaid
        ' document reads "2001-16|0|".
        Return String.Join(";", ws.Rows(sql).Rows.Cast(Of DataRow).Select(
            Function(r) String.Join("|", r.ItemArray.Select(Function(v) If(TypeOf v Is Date, CDate(v).ToString("yyyy-MM-dd HH:mm"), String.Format("{0:0.##}", v))))))
    End Function

    ''' <summary>
    ''' Ticks each given section box and then runs the whole conversion through
    ''' Workspace.AnsweringMessageBoxes, as the other tests do, so the boxes Convert shows are
    ''' answered.
    ''' </summary>
    Private Shared Sub Convert(ByVal ParamArray sections() As CheckBox)
        For Each box In sections
            ' Boxes are only ticked here, never cleared, so a second Convert in the same test
            ' keeps earlier sections unless the test unticks them.
            box.Checked = True
        Next
        Workspace.AnsweringMessageBoxes(Sub() Workspace.MainWindow.Convert())
    End Sub

    <Fact>
    Public Sub PaidDocumentsGetAReceiptAFeeAndEveryDocumentAnEventLogAndConversionKey()
        Dim ws As New Workspace
        ' PAYMENT is 1500, blank and 250. The asserts show it read as cents (1500 becomes 15, 250
        ' becomes 2.5), and the blank one leaves the second document unpaid. MMDD, YEAR, RECTIME
        ' and RECAMPM together give the receipt time, so 0930 AM becomes 09:30.
        ws.SourceText("InstTable.txt", TextHeader,
            "DEED,2001-15,0315,2001,0930,AM,12,34,20010314,2,1500,,,,,,,,20010320,A1",
            "MORT,2001-16,0316,2001,1000,AM,12,35,20010315,1,,,,,,,,,20010320,A2",
            "DEED,2001-17,0317,2001,1100,AM,12,36,20010316,1,250,,,,,,,,20010320,A3")
        Workspace.MainWindow.radSrc.Checked = True
        ' Fees are joined to Instruments below, so the instrument section runs with the documents.
        Convert(Workspace.MainWindow.chkInst, Workspace.MainWindow.chkDocs)

        ' Receipt numbers count on from the receipts stored; an unpaid document gets none.
        Assert.Equal("CO000001|2001-03-15 09:30|15;CO000002|2001-03-17 11:00|2.5",
                     Text(ws, "SELECT ReceiptNumber, ReceiptDateTime, Amount FROM Receipts ORDER BY ReceiptID"))
        ' The LEFT JOIN keeps the unpaid document in the result. Its Paid is 0 and it has no
        ' receipt, and the receipt numbers skip it, so the third document gets CO000002.
        Assert.Equal("2001-15|15|CO000001;2001-16|0|;2001-17|2.5|CO000002",
                     Text(ws, "SELECT d.DocNumber, d.Paid, r.ReceiptNumber FROM Documents d LEFT JOIN Receipts r ON r.ReceiptID = d.ReceiptID ORDER BY d.DocID"))
        ' There is one fee per receipt, on the RECORDER department and the DEED instrument, for
        ' the same amount as its receipt.
        Assert.Equal("CO000001|2001-15|DEED|RECORDER|15;CO000002|2001-17|DEED|RECORDER|2.5",
                     Text(ws, "SELECT r.ReceiptNumber, d.DocNumber, i.InstrumentCode, p.DepartmentName, f.Amount FROM Fees f JOIN Receipts r ON r.ReceiptID = f.ReceiptID " &
                              "JOIN Documents d ON d.DocID = f.DocID JOIN Instruments i ON i.InstrumentID = f.InstrumentID JOIN Departments p ON p.DepartmentID = f.DepartmentID ORDER BY f.FeeID"))
        ' Every document gets exactly one event log, paid or not, with event type 1 and its own
        ' number copied onto the log row.
        Assert.Equal("2001-15|2001-15|1;2001-16|2001-16|1;2001-17|2001-17|1",
                     Text(ws, "SELECT d.DocNumber, e.DocNumber, e.EventTypeID FROM EventLogs e JOIN Documents d ON d.DocID = e.DocID ORDER BY e.EventLogID"))
        ' ConversionKey pairs each source Id with the DocID it became.
        Assert.Equal("A1|2001-15;A2|2001-16;A3|2001-17",
                     Text(ws, "SELECT k.DocumentID, d.DocNumber FROM ConversionKey k JOIN Documents d ON d.DocID = k.DocID ORDER BY d.DocID"))
    End Sub

    <Fact>
    Public Sub LegalsGetTheCityAndSubdivisionConvertedFromTheIndexTableAndASortPerDocument()
        Dim ws As New Workspace
        ' In IndexTable, AUROR/P7 appears twice, BROOK has one row with an empty COMPONENT2, and
        ' OTHER's two rows each miss Type T or SubType P. Lots gives K1 two legals (AUROR and
        ' BROOK) and K2 one legal.
        ws.SourceDatabase(ConversionTests.OleSource &
            "CREATE TABLE IndexTable (COMPONENT1 text, COMPONENT2 text, Type text, SubType text);" &
            "INSERT INTO IndexTable VALUES ('AUROR', 'P7', 'T', 'P'), ('AUROR', 'P8', 'T', 'P'), ('AUROR', 'P7', 'T', 'P'), ('BROOK', 'P9', 'T', 'P')," &
            " ('BROOK', '', 'T', 'P'), ('OTHER', 'Z1', 'T', 'Q'), ('OTHER', 'Z2', 'X', 'P');" &
            "CREATE TABLE Lots (Key text, City text, Sub text, Block text);" &
            "INSERT INTO Lots VALUES ('K1', 'AUROR', 'P7', '1'), ('K2', 'AUROR', 'P8', '3'), ('K1', 'BROOK', 'P9', '2');")
        ' The document field mappings are set first. The legals mappings after it are module
        ' fields in modMain, set just before the run.
        Workspace.MainWindow.SetOLEDocumentVariables()
        modMain.legalsTable = "Lots"
        modMain.legalDocKeyField = "Key"
        modMain.legalCityField = "City"
        modMain.legalSubdivisionField = "Sub"
        modMain.legalBlockField = "Block"
        ' The subdivision section runs with the documents and legals, so the cities and
        ' subdivisions the legals join to exist.
        Convert(Workspace.MainWindow.chkSubdiv, Workspace.MainWindow.chkDocs, Workspace.MainWindow.chkLegal)

        ' OTHER yields no city, because none of its rows is Type T with SubType P.
        Assert.Equal("AUROR;BROOK", Text(ws, "SELECT CityName FROM Cities ORDER BY CityName"))
        ' The name is city, dash, code. The duplicate AUROR/P7 gives one subdivision and the blank
        ' BROOK code gives none, so 3 subdivisions come from 5 usable rows.
        Assert.Equal("AUROR-P7|P7;AUROR-P8|P8;BROOK-P9|P9", Text(ws, "SELECT SubdivisionName, SubdivisionCode FROM Subdivisions ORDER BY SubdivisionName"))
        ' LegalSort counts within each document: K1 (1998-100) gets 1 and 2 in its Lots order, and
        ' K2 (1998-101) starts again at 1. Block is copied as is.
        Assert.Equal("1998-100|AUROR|AUROR-P7|1|1;1998-100|BROOK|BROOK-P9|2|2;1998-101|AUROR|AUROR-P8|3|1",
                     Text(ws, "SELECT d.DocNumber, c.CityName, s.SubdivisionName, l.Block, l.LegalSort FROM Legals l JOIN Documents d ON d.DocID = l.DocID " &
                              "JOIN Cities c ON c.CityID = l.CityID JOIN Subdivisions s ON s.SubdivisionID = l.SubdivisionID ORDER BY d.DocNumber, l.LegalSort"))
    End Sub

    <Fact>
    Public Sub UpdateModeRewritesTheDocumentFoundByNumberAndDepartment()
        Dim ws As New Workspace
        ' Only K1 gets a fee, 1500, so only 1998-100 gets a receipt in the add run.
        ws.SourceDatabase(ConversionTests.OleSource & "ALTER TABLE General ADD COLUMN Fee text; UPDATE General SET Fee = '1500' WHERE Key = 'K1';")
        Workspace.MainWindow.SetOLEVariables()
        modMain.feeField = "Fee"
        Convert(Workspace.MainWindow.chkInst, Workspace.MainWindow.chkDocs)
        Dim docId = ws.Scalar("SELECT DocID FROM Documents WHERE DocNumber = '1998-100'")
        ' A second 1998-100 is added in department 2. The update run must pick the right document
        ' by department as well as by number.
        Workspace.Execute(ws.Destination, "INSERT INTO Documents (DocNumber, DepartmentID, ReturnAdd1) VALUES ('1998-100', 2, 'OTHER DEPT')")

        ' The second run changes K1's address, book, page, instrument and fee, and leaves Address2
        ' empty. It also adds K9, whose document number is in no destination row.
        ws.SourceDatabase("UPDATE General SET Address1 = '9 ELM ST', Address2 = '', Book = '13', Page = '40', Type = 'MTG', Fee = '2500' WHERE Key = 'K1';" &
                          "INSERT INTO General ([Doc#], Key, Type, RecDate, YEAR) VALUES ('1998-999', 'K9', 'WD', '0401', '1998');")
        ' chkInst is still ticked from the first run. Unticking it leaves only the Documents
        ' section, now in update mode.
        Workspace.MainWindow.chkInst.Checked = False
        Workspace.MainWindow.radUpdateDocs.Checked = True
        Workspace.AnsweringMessageBoxes(Sub() Workspace.MainWindow.Convert())

        ' The source's empty Address2 keeps the stored SUITE 2; the MARRIAGE document of that number is left alone.
        Assert.Equal("1|2|OTHER DEPT", Text(ws, "SELECT COUNT(*), MAX(DepartmentID), MAX(ReturnAdd1) FROM Documents WHERE DocNumber = '1998-100' AND DocID <> " & docId.ToString()))
        ' Two documents from the add run plus the one inserted by hand make 3. Update mode adds no
        ' row for 1998-999.
        Assert.Equal(3L, ws.Scalar("SELECT COUNT(*) FROM Documents"))
        ' The same DocID now holds the new address, instrument, book and page. ReturnCity is
        ' unchanged.
        Assert.Equal(docId.ToString() & "|9 ELM ST|SUITE 2|SPRINGFIELD|MTG|13|40",
                     Text(ws, "SELECT d.DocID, d.ReturnAdd1, d.ReturnAdd2, d.ReturnCity, i.InstrumentCode, di.Book, di.Page FROM Documents d " &
                              "JOIN DocumentInstruments di ON di.DocID = d.DocID JOIN Instruments i ON i.InstrumentID = di.InstrumentID WHERE d.DocID = " & docId.ToString()))
        ' The instrument was rewritten in the existing DocumentInstruments row rather than added
        ' as a second one for the document.
        Assert.Equal(2L, ws.Scalar("SELECT COUNT(*) FROM DocumentInstruments"))
        ' The receipt and the fee that add mode wrote follow the new payment and instrument.
        Assert.Equal("25|25|25|MTG", Text(ws, "SELECT d.Paid, r.Amount, f.Amount, i.InstrumentCode FROM Documents d JOIN Receipts r ON r.ReceiptID = d.ReceiptID " &
                                             "JOIN Fees f ON f.ReceiptID = r.ReceiptID AND f.DocID = d.DocID JOIN Instruments i ON i.InstrumentID = f.InstrumentID"))
        ' Still one receipt and one fee, so the update rewrites them and adds none.
        Assert.Equal("1|1", Text(ws, "SELECT (SELECT COUNT(*) FROM Receipts), (SELECT COUNT(*) FROM Fees)"))
        ' The number update mode cannot match is logged under this exact comment text.
        Assert.Equal(1L, ws.Scalar("SELECT COUNT(*) FROM ConversionLog WHERE DocNumber = '1998-999' AND Comment = 'Unable to find document docId to do update'"))
    End Sub

    <Fact>
    Public Sub BadValuesAreCleanedCutAndLoggedWithTheirDocumentNumber()
        Dim ws As New Workspace
        ' 23 characters long, so it is cut to its first 20 characters.
        Dim longNumber = "2001-123456789012345678"
        ' The first row packs most failures: an unknown code, a Book over 30 and a Page over 10
        ' characters, month 13 in INSTDATE, a non-numeric page count, and a bell character in the
        ' address. The later rows each try one bad date form: MMDD 1345, 0000/0000 with an
        ' eight-digit, an all-zero or a six-digit document date, no document date, and a blank
        ' MMDD.
        ws.SourceText("InstTable.txt", TextHeader,
            "BOGUS," & longNumber & ",0315,2001,0930,AM,BOOK-ABCDEFGHIJKLMNOPQRSTUVWXYZ,PAGE-ABCDEFG,19981345,abc,,,JOHN SMITH,1 MAIN " & Chr(7) & "ST,,SPRINGFIELD SD,57001,,20010320,1",
            ",2001-16,1345,2001,,,,,1998031,,,,,,,,,,20010320,2",
            ",2001-17,0000,0000,,,,,20010314,,,,,,,,,,20010320,3",
            ",2001-18,0000,0000,,,,,00000000,,,,,,,,,,99999999,4",
            ",2001-19,0000,0000,,,,,980314,,,,,,,,,,20010320,5",
            ",2001-20,0000,0000,,,,,,,,,,,,,,,20010320,6",
            ",2001-21,,2001,,,,,20010314,,,,,,,,,,20010320,7")
        ' Source Id 1 has two type-1 rows, one of them with an empty name, and one type-2 row.
        ws.SourceText("Names.txt", "Id,PT,NAME", "1,1,SMITH JOHN", "1,1,", "1,2,JONES ANN")
        ' Grantors and grantees are read from the same table and told apart only by the PT value,
        ' 1 or 2.
        modMain.grantorsTable = "Names"
        modMain.granteesTable = "Names"
        modMain.sPartyDocKeyField = "Id"
        modMain.sPartyTypeField = "PT"
        modMain.sPartyNameField = "NAME"
        modMain.sGrantorType = "1"
        modMain.sGranteeType = "2"
        Workspace.MainWindow.radSrc.Checked = True
        Convert(Workspace.MainWindow.chkDocs, Workspace.MainWindow.chkNames)

        ' Month 13 can't be parsed: the default date. A 0000 month/day and year come from the document
        ' date (a six-digit one read as 19yyMMdd), else the return date, or are 0101 and 1800 when both
        ' are 0000... or 9999.... A blank month/day gives the default date.
        Assert.Equal("2001-123456789012345|2001-03-15 09:30||1 MAIN ST|SPRINGFIELD|0;2001-16|1800-01-01 08:00||||0;" &
                     "2001-17|2001-03-14 08:00|2001-03-14 00:00|||0;2001-18|1800-01-01 08:00||||0;2001-19|1998-03-14 08:00|1998-03-14 00:00|||0;" &
                     "2001-20|2001-03-20 08:00||||0;2001-21|1800-01-01 08:00|2001-03-14 00:00|||0",
                     Text(ws, "SELECT d.DocNumber, d.RecordDateTime, d.DocumentDate, d.ReturnAdd1, d.ReturnCity, di.InstrumentID FROM Documents d JOIN DocumentInstruments di ON di.DocID = d.DocID ORDER BY d.DocID"))
        ' Book is cut to 30 and Page to 10 characters. Pages is empty because "abc" failed as an
        ' integer.
        Assert.Equal("BOOK-ABCDEFGHIJKLMNOPQRSTUVWXY|PAGE-ABCDE|", Text(ws, "SELECT Book, Page, Pages FROM DocumentInstruments di JOIN Documents d ON d.DocID = di.DocID WHERE di.DocID = 1"))
        ' Sorted by Type and then Comment, so this is every Documents-section entry for the long
        ' number, each with its value before and after.
        Assert.Equal(String.Join(";", {
            "Invalid Character|Removed characters the destination can't hold|1 MAIN " & Chr(7) & "ST|1 MAIN ST",
            "Invalid Date|Invalid Date|19981345|",
            "Invalid Entry|Unknown instrument code, no instrument linked|BOGUS|",
            "Invalid Integer|Invalid Integer|abc|",
            "Truncation|Value Too Long: Book is longer than 30 characters, truncating it to 30 characters|BOOK-ABCDEFGHIJKLMNOPQRSTUVWXYZ|BOOK-ABCDEFGHIJKLMNOPQRSTUVWXY",
            "Truncation|Value Too Long: DocNumber is longer than 20 characters, truncating it to 20 characters|" & longNumber & "|2001-123456789012345",
            "Truncation|Value Too Long: Page is longer than 10 characters, truncating it to 10 characters|PAGE-ABCDEFG|PAGE-ABCDE"}),
            Text(ws, "SELECT Type, Comment, OriginalValue, NewValue FROM ConversionLog WHERE DocNumber = '" & longNumber & "' AND ConversionSection = 'Documents' ORDER BY Type, Comment"))
        ' The original RecDate is shown as MMDD followed by YEAR, so MMDD 1345 gives "13452001". A
        ' made date is shown as MMddyyyy plus time, while the default date uses "1/1/1800 0800
        ' AM".
        Dim others = Text(ws, "SELECT DocNumber, Comment, OriginalValue, NewValue FROM ConversionLog WHERE Type = 'Invalid Entry' AND Comment LIKE 'Invalid%' AND ConversionSection = 'Documents' ORDER BY LogId").Split(";"c)
        Assert.Equal({"2001-16|Invalid Rec Date: Invalid Rec Date using default date|RecDate: 13452001|1/1/1800 0800 AM",
                      "2001-16|Invalid Doc Date: Invalid Doc Date using new value|DocDate: 1998031|",
                      "2001-17|Invalid Rec Date: Invalid Rec Date using new value|RecDate: 00000000|03142001 0800 AM",
                      "2001-18|Invalid Rec Date: Invalid Rec Date using new value|RecDate: 00000000|01011800 0800 AM",
                      "2001-19|Invalid Rec Date: Invalid Rec Date using new value|RecDate: 00000000|03141998 0800 AM",
                      "2001-20|Invalid Rec Date: Invalid Rec Date using new value|RecDate: 00000000|03202001 0800 AM",
                      "2001-20|Invalid Doc Date: Invalid Doc Date using new value|DocDate: |",
                      "2001-21|Invalid Rec Date: Invalid Rec Date using default date|RecDate: 2001|1/1/1800 0800 AM"}, others)
        ' Apart from the section start and end entries, no other document in the Documents section
        ' gets a log entry.
        Assert.Equal(0L, ws.Scalar("SELECT COUNT(*) FROM ConversionLog WHERE ConversionSection = 'Documents' AND Type NOT LIKE '%Section' " &
                                   "AND DocNumber NOT IN ('" & longNumber & "', '2001-16', '2001-17', '2001-18', '2001-19', '2001-20', '2001-21')"))

        ' The party row without a name is left out.
        Assert.Equal("SMITH JOHN|1|1;JONES ANN|2|1", Text(ws, "SELECT PartyName, PartyType, SortOrder FROM Parties WHERE DocID = 1 ORDER BY PartyID"))
        ' Only the first document has party rows.
        Assert.Equal(2L, ws.Scalar("SELECT COUNT(*) FROM Parties"))
    End Sub

    <Fact>
    Public Sub NextDocNumberFollowsPaddedOrderWithinTheDepartment()
        Dim ws As New Workspace
        ' Three numbers share one date and are inserted as 999, 1000, 99. Compared as unpadded
        ' text, "1000" would sort before "999".
        ws.SourceText("InstTable.txt", TextHeader, ",999,0315,2001,,,,,,,,,,,,,,,,1", ",1000,0315,2001,,,,,,,,,,,,,,,,2", ",99,0315,2001,,,,,,,,,,,,,,,,3")
        Workspace.MainWindow.radSrc.Checked = True
        Convert(Workspace.MainWindow.chkDocs)

        ' The connection type is looked up by name in frmMain's assembly and built with Activator,
        ' pointing at the srv folder of this workspace.
        Dim con = Activator.CreateInstance(GetType(frmMain).Assembly.GetType("System.Data.SqlClient.SqlConnection"), "Data Source=" & IO.Path.Combine(ws.Root, "srv") & ";Initial Catalog=County")
        con.Open()
        ' Compared by the 20-character zero-padded form, the order is 99, 999, 1000, so the number
        ' after 99 in department 1 is 999.
        Assert.Equal("999", GlobalMethods.getNextDocNumber(con, "99", "99".PadLeft(20, "0"c), 1))
        ' The call with the extra argument 20 gives the same order, so 1000 follows 999.
        Assert.Equal("1000", GlobalMethods.getNextDocNumber(con, "999", "999".PadLeft(20, "0"c), 20, 1))
        ' The highest number has no successor, which gives an empty string.
        Assert.Equal("", GlobalMethods.getNextDocNumber(con, "1000", "1000".PadLeft(20, "0"c), 1))
        ' Department 2 holds none of these documents, which also gives an empty string.
        Assert.Equal("", GlobalMethods.getNextDocNumber(con, "99", "99".PadLeft(20, "0"c), 2))
        con.Close()
    End Sub
End Class
