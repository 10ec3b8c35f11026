-- Stand-in for the records system's SQL Server database, in SQLite's own SQL.
-- Only the tables and columns that ZenmeLix reads and writes. Make a destination with
--   mkdir -p srv && sqlite3 srv/County.db < stubs/Destination.sql
-- which is server "srv", database "County" for the program.
PRAGMA journal_mode = WAL;

CREATE TABLE Departments (DepartmentID INTEGER PRIMARY KEY AUTOINCREMENT, DepartmentName varchar(50) COLLATE NOCASE);
CREATE TABLE Options (OptionKey varchar(50) COLLATE NOCASE, OptionValue varchar(255));
CREATE TABLE Instruments (InstrumentID INTEGER PRIMARY KEY AUTOINCREMENT, InstrumentCode varchar(20) COLLATE NOCASE, InstrumentName varchar(100) COLLATE NOCASE);
CREATE TABLE Cities (CityID INTEGER PRIMARY KEY AUTOINCREMENT, CityName varchar(50) COLLATE NOCASE);
CREATE TABLE Subdivisions (SubdivisionID INTEGER PRIMARY KEY AUTOINCREMENT, SubdivisionName varchar(100) COLLATE NOCASE,
    SubdivisionCode varchar(50) COLLATE NOCASE, CityID int);
CREATE TABLE Customers (CustomerID INTEGER PRIMARY KEY AUTOINCREMENT, Name varchar(100) COLLATE NOCASE, Address1 varchar(100),
    Address2 varchar(100), City varchar(50), State varchar(20), Zip varchar(10), Phone varchar(20), Fax varchar(20),
    EMail varchar(100), Contact varchar(100), Credit bit, Debit bit, ExternalID varchar(50) COLLATE NOCASE);
CREATE TABLE Documents (DocID INTEGER PRIMARY KEY AUTOINCREMENT, DocNumber varchar(20) COLLATE NOCASE,
    DocNumberPadded varchar(20) COLLATE NOCASE, DepartmentID int, RecordDateTime datetime, DocumentDate datetime,
    ReceivedFrom varchar(100), DateReturned datetime, ReturnTo varchar(100), ReturnAdd1 varchar(100), ReturnAdd2 varchar(100),
    ReturnCity varchar(50), ReturnState varchar(20), ReturnZip varchar(10), Pages int, FilingFee money, Consideration money,
    MortgageAmount money, Notes varchar(1000), eRecorded bit, Paid money, ReceiptID int);
CREATE TABLE DocumentInstruments (DocInstrumentID INTEGER PRIMARY KEY AUTOINCREMENT, DocID int, InstrumentID int,
    Book varchar(30) COLLATE NOCASE, Page varchar(10) COLLATE NOCASE);
CREATE TABLE Receipts (ReceiptID INTEGER PRIMARY KEY AUTOINCREMENT, ReceiptNumber varchar(20) COLLATE NOCASE,
    ReceiptDateTime datetime, CreateDateTime datetime, Amount money);
CREATE TABLE Fees (FeeID INTEGER PRIMARY KEY AUTOINCREMENT, ReceiptID int, DocID int, InstrumentID int, DepartmentID int, Amount money);
CREATE TABLE EventLogs (EventLogID INTEGER PRIMARY KEY AUTOINCREMENT, DocID int, DocNumber varchar(20) COLLATE NOCASE,
    EventTypeID int, UserID int, EventDateTime datetime);
CREATE TABLE Parties (PartyID INTEGER PRIMARY KEY AUTOINCREMENT, DocID int, PartyType int, PartyName varchar(255) COLLATE NOCASE, SortOrder int);
CREATE TABLE Legals (LegalID INTEGER PRIMARY KEY AUTOINCREMENT, DocID int, CityID int, SubdivisionID int, Block varchar(20),
    Lot varchar(20), Township varchar(10), Range varchar(10), Section varchar(10), AbstractNumber int, SurveyName varchar(100),
    Custom1 varchar(100), Custom2 varchar(100), Custom3 varchar(100), Notes varchar(1000), Page int, LegalSort int);
CREATE TABLE RelatedDocuments (RelatedID INTEGER PRIMARY KEY AUTOINCREMENT, DocID int, RelatedDocID int,
    RelatedDocNumber varchar(20) COLLATE NOCASE, RelatedBook varchar(30) COLLATE NOCASE, RelatedPage varchar(10) COLLATE NOCASE);
CREATE TABLE Images (ImageID INTEGER PRIMARY KEY AUTOINCREMENT, DocID int, FileName varchar(255), RelativePath varchar(255), PageNumber int);

INSERT INTO Departments (DepartmentName) VALUES ('RECORDER'), ('MARRIAGE'), ('MARRIAGE APPLICATIONS'), ('UCC'), ('VITALS'),
    ('BIRTH'), ('DEATH'), ('MILITARY DISCHARGE');
