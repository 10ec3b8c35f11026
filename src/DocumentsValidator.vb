Imports ConversionStorage

''' <summary>
''' Turns one source document row into a Domain.Document and its Domain.DocumentInstrument. String
''' setters clean the value and cut it to its Documents or DocumentInstruments column's length,
''' logging each change to the caller's list with the row's log template.
''' </summary>
Public Class DocumentsValidator

    Private mDoc As New Domain.Document
    Private mRecordDateTime As DateTime?
    Private mDefaultDate As Date
    Private mRecordDateLog As Domain.ConversionLog
    Private mInstrumentId As Integer
    Private mBook As String
    Private mPage As String

    ''' <summary>Sets the department.</summary>
    Public Sub setDepartmentID(ByVal departmentID As Integer)
        mDoc.DepartmentID = departmentID
    End Sub

    ''' <summary>
    ''' Sets the document number; Validate cuts it to 20 characters.
    ''' </summary>
    Public Sub setDocNumber(ByVal docNumber As String)
        mDoc.DocNumber = docNumber
    End Sub

    ''' <summary>
    ''' Keeps the recording date and time, and the date that Validate uses when it is missing.
    ''' </summary>
    Public Sub setRecordingDateTime(ByVal recordDateTime As DateTime?, ByVal defaultDate As Date, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mRecordDateTime = recordDateTime
        mDefaultDate = defaultDate
        mRecordDateLog = log
    End Sub

    ''' <summary>Sets the document date.</summary>
    Public Sub setDocumentDate(ByVal documentDate As Date?, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mDoc.DocumentDate = documentDate
    End Sub

    ''' <summary>Sets the date the document was returned.</summary>
    Public Sub setDateReturned(ByVal dateReturned As Date?, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mDoc.DateReturned = dateReturned
    End Sub

    ''' <summary>Sets ReceivedFrom (100).</summary>
    Public Sub setReceivedFrom(ByVal value As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mDoc.ReceivedFrom = GlobalMethods.CheckStringForLengthError(value, "ReceivedFrom", 100, logs, log)
    End Sub

    ''' <summary>Sets ReturnTo (100).</summary>
    Public Sub setReturnTo(ByVal value As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mDoc.ReturnTo = GlobalMethods.CheckStringForLengthError(value, "ReturnTo", 100, logs, log)
    End Sub

    ''' <summary>Sets ReturnAdd1 (100).</summary>
    Public Sub setReturnAdd1(ByVal value As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mDoc.ReturnAdd1 = GlobalMethods.CheckStringForLengthError(value, "ReturnAdd1", 100, logs, log)
    End Sub

    ''' <summary>Sets ReturnAdd2 (100).</summary>
    Public Sub setReturnAdd2(ByVal value As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mDoc.ReturnAdd2 = GlobalMethods.CheckStringForLengthError(value, "ReturnAdd2", 100, logs, log)
    End Sub

    ''' <summary>Sets ReturnCity (50).</summary>
    Public Sub setReturnCity(ByVal value As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mDoc.ReturnCity = GlobalMethods.CheckStringForLengthError(value, "ReturnCity", 50, logs, log)
    End Sub

    ''' <summary>Sets ReturnState (20).</summary>
    Public Sub setReturnState(ByVal value As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mDoc.ReturnState = GlobalMethods.CheckStringForLengthError(value, "ReturnState", 20, logs, log)
    End Sub

    ''' <summary>Sets ReturnZip (10).</summary>
    Public Sub setReturnZip(ByVal value As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mDoc.ReturnZip = GlobalMethods.CheckStringForLengthError(value, "ReturnZip", 10, logs, log)
    End Sub

    ''' <summary>Sets Notes (1000).</summary>
    Public Sub setNotes(ByVal value As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mDoc.Notes = GlobalMethods.CheckStringForLengthError(value, "Notes", 1000, logs, log)
    End Sub

    ''' <summary>Sets the page count.</summary>
    Public Sub setPages(ByVal pages As Integer?, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mDoc.Pages = pages
    End Sub

    ''' <summary>
    ''' Sets the filing fee; zero means no fee and leaves it unset.
    ''' </summary>
    Public Sub setFilingFee(ByVal fee As Decimal, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mDoc.FilingFee = If(fee = 0, New Decimal?, fee)
    End Sub

    ''' <summary>
    ''' Sets the consideration; zero means none and leaves it unset.
    ''' </summary>
    Public Sub setConsideration(ByVal consideration As Decimal, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mDoc.Consideration = If(consideration = 0, New Decimal?, consideration)
    End Sub

    ''' <summary>Sets the mortgage amount.</summary>
    Public Sub setMortgageAmount(ByVal amount As Decimal?, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mDoc.MortgageAmount = amount
    End Sub

    ''' <summary>Sets whether the document was recorded electronically.</summary>
    Public Sub seteRecorded(ByVal eRecorded As Boolean?, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mDoc.eRecorded = eRecorded
    End Sub

    ''' <summary>
    ''' Looks the code up among the destination's Instruments on the open connection con. An empty
    ''' or unknown code leaves the instrument 0 and adds one Invalid Entry entry with the code as
    ''' its original value.
    ''' </summary>
    Public Sub setInstrumentCode(ByVal con As SqlClient.SqlConnection, ByVal code As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mInstrumentId = 0
        If Not String.IsNullOrEmpty(code) Then
            Dim cmd As New SqlClient.SqlCommand
            cmd.Connection = con
            cmd.CommandText = "SELECT InstrumentID FROM Instruments WHERE InstrumentCode = @code"
            cmd.Parameters.AddWithValue("@code", code)
            ' ExecuteScalar gives Nothing when no row matches; Val of the text turns that into 0.
            mInstrumentId = CInt(Val(cmd.ExecuteScalar & ""))
            cmd.Dispose()
        End If

        If mInstrumentId = 0 Then
            logs.Add(ConversionLogWriter.CreateLogEntry(log, "Unknown instrument code, no instrument linked", Nothing, String.Empty, code, GlobalMethods.EventType.Invalid_Entry))
        End If
    End Sub

    ''' <summary>Sets the book (30).</summary>
    Public Sub setBook(ByVal value As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mBook = GlobalMethods.CheckStringForLengthError(value, "Book", 30, logs, log)
    End Sub

    ''' <summary>Sets the page (10).</summary>
    Public Sub setPage(ByVal value As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        mPage = GlobalMethods.CheckStringForLengthError(value, "Page", 10, logs, log)
    End Sub

    ''' <summary>
    ''' Returns the document. The number is cleaned and cut to 20 characters; a missing recording
    ''' date becomes the default date with one Invalid Date entry; Paid is the filing fee, or 0.
    ''' Entries go to logs with the template given to setRecordingDateTime.
    ''' </summary>
    Public Function Validate(ByVal logs As List(Of Domain.ConversionLog)) As Domain.Document
        If Not String.IsNullOrEmpty(mDoc.DocNumber) Then
            mDoc.DocNumber = GlobalMethods.CheckStringForLengthError(mDoc.DocNumber, "DocNumber", 20, logs, mRecordDateLog)
        End If

        If mRecordDateTime.HasValue Then
            mDoc.RecordDateTime = mRecordDateTime.Value
        Else
            mDoc.RecordDateTime = mDefaultDate
            logs.Add(ConversionLogWriter.CreateLogEntry(mRecordDateLog, "Missing Rec Date, using default date", Nothing, mDefaultDate.ToString(), String.Empty, GlobalMethods.EventType.Invalid_Date))
        End If

        mDoc.Paid = If(mDoc.FilingFee, 0D)
        Return mDoc
    End Function

    ''' <summary>
    ''' Returns the document's instrument, book and page for the stored document docID.
    ''' </summary>
    Public Function ValidateDocInstrument(ByVal docID As Integer) As Domain.DocumentInstrument
        Return New Domain.DocumentInstrument With {.DocID = docID, .InstrumentId = mInstrumentId, .Book = mBook, .Page = mPage}
    End Function


End Class
