Imports System.Globalization

Partial Public Module GlobalMethods

    ''' <summary>
    ''' The kinds of ConversionLog entries. Most are written with their underscores turned into
    ''' spaces, so Invalid_Date is logged as "Invalid Date".
    ''' </summary>
    Public Enum EventType
        Start_Conversion
        End_Conversion
        Start_Section
        End_Section
        Exception
        Invalid_Entry
        Invalid_Date
        Invalid_Integer
        Invalid_Decimal
        Invalid_Boolean
        Invalid_Character
        Truncation
        No_Image
    End Enum

    ''' <summary>
    ''' The parts of a conversion, as written into ConversionLog.ConversionSection.
    ''' </summary>
    Public Enum ConversionSections
        Conversion
        Instruments
        Lookups
        Customers
        Documents
        Parties
        Legals
        Related
        Images
    End Enum

    ''' <summary>
    ''' What ConvertImages does with a source image file: move it, copy it unless the destination
    ''' file exists, or copy it over the destination file.
    ''' </summary>
    Public Enum CopyOrMoveImage
        Move
        CopySkip
        CopyOverwrite
    End Enum

    Public mWarning As Boolean = False
    Public SharedConnection As SqlClient.SqlConnection

    ''' <summary>
    ''' A command for sql on con with the parameters given as name, value pairs (Nothing is sent as NULL).
    ''' </summary>
    Private Function DestCommand(ByVal con As SqlClient.SqlConnection, ByVal sql As String, ByVal ParamArray pairs() As Object) As SqlClient.SqlCommand
        Dim cmd As New SqlClient.SqlCommand(sql, con)
        For i As Integer = 0 To pairs.Length - 2 Step 2
            cmd.Parameters.AddWithValue(pairs(i), If(pairs(i + 1), DBNull.Value))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Runs DestCommand and returns the first column of the first row, Nothing when there is no row.
    ''' </summary>
    Private Function DestValue(ByVal con As SqlClient.SqlConnection, ByVal sql As String, ByVal ParamArray pairs() As Object) As Object
        Dim cmd As SqlClient.SqlCommand = DestCommand(con, sql, pairs)
        DestValue = cmd.ExecuteScalar
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' DestValue as a whole number, 0 when there is no row or the value is NULL.
    ''' </summary>
    Private Function DestNumber(ByVal con As SqlClient.SqlConnection, ByVal sql As String, ByVal ParamArray pairs() As Object) As Integer
        Return CInt(Val(DestValue(con, sql, pairs) & ""))
    End Function

    Public Function HasConversionTable(ByVal con As SqlClient.SqlConnection, ByVal tableName As String) As Boolean
        Return DestNumber(con, "SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = @name", "@name", tableName) > 0
    End Function

    ''' <summary>
    ''' Writes the Options row for key, adding it when it is missing.
    ''' </summary>
    Public Sub SetOption(ByVal key As String, ByVal value As String, ByVal con As SqlClient.SqlConnection, ByVal transaction As SqlClient.SqlTransaction)
        Dim cmd As New SqlClient.SqlCommand("SELECT COUNT(*) FROM Options WHERE OptionKey = @key", con)
        cmd.Transaction = transaction
        cmd.Parameters.AddWithValue("@key", key)
        cmd.Parameters.AddWithValue("@value", value)
        If CInt(cmd.ExecuteScalar) = 0 Then
            cmd.CommandText = "INSERT INTO Options (OptionKey, OptionValue) VALUES (@key, @value)"
        Else
            cmd.CommandText = "UPDATE Options SET OptionValue = @value WHERE OptionKey = @key"
        End If
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub

    ''' <summary>
    ''' Turns a typed date such as 031598, 03151998, 3/15/98 or 3-15-1998 into 03/15/1998; text that
    ''' is no date comes back as it was typed.
    ''' </summary>
    Public Function AutoFormatDate(ByVal text As String) As String
        Dim typed As Date
        If Date.TryParseExact(Trim(text), {"MMddyy", "MMddyyyy", "M/d/yy", "M/d/yyyy", "M-d-yy", "M-d-yyyy"}, CultureInfo.InvariantCulture, DateTimeStyles.None, typed) Then
            Return typed.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
        End If
        Return text
    End Function

    ''' <summary>
    ''' The DocID that ConversionKey links to the source key linkKey, the newest when several do.
    ''' </summary>
    Public Function GetKeyId(ByVal con As SqlClient.SqlConnection, ByVal linkKey As String) As Integer
        Return DestNumber(con, "SELECT TOP 1 DocID FROM ConversionKey WHERE DocumentID = @key ORDER BY DocID DESC", "@key", linkKey)
    End Function

    Public Function GetDepartmentID(ByVal con As SqlClient.SqlConnection, ByVal departmentName As String) As Integer
        Return DestNumber(con, "SELECT DepartmentID FROM Departments WHERE DepartmentName = @name", "@name", departmentName)
    End Function

    Public Function GetDeptName(ByVal con As SqlClient.SqlConnection, ByVal departmentID As Integer) As String
        Return DestValue(con, "SELECT DepartmentName FROM Departments WHERE DepartmentID = @id", "@id", departmentID)
    End Function

    ''' <summary>
    ''' The newest document with that number in that department, 0 when there is none.
    ''' </summary>
    Public Function GetDocID(ByVal con As SqlClient.SqlConnection, ByVal docNumber As String, ByVal departmentID As Integer) As Integer
        Return DestNumber(con, "SELECT TOP 1 DocID FROM Documents WHERE DocNumber = @number AND DepartmentID = @department ORDER BY DocID DESC",
                          "@number", docNumber, "@department", departmentID)
    End Function

    ''' <summary>
    ''' The DocInstrumentID of the document's DocumentInstruments row.
    ''' </summary>
    Public Function GetDocInstrumentID(ByVal con As SqlClient.SqlConnection, ByVal docID As Integer) As Integer
        Return DestNumber(con, "SELECT TOP 1 DocInstrumentID FROM DocumentInstruments WHERE DocID = @doc ORDER BY DocInstrumentID", "@doc", docID)
    End Function

    Public Function GetRecordDate(ByVal con As SqlClient.SqlConnection, ByVal docID As Integer) As DateTime
        Dim value As Object = DestValue(con, "SELECT RecordDateTime FROM Documents WHERE DocID = @doc", "@doc", docID)
        If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
        Return CDate(value)
    End Function

    ''' <summary>
    ''' How many Images rows the document has.
    ''' </summary>
    Public Function GetDocPages(ByVal con As SqlClient.SqlConnection, ByVal docID As Integer) As Integer
        Return DestNumber(con, "SELECT COUNT(*) FROM Images WHERE DocID = @doc", "@doc", docID)
    End Function

    Public Function ImageExists(ByVal con As SqlClient.SqlConnection, ByVal docID As Integer, ByVal pageNumber As Integer) As Boolean
        Return DestNumber(con, "SELECT COUNT(*) FROM Images WHERE DocID = @doc AND PageNumber = @page", "@doc", docID, "@page", pageNumber) > 0
    End Function

    ''' <summary>
    ''' The highest SortOrder among the document's parties of that type, 0 when it has none.
    ''' </summary>
    Public Function GetPartySort(ByVal con As SqlClient.SqlConnection, ByVal docID As Integer, ByVal partyType As PartiesValidator.PartyType) As Integer
        Return DestNumber(con, "SELECT MAX(SortOrder) FROM Parties WHERE DocID = @doc AND PartyType = @type", "@doc", docID, "@type", CInt(partyType))
    End Function

    ''' <summary>
    ''' The highest LegalSort among the document's legals, 0 when it has none.
    ''' </summary>
    Public Function getLegalSort(ByVal con As SqlClient.SqlConnection, ByVal docID As Integer) As Integer
        Return DestNumber(con, "SELECT MAX(LegalSort) FROM Legals WHERE DocID = @doc", "@doc", docID)
    End Function

    ''' <summary>
    ''' The city whose name is the code, as ProcessCities stores the code as the name.
    ''' </summary>
    Public Function GetCityIDByCode(ByVal con As SqlClient.SqlConnection, ByVal code As String) As Integer
        Return DestNumber(con, "SELECT TOP 1 CityID FROM Cities WHERE CityName = @code ORDER BY CityID", "@code", code)
    End Function

    Public Function GetSubIDByCode(ByVal con As SqlClient.SqlConnection, ByVal code As String) As Integer
        Return DestNumber(con, "SELECT TOP 1 SubdivisionID FROM Subdivisions WHERE SubdivisionCode = @code ORDER BY SubdivisionID", "@code", code)
    End Function

    Public Function GetReceiptCount(ByVal con As SqlClient.SqlConnection) As Integer
        Return DestNumber(con, "SELECT COUNT(*) FROM Receipts")
    End Function

    ''' <summary>
    ''' The newest identity value of the table.
    ''' </summary>
    Public Function GetNewRecordID(ByVal con As SqlClient.SqlConnection, ByVal tableName As String) As Integer
        Return DestNumber(con, "SELECT IDENT_CURRENT(@table)", "@table", tableName)
    End Function

    Public Sub InsertEventLogs(ByVal con As SqlClient.SqlConnection, ByVal docID As Integer, ByVal docNumber As String, ByVal eventTypeID As Integer, ByVal userID As Integer)
        DestValue(con, "INSERT INTO EventLogs (DocID, DocNumber, EventTypeID, UserID, EventDateTime) VALUES (@doc, @number, @type, @user, @time)",
                  "@doc", docID, "@number", docNumber, "@type", eventTypeID, "@user", userID, "@time", Now)
    End Sub

    Public Sub InsertFees(ByVal con As SqlClient.SqlConnection, ByVal receiptID As Integer, ByVal docID As Integer, ByVal instrumentID As Integer, ByVal departmentID As Integer, ByVal amount As Decimal)
        DestValue(con, "INSERT INTO Fees (ReceiptID, DocID, InstrumentID, DepartmentID, Amount) VALUES (@receipt, @doc, @instrument, @department, @amount)",
                  "@receipt", receiptID, "@doc", docID, "@instrument", instrumentID, "@department", departmentID, "@amount", amount)
    End Sub

    Public Sub UpdateDocPages(ByVal con As SqlClient.SqlConnection, ByVal docID As Integer, ByVal pages As Integer)
        DestValue(con, "UPDATE Documents SET Pages = @pages WHERE DocID = @doc", "@pages", pages, "@doc", docID)
    End Sub

    ''' <summary>
    ''' Sets the amount and instrument on the document's fee on that receipt, as InsertFees wrote it.
    ''' </summary>
    Public Sub UpdateConvertedReceiptItems(ByVal con As SqlClient.SqlConnection, ByVal docID As Integer, ByVal receiptID As Integer, ByVal instrumentID As Integer, ByVal amount As Decimal)
        DestValue(con, "UPDATE Fees SET Amount = @amount, InstrumentID = @instrument WHERE ReceiptID = @receipt AND DocID = @doc",
                  "@amount", amount, "@instrument", instrumentID, "@receipt", receiptID, "@doc", docID)
    End Sub

    ''' <summary>
    ''' Sets the amount on the document's receipt.
    ''' </summary>
    Public Sub UpdateConvertedTransactions(ByVal con As SqlClient.SqlConnection, ByVal docID As Integer, ByVal receiptID As Integer, ByVal amount As Decimal)
        DestValue(con, "UPDATE Receipts SET Amount = @amount WHERE ReceiptID = @receipt", "@amount", amount, "@receipt", receiptID)
    End Sub

    ''' <summary>
    ''' Merges a converted document into the stored one for update mode: each value the converted
    ''' document carries replaces the stored value, what it leaves empty keeps it, and the stored
    ''' DocID and ReceiptID stay.
    ''' </summary>
    Public Function UpdateExistingDocFields(ByVal stored As ConversionStorage.Domain.Document, ByVal converted As ConversionStorage.Domain.Document) As ConversionStorage.Domain.Document
        Return MergeCarriedValues(stored, converted, "DocID", "ReceiptID")
    End Function

    ''' <summary>
    ''' The same merge for a document's instrument; the stored DocInstrumentID and DocID stay.
    ''' </summary>
    Public Function UpdateExistingDocInstrumentFields(ByVal stored As ConversionStorage.Domain.DocumentInstrument, ByVal converted As ConversionStorage.Domain.DocumentInstrument) As ConversionStorage.Domain.DocumentInstrument
        Return MergeCarriedValues(stored, converted, "DocInstrumentID", "DocID")
    End Function

    ''' <summary>
    ''' Copies each property of converted that carries a value (not Nothing, not empty text, not the
    ''' type's default such as 0) onto stored, except the properties named in keep.
    ''' </summary>
    Private Function MergeCarriedValues(Of T)(ByVal stored As T, ByVal converted As T, ByVal ParamArray keep() As String) As T
        For Each prop As Reflection.PropertyInfo In GetType(T).GetProperties()
            Dim value As Object = prop.GetValue(converted)
            Dim empty As Object = If(prop.PropertyType.IsValueType AndAlso Nullable.GetUnderlyingType(prop.PropertyType) Is Nothing, Activator.CreateInstance(prop.PropertyType), Nothing)
            If Not keep.Contains(prop.Name) AndAlso value IsNot Nothing AndAlso (value & "") <> "" AndAlso Not value.Equals(empty) Then
                prop.SetValue(stored, value)
            End If
        Next
        Return stored
    End Function

End Module
