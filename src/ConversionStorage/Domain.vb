' Plain data records, one per destination table, with no behaviour of their own. DataController
' writes each property to the column of the same name, and ReadRecord fills Document and
' DocumentInstrument back by that name. Renaming a property therefore means renaming its column or
' its pair too. Nullable properties are sent as NULL when unset, while other value types always
' send a number, date or flag.
Namespace Global.ConversionStorage.Domain

    ''' <summary>
    ''' One row of the destination's ConversionLog table. DataController stamps EventTime when it
    ''' stores the entry.
    ''' </summary>
    Public Class ConversionLog
        ''' <summary>
        ''' 0 when CreateLogEntry is given no template.
        ''' </summary>
        Public Property DocID As Integer
        ''' <summary>
        ''' CreateLogEntry turns Nothing here and in ConversionSection into empty text.
        ''' </summary>
        Public Property DocNumber As String
        Public Property ConversionSection As String
        ''' <summary>
        ''' Holds an EventType name with spaces for underscores, such as Invalid Date, or the free
        ''' text that logErrorMessages is given.
        ''' </summary>
        Public Property Type As String
        Public Property Comment As String
        ''' <summary>
        ''' Only the exception's message is kept, or empty text when there was none, and
        ''' InnerException works the same way.
        ''' </summary>
        Public Property Exception As String
        Public Property InnerException As String
        Public Property OriginalValue As String
        Public Property NewValue As String
    End Class

    ''' <summary>
    ''' Links a source document key (DocumentID) to the DocID it was converted to.
    ''' </summary>
    Public Class ConversionKey
        Public Property DocID As Integer
        Public Property DocumentID As String
        Public Property Department As String
        Public Property AttachmentID As String
    End Class

    Public Class Instrument
        Public Property InstrumentCode As String
        Public Property InstrumentName As String
    End Class

    Public Class City
        Public Property CityName As String
    End Class

    Public Class Subdivision
        Public Property SubdivisionName As String
        Public Property SubdivisionCode As String
        Public Property CityID As Integer
    End Class

    Public Class Customer
        Public Property Name As String
        Public Property Address1 As String
        Public Property Address2 As String
        Public Property City As String
        Public Property State As String
        Public Property Zip As String
        Public Property Phone As String
        Public Property Fax As String
        Public Property EMail As String
        Public Property Contact As String
        ''' <summary>
        ''' Set by IsYes in CustomersValidator, so False also covers empty and unrecognised source
        ''' text.
        ''' </summary>
        Public Property Credit As Boolean
        Public Property Debit As Boolean
        Public Property ExternalID As String
    End Class

    ''' <summary>
    ''' A recorded document. Values that the source may not carry are nullable, so that an update
    ''' can tell a value that was converted from one that was left out.
    ''' </summary>
    Public Class Document
        ''' <summary>
        ''' Not written by StoreDocument. GetDocument fills it, and UpdateDocument uses it as the
        ''' row's key.
        ''' </summary>
        Public Property DocID As Integer
        Public Property DocNumber As String
        Public Property DepartmentID As Integer
        ''' <summary>
        ''' Validate fills in the default date when the source has none, so this never stays unset
        ''' after Validate.
        ''' </summary>
        Public Property RecordDateTime As DateTime
        Public Property DocumentDate As Date?
        Public Property ReceivedFrom As String
        Public Property DateReturned As Date?
        Public Property ReturnTo As String
        Public Property ReturnAdd1 As String
        Public Property ReturnAdd2 As String
        Public Property ReturnCity As String
        Public Property ReturnState As String
        Public Property ReturnZip As String
        Public Property Pages As Integer?
        ''' <summary>
        ''' setFilingFee turns 0 into Nothing, so a zero fee is stored as NULL, and Consideration is
        ''' handled the same way.
        ''' </summary>
        Public Property FilingFee As Decimal?
        Public Property Consideration As Decimal?
        Public Property MortgageAmount As Decimal?
        Public Property Notes As String
        Public Property eRecorded As Boolean?
        ''' <summary>
        ''' Validate copies FilingFee here, or 0 when it is unset, so a fee of 25.00 gives Paid
        ''' 25.00 and no fee gives 0.
        ''' </summary>
        Public Property Paid As Decimal
        Public Property ReceiptID As Integer
    End Class

    Public Class DocumentInstrument
        Public Property DocInstrumentID As Integer
        Public Property DocID As Integer
        ''' <summary>
        ''' Written to and read from the InstrumentID column, and 0 when setInstrumentCode found no
        ''' match.
        ''' </summary>
        Public Property InstrumentId As Integer
        Public Property Book As String
        Public Property Page As String
    End Class

    Public Class Receipt
        Public Property ReceiptNumber As String
        Public Property ReceiptDateTime As DateTime
        Public Property CreateDateTime As DateTime
        Public Property Amount As Decimal
    End Class

    Public Class Party
        Public Property DocID As Integer
        Public Property PartyType As Integer
        Public Property PartyName As String
        Public Property SortOrder As Integer
    End Class

    Public Class Legal
        Public Property DocID As Integer
        Public Property CityID As Integer
        Public Property SubdivisionID As Integer
        Public Property Block As String
        Public Property Lot As String
        Public Property Township As String
        Public Property Range As String
        Public Property Section As String
        ''' <summary>
        ''' Nullable like Page below, so an absent value is stored as NULL and not as the 0 that
        ''' CityID or SubdivisionID sends when unset.
        ''' </summary>
        Public Property AbstractNumber As Integer?
        Public Property SurveyName As String
        Public Property Custom1 As String
        Public Property Custom2 As String
        Public Property Custom3 As String
        Public Property Notes As String
        Public Property Page As Integer?
        Public Property LegalSort As Integer
    End Class

    Public Class RelatedDocument
        Public Property DocID As Integer
        Public Property RelatedDocID As Integer
        Public Property RelatedDocNumber As String
        Public Property RelatedBook As String
        Public Property RelatedPage As String
    End Class

    Public Class Image
        Public Property DocID As Integer
        Public Property FileName As String
        Public Property RelativePath As String
        ''' <summary>
        ''' An Integer, so an image with no page number is stored as page 0.
        ''' </summary>
        Public Property PageNumber As Integer
    End Class

End Namespace
