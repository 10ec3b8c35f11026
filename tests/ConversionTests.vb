''' <summary>
''' Whole conversions through frmMain.Convert, as the Convert button runs them.
''' </summary>
Public Class ConversionTests

    ''' <summary>
    ''' A source database in the shape of the program's own OLE mapping (SetOLEVariables), with the
    ''' columns YEAR and RETZIP4 that the mapping keeps from the defaults.
    ''' </summary>
    Public Const OleSource As String =
        "CREATE TABLE [Codes-Docs] (Code text, Description text);" &
        "INSERT INTO [Codes-Docs] VALUES ('WD', 'Warranty deed'), ('MTG', 'Mortgage');" &
        "CREATE TABLE General ([Doc#] text, Key text, Type text, Book text, Page text, RecDate text, YEAR text, SignDate text, Pages int," &
        " LastModDate text, Address1 text, Address2 text, Address3 text, City text, State text, Zip text, RETZIP4 text, ReturnDate text);" &
        "INSERT INTO General VALUES ('1998-100', 'K1', 'WD', '12', '34', '0315', '1998', '19980314', 2, '', '1 MAIN ST', 'SUITE 2', 'SPRINGFIELD, SD', '', '', '57001', '', '19980320')," &
        " ('1998-101', 'K2', 'MTG', '12', '35', '0316', '1998', '19980315', 1, '', '', '', '', '', '', '', '', '');" &
        "CREATE TABLE Parties (Key text, PT text, Name text);" &
        "INSERT INTO Parties VALUES ('K1', '1', 'SMITH JOHN'), ('K1', '1', 'SMITH MARY'), ('K1', '2', 'JONES ANN'), ('K2', '1', 'JONES ANN');" &
        "CREATE TABLE Properties (Key text, Plat text, Block text, GovUnit text, Town text, Range text, Section text, Parcel text);" &
        "INSERT INTO Properties VALUES ('K1', 'P7', '3', '4', '101', '52', '12', '77');" &
        "CREATE TABLE Referrals (Key text, Book text, Page text);" &
        "INSERT INTO Referrals VALUES ('K2', '12', '34');" &
        "CREATE TABLE Customers (Name text, Address1 text, Address2 text, City text, State text, Zip text, Phone text, Fax text, EMail text," &
        " Contact text, CreditCustomer text, DebitCustomer text, CustomerCode text);" &
        "INSERT INTO Customers VALUES ('ACME TITLE', '5 OAK ST', '', 'PIERRE', 'SD', '57501', '555-1000', '', 'a@acme.test', 'ANN', 'Y', 'N', 'C-9')," &
        " ('BANK', '', '', '', '', '', '', '', '', '', 'N', 'yes', '');"

    <Fact>
    Public Sub ConvertsEachSectionOfAnOleSourceAndLogsItsProblems()
        Dim ws As New Workspace
        ws.SourceDatabase(OleSource)
        ' SetOLEVariables sets the mapping of source tables and columns; customersTable is then
        ' set on its own, to the Customers table of OleSource.
        Workspace.MainWindow.SetOLEVariables()
        modMain.customersTable = "Customers"
        ' Six sections are checked; chkSubdiv is left off, so this run converts no subdivisions,
        ' which TextSourceTests covers.
        For Each box In {Workspace.MainWindow.chkInst, Workspace.MainWindow.chkCust, Workspace.MainWindow.chkDocs, Workspace.MainWindow.chkNames, Workspace.MainWindow.chkLegal, Workspace.MainWindow.chkRelated}
            box.Checked = True
        Next

        ' AnsweringMessageBoxes returns the text of each message box the run shows, so this also
        ' asserts that no error box appeared before the closing one.
        Assert.Equal({"Conversion complete!"}, Workspace.AnsweringMessageBoxes(Sub() Workspace.MainWindow.Convert()))

        Assert.Equal(5L, ws.Scalar("SELECT COUNT(*) FROM Instruments"))
        ' Credit and Debit come from 'Y', 'N' and 'yes': ACME TITLE gives True and False, BANK
        ' gives False and True, and BANK's empty City and CustomerCode stay empty strings.
        Assert.Equal("ACME TITLE|PIERRE|True|False|C-9;BANK||False|True|",
                     String.Join(";", ws.Rows("SELECT Name, City, Credit, Debit, ExternalID FROM Customers ORDER BY CustomerID").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray))))
        Dim docs = ws.Rows("SELECT d.DocNumber, d.ReturnAdd1, d.ReturnCity, d.ReturnState, d.ReturnZip, i.InstrumentCode, di.Book, di.Page FROM Documents d " &
                           "JOIN DocumentInstruments di ON di.DocID = d.DocID JOIN Instruments i ON i.InstrumentID = di.InstrumentID ORDER BY d.DocNumber")
        ' Each General row gives one document with one instrument, so the joins yield two rows,
        ' with 1998-100 first.
        Assert.Equal(2, docs.Rows.Count)
        ' General's City and State are empty for 1998-100, yet ReturnCity and ReturnState are
        ' SPRINGFIELD and SD, the two halves of Address3 'SPRINGFIELD, SD'; Book 12 and Page 34
        ' land on DocumentInstruments.
        Assert.Equal({"1998-100", "1 MAIN ST", "SPRINGFIELD", "SD", "57001", "WD", "12", "34"}, docs.Rows(0).ItemArray.Select(Function(v) v.ToString()))
        ' One ConversionKey row for each of the two General rows.
        Assert.Equal(2L, ws.Scalar("SELECT COUNT(*) FROM ConversionKey"))
        ' PT '1' and '2' become PartyType 1 and 2 (grantor, grantee), and SortOrder counts within
        ' a document and type: K1's two grantors get 1 and 2, while JONES ANN is 1 both as K1's
        ' grantee and as K2's grantor.
        Assert.Equal("SMITH JOHN|1|1;SMITH MARY|1|2;JONES ANN|1|1;JONES ANN|2|1",
                     String.Join(";", ws.Rows("SELECT PartyName, PartyType, SortOrder FROM Parties ORDER BY PartyID").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray))))
        ' Only K1 has a Properties row, and the legal found belongs to 1998-100, the document
        ' keyed K1.
        Assert.Equal("1998-100", ws.Scalar("SELECT d.DocNumber FROM Legals l JOIN Documents d ON d.DocID = l.DocID"))
        ' K2's referral to book 12, page 34, which are the book and page of 1998-100, is stored as
        ' the related document's book and page.
        Assert.Equal("12|34", String.Join("|", ws.Rows("SELECT RelatedBook, RelatedPage FROM RelatedDocuments").Rows(0).ItemArray))

        ' The one problem of the run: the second document's return date is empty.
        Assert.Equal("1998-101|Documents|Invalid Entry|Invalid Return Date: Invalid Return Date using new value|ReturnDate: |2",
                     String.Join("|", ws.Rows("SELECT DocNumber, ConversionSection, Type, Comment, OriginalValue, DocID FROM ConversionLog " &
                                              "WHERE Type NOT LIKE 'Start%' AND Type NOT LIKE 'End%'").Rows.Cast(Of DataRow).Single().ItemArray))
    End Sub
End Class

''' <summary>
''' Runs a conversion from text files instead of a database, with only the instrument, subdivision
''' and document sections checked.
''' </summary>
Public Class TextSourceTests
    <Fact>
    Public Sub ConvertsInstrumentsSubdivisionsAndDocumentsFromTextFiles()
        Dim ws As New Workspace
        ws.SourceText("InstTable.txt",
            "CODE,FEENUM,MMDD,YEAR,RECTIME,RECAMPM,BOOK,PAGE,INSTDATE,PAGECNT,PAYMENT,INSTAMOUNT,RETNAME1,RETNAME2,RETNAME3,RETNAME4,RETZIP5,RETZIP4,RETDATE,Id",
            "DEED,2001-15,0315,2001,0930,AM,12,34,20010314,2,1500,0,JOHN SMITH,1 MAIN ST,,SPRINGFIELD SD,57001,,20010320,1",
            "MORT,2001-16,0316,2001,0200,,12,35,20010315,1,,,,,,,,,,2")
        ' Subdivision names join COMPONENT1 and COMPONENT2 with a hyphen: AUROR and P7 become
        ' AUROR-P7.
        ws.SourceText("IndexTable.txt", "COMPONENT1,COMPONENT2,Type,SubType", "AUROR,P7,T,P", "BROOK,P9,T,P")
        Workspace.MainWindow.radSrc.Checked = True
        Workspace.MainWindow.chkInst.Checked = True
        Workspace.MainWindow.chkSubdiv.Checked = True
        Workspace.MainWindow.chkDocs.Checked = True

        Workspace.AnsweringMessageBoxes(Sub() Workspace.MainWindow.Convert())

        ' The same five instruments as from OleSource, though this source has the codes DEED and
        ' MORT rather than WD and MTG.
        Assert.Equal(5L, ws.Scalar("SELECT COUNT(*) FROM Instruments"))
        Assert.Equal("AUROR-P7;BROOK-P9", String.Join(";", ws.Rows("SELECT SubdivisionName FROM Subdivisions ORDER BY SubdivisionName").Rows.Cast(Of DataRow).Select(Function(r) r(0))))
        ' RecordDateTime joins MMDD, YEAR and RECTIME: 0315, 2001 and 0930 AM give 2001-03-15
        ' 09:30, while 0200 with an empty RECAMPM gives 14:00. Paid is PAYMENT over 100, so 1500
        ' gives 15, and an empty PAYMENT gives 0.
        Assert.Equal("2001-15|2001-03-15 09:30:00|15|DEED;2001-16|2001-03-16 14:00:00|0|MORT",
                     String.Join(";", ws.Rows("SELECT d.DocNumber, d.RecordDateTime, d.Paid, i.InstrumentCode FROM Documents d JOIN DocumentInstruments di ON di.DocID = d.DocID " &
                                              "JOIN Instruments i ON i.InstrumentID = di.InstrumentID ORDER BY d.DocID").Rows.Cast(Of DataRow).
                                              Select(Function(r) String.Format("{0}|{1:yyyy-MM-dd HH:mm:ss}|{2:0.##}|{3}", r.ItemArray))))
    End Sub
End Class
