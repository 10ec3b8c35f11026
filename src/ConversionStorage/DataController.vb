' Writes the converted records to the destination SQL Server database and reads a few of them
' back. Each store and update method turns a record into column name, value pairs and hands them
' to Insert or Update. Those methods build the statement and pass it to Query. GetDocument and
' GetDocInstrument run a select and map its first row with ReadRecord. Every method depends on
' mConnectionString, so CreateConnectionString must run first, and nothing is batched or run in a
' transaction.
Namespace Global.ConversionStorage

    ''' <summary>
    ''' Stores the converted records in the destination database named by CreateConnectionString.
    ''' Each call opens its own connection, writes or reads through parameters and closes it again;
    ''' a failure throws, for the caller's catch to log.
    ''' </summary>
    Public Class DataController

        ''' <summary>
        ''' Stays empty until CreateConnectionString runs, and until then Query fails when it opens
        ''' the connection.
        ''' </summary>
        Private Shared mConnectionString As String = String.Empty

        ''' <summary>
        ''' Names the destination server and database, in the same Integrated Security form as
        ''' frmMain's connection strings.
        ''' </summary>
        Public Shared Sub CreateConnectionString(ByVal server As String, ByVal database As String)
            ' Replaced on each call, so the last server and database given decide where every
            ' later read and write goes.
            mConnectionString = "Data Source=" & server & ";Initial Catalog=" & database & ";Integrated Security=SSPI;"
        End Sub

        ''' <summary>
        ''' Runs sql with the parameters given as name, value pairs (Nothing is sent as NULL) and
        ''' returns its rows.
        ''' </summary>
        Private Shared Function Query(ByVal sql As String, ByVal ParamArray pairs() As Object) As DataTable
            Dim con As New SqlClient.SqlConnection(mConnectionString)
            Dim cmd As New SqlClient.SqlCommand(sql, con)
            ' pairs alternate a parameter name and its value, so i steps over the names. For
            ' {"key", "conversion_data_enabled"} only i = 0 runs and adds @key. With an odd count
            ' the last name has no value and is skipped.
            For i As Integer = 0 To pairs.Length - 2 Step 2
                ' A Nullable with no value arrives boxed as Nothing, so an unset Date? or Decimal?
                ' is sent as NULL rather than as its default.
                cmd.Parameters.AddWithValue("@" & pairs(i), If(pairs(i + 1), DBNull.Value))
            Next
            ' Created before the Try so that INSERT and UPDATE statements, which Fill runs all the
            ' same, return an empty table.
            Dim table As New DataTable
            Try
                con.Open()
                Dim adapter As New SqlClient.SqlDataAdapter(cmd)
                adapter.Fill(table)
            Finally
                ' Runs on failure too, so the connection is closed before the exception reaches
                ' the caller.
                cmd.Dispose()
                con.Close()
            End Try
            Return table
        End Function

        ''' <summary>
        ''' Inserts one row into table from column name, value pairs.
        ''' </summary>
        Private Shared Sub Insert(ByVal table As String, ByVal ParamArray pairs() As Object)
            Dim names As New List(Of String)
            ' Column names sit at the even positions and also serve as parameter names, because
            ' Query puts @ in front of each. Insert("Cities", "CityName", x) gives INSERT INTO
            ' Cities (CityName) VALUES (@CityName).
            For i As Integer = 0 To pairs.Length - 2 Step 2
                names.Add(pairs(i))
            Next
            ' pairs is an Object array, so it is passed on as the ParamArray itself and not
            ' wrapped as one element. StoreDocument relies on the same rule with DocumentColumns'
            ' array.
            Query("INSERT INTO " & table & " (" & String.Join(", ", names) & ") VALUES (@" & String.Join(", @", names) & ")", pairs)
        End Sub

        ''' <summary>
        ''' Sets the columns of column name, value pairs on the row whose keyColumn is keyValue.
        ''' </summary>
        Private Shared Sub Update(ByVal table As String, ByVal keyColumn As String, ByVal keyValue As Object, ByVal ParamArray pairs() As Object)
            Dim assignments As New List(Of String)
            For i As Integer = 0 To pairs.Length - 2 Step 2
                assignments.Add(pairs(i) & " = @" & pairs(i))
            Next
            ' The key is appended as one more pair with its own @keyColumn parameter, so keyColumn
            ' must not also appear among pairs. Otherwise that parameter name would be added
            ' twice. Every listed column is written, so a Nothing value sets its column to NULL.
            Query("UPDATE " & table & " SET " & String.Join(", ", assignments) & " WHERE " & keyColumn & " = @" & keyColumn, pairs.Concat({keyColumn, keyValue}).ToArray())
        End Sub

        ''' <summary>
        ''' The first row of rows as a T, each property read from the column of its name; Nothing
        ''' when there is no row.
        ''' </summary>
        Private Shared Function ReadRecord(Of T As New)(ByVal rows As DataTable) As T
            If rows.Rows.Count = 0 Then Return Nothing
            Dim record As New T
            For Each prop As Reflection.PropertyInfo In GetType(T).GetProperties()
                ' Every public property of T needs a column of its name in the result, or this
                ' read throws. DataTable falls back to a case-insensitive match, so InstrumentId
                ' reads the InstrumentID column.
                Dim value As Object = rows.Rows(0)(prop.Name)
                ' A NULL column leaves the property at its default. Convert.ChangeType can't
                ' produce a Nullable, so an Integer? gets an Integer that is then boxed into it.
                ' GetUnderlyingType gives Nothing for other types, and the property's own type is
                ' used instead.
                If Not IsDBNull(value) Then prop.SetValue(record, Convert.ChangeType(value, If(Nullable.GetUnderlyingType(prop.PropertyType), prop.PropertyType)))
            Next
            Return record
        End Function

        Public Class ConversionLogProvider
            ''' <summary>
            ''' Writes one entry, stamped with its EventTime, while the Options row
            ''' conversion_data_enabled says yes.
            ''' </summary>
            Public Shared Sub StoreConversionLog(ByVal log As Domain.ConversionLog)
                ' The option is read again for every entry on a new connection, so a change takes
                ' effect between entries of one StoreConversionLogs call.
                Dim enabled As DataTable = Query("SELECT OptionValue FROM Options WHERE OptionKey = @key", "key", "conversion_data_enabled")
                ' A missing row, or a NULL value that & "" turns into empty text, counts as
                ' disabled, and the entry is dropped without an error. The match ignores case, so
                ' Yes and YES also enable logging.
                If enabled.Rows.Count = 0 OrElse Not String.Equals(enabled.Rows(0)(0) & "", "yes", StringComparison.OrdinalIgnoreCase) Then Exit Sub

                ' EventTime is this machine's local time when the entry is stored, not when it was
                ' created.
                Insert("ConversionLog", "DocID", log.DocID, "DocNumber", log.DocNumber, "ConversionSection", log.ConversionSection,
                       "Type", log.Type, "EventTime", Now, "Comment", log.Comment, "OriginalValue", log.OriginalValue,
                       "NewValue", log.NewValue, "Exception", log.Exception, "InnerException", log.InnerException)
            End Sub

            Public Shared Sub StoreConversionLogs(ByVal logs As List(Of Domain.ConversionLog))
                ' Entries are stored in list order with no transaction. If one insert throws, the
                ' earlier entries stay stored and the rest are never written.
                For Each log As Domain.ConversionLog In logs
                    StoreConversionLog(log)
                Next
            End Sub
        End Class

        Public Class ConversionKeyProvider
            Public Shared Sub StoreConversionKey(ByVal key As Domain.ConversionKey)
                Insert("ConversionKey", "DocID", key.DocID, "DocumentID", key.DocumentID, "Department", key.Department, "AttachmentID", key.AttachmentID)
            End Sub
        End Class

        Public Class Instruments
            Public Shared Sub StoreInstrument(ByVal instrument As Domain.Instrument)
                Insert("Instruments", "InstrumentCode", instrument.InstrumentCode, "InstrumentName", instrument.InstrumentName)
            End Sub
        End Class

        Public Class Cities
            Public Shared Sub StoreCity(ByVal city As Domain.City)
                Insert("Cities", "CityName", city.CityName)
            End Sub
        End Class

        Public Class Subdivisions
            Public Shared Sub StoreSubdivision(ByVal subdivision As Domain.Subdivision)
                Insert("Subdivisions", "SubdivisionName", subdivision.SubdivisionName, "SubdivisionCode", subdivision.SubdivisionCode, "CityID", subdivision.CityID)
            End Sub
        End Class

        Public Class Customers
            Public Shared Sub StoreCustomer(ByVal customer As Domain.Customer)
                Insert("Customers", "Name", customer.Name, "Address1", customer.Address1, "Address2", customer.Address2,
                       "City", customer.City, "State", customer.State, "Zip", customer.Zip, "Phone", customer.Phone,
                       "Fax", customer.Fax, "EMail", customer.EMail, "Contact", customer.Contact, "Credit", customer.Credit,
                       "Debit", customer.Debit, "ExternalID", customer.ExternalID)
            End Sub
        End Class

        Public Class Documents
            ''' <summary>
            ''' Stores a new document.
            ''' </summary>
            Public Shared Sub StoreDocument(ByVal document As Domain.Document)
                ' DocID is not written here. GetDocument can read the stored row back, DocID
                ' included, by its number and department.
                Insert("Documents", DocumentColumns(document))
            End Sub

            ''' <summary>
            ''' The newest document with that number in that department, or Nothing.
            ''' </summary>
            Public Shared Function GetDocument(ByVal docNumber As String, ByVal departmentID As Integer) As Domain.Document
                ' When several rows share the number within the department, the row with the
                ' highest DocID is returned.
                Dim rows As DataTable = Query("SELECT TOP 1 * FROM Documents WHERE DocNumber = @number AND DepartmentID = @department ORDER BY DocID DESC",
                                              "number", docNumber, "department", departmentID)
                Return ReadRecord(Of Domain.Document)(rows)
            End Function

            ''' <summary>
            ''' The document's columns as name, value pairs. DocNumberPadded is the number padded with
            ''' zeros to 20 characters, so that text order follows numeric order.
            ''' </summary>
            Private Shared Function DocumentColumns(ByVal document As Domain.Document) As Object()
                ' For DocNumber "123", DocNumberPadded is "00000000000000000123". PadLeft never
                ' shortens, so a longer number is kept whole. A Nothing number gives NULL in
                ' DocNumber but twenty zeros in DocNumberPadded. DocID is left out because
                ' UpdateDocument passes it as the key.
                Return {"DocNumber", document.DocNumber, "DocNumberPadded", (document.DocNumber & "").PadLeft(20, "0"c), "DepartmentID", document.DepartmentID,
                        "RecordDateTime", document.RecordDateTime, "DocumentDate", document.DocumentDate, "ReceivedFrom", document.ReceivedFrom,
                        "DateReturned", document.DateReturned, "ReturnTo", document.ReturnTo, "ReturnAdd1", document.ReturnAdd1,
                        "ReturnAdd2", document.ReturnAdd2, "ReturnCity", document.ReturnCity, "ReturnState", document.ReturnState,
                        "ReturnZip", document.ReturnZip, "Pages", document.Pages, "FilingFee", document.FilingFee,
                        "Consideration", document.Consideration, "MortgageAmount", document.MortgageAmount, "Notes", document.Notes,
                        "eRecorded", document.eRecorded, "Paid", document.Paid, "ReceiptID", document.ReceiptID}
            End Function

            ''' <summary>
            ''' Writes every value of the document back to its row, found by DocID.
            ''' </summary>
            Public Shared Sub UpdateDocument(ByVal document As Domain.Document)
                ' A DocID that matches no row changes nothing and raises no error.
                Update("Documents", "DocID", document.DocID, DocumentColumns(document))
            End Sub
        End Class

        Public Class DocumentInstruments
            Public Shared Sub StoreDocumentInstrument(ByVal docInstrument As Domain.DocumentInstrument)
                Insert("DocumentInstruments", "DocID", docInstrument.DocID, "InstrumentID", docInstrument.InstrumentId, "Book", docInstrument.Book, "Page", docInstrument.Page)
            End Sub

            ''' <summary>
            ''' The DocumentInstruments row with that DocInstrumentID, or Nothing.
            ''' </summary>
            Public Shared Function GetDocInstrument(ByVal docInstrumentID As Integer) As Domain.DocumentInstrument
                Dim rows As DataTable = Query("SELECT * FROM DocumentInstruments WHERE DocInstrumentID = @id", "id", docInstrumentID)
                Return ReadRecord(Of Domain.DocumentInstrument)(rows)
            End Function

            Public Shared Sub UpdateDocumentInstrument(ByVal docInstrument As Domain.DocumentInstrument)
                Update("DocumentInstruments", "DocInstrumentID", docInstrument.DocInstrumentID, "DocID", docInstrument.DocID, "InstrumentID", docInstrument.InstrumentId,
                       "Book", docInstrument.Book, "Page", docInstrument.Page)
            End Sub
        End Class

        Public Class Receipt
            Public Shared Sub StoreReceipt(ByVal receipt As Domain.Receipt)
                Insert("Receipts", "ReceiptNumber", receipt.ReceiptNumber, "ReceiptDateTime", receipt.ReceiptDateTime, "CreateDateTime", receipt.CreateDateTime, "Amount", receipt.Amount)
            End Sub
        End Class

        Public Class Parties
            Public Shared Sub StoreParty(ByVal party As Domain.Party)
                Insert("Parties", "DocID", party.DocID, "PartyType", party.PartyType, "PartyName", party.PartyName, "SortOrder", party.SortOrder)
            End Sub
        End Class

        Public Class Legals
            Public Shared Sub StoreLegal(ByVal legal As Domain.Legal)
                ' AbstractNumber and Page are nullable and may be sent as NULL. CityID,
                ' SubdivisionID and LegalSort always send a number, which is 0 when unset.
                Insert("Legals", "DocID", legal.DocID, "CityID", legal.CityID, "SubdivisionID", legal.SubdivisionID, "Block", legal.Block,
                       "Lot", legal.Lot, "Township", legal.Township, "Range", legal.Range, "Section", legal.Section,
                       "AbstractNumber", legal.AbstractNumber, "SurveyName", legal.SurveyName, "Custom1", legal.Custom1,
                       "Custom2", legal.Custom2, "Custom3", legal.Custom3, "Notes", legal.Notes, "Page", legal.Page, "LegalSort", legal.LegalSort)
            End Sub
        End Class

        Public Class RelatedDocs
            Public Shared Sub StoreRelatedDoc(ByVal related As Domain.RelatedDocument)
                Insert("RelatedDocuments", "DocID", related.DocID, "RelatedDocID", related.RelatedDocID, "RelatedDocNumber", related.RelatedDocNumber,
                       "RelatedBook", related.RelatedBook, "RelatedPage", related.RelatedPage)
            End Sub
        End Class

        Public Class Images
            Public Shared Sub StoreImage(ByVal image As Domain.Image)
                ' Each call stores the file name and relative path of one page image for the
                ' document DocID.
                Insert("Images", "DocID", image.DocID, "FileName", image.FileName, "RelativePath", image.RelativePath, "PageNumber", image.PageNumber)
            End Sub
        End Class

    End Class

End Namespace
