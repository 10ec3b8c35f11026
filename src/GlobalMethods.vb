Imports System.Data.OleDb
Imports System.Data.Odbc

Imports System.Globalization

Partial Public Module GlobalMethods

    ''' <summary>
    ''' Returns the DocNumber of the document that follows paddedNum in padded order within one
    ''' department, or an empty string when there is none. Padding makes text order match numeric
    ''' order: "000124" sorts after "000123", whereas unpadded "1000" would sort before "999".
    ''' </summary>
    Public Function getNextDocNumber(ByVal con As SqlClient.SqlConnection, ByVal docNum As String, ByVal paddedNum As String, ByVal lngth As Integer, ByVal dept As Integer) As String
        Dim tempSQL As String
        Dim retVal As String

        Dim cmd1 As New SqlClient.SqlCommand
        cmd1.Connection = con

        ' TOP 1 with ORDER BY DocNumberPadded picks the smallest padded number strictly greater
        ' than paddedNum, so a document whose padded number equals paddedNum is never returned;
        ' both values are bound as parameters rather than joined into the SQL text.
        tempSQL = "SELECT TOP 1 DocNumber FROM Documents WHERE " & _
                  "DocNumberPadded > @paddedNum AND DepartmentID = @dept" & _
                  " ORDER BY DocNumberPadded"
        cmd1.CommandText = tempSQL
        ' A Nothing paddedNum is sent as an empty string, because a parameter whose value is
        ' Nothing counts as not supplied and the command would fail.
        cmd1.Parameters.AddWithValue("@paddedNum", If(paddedNum, String.Empty))
        cmd1.Parameters.AddWithValue("@dept", dept)
        ' ExecuteScalar gives Nothing when no row matches and DBNull when DocNumber is null;
        ' concatenating with "" turns both into an empty string, so callers test for "" rather
        ' than Nothing.
        retVal = cmd1.ExecuteScalar & ""
        cmd1.Dispose()

        Return retVal
    End Function
    ''' <summary>
    ''' Runs the same query and returns the same result as the overload above, for callers that have
    ''' no length argument to pass.
    ''' </summary>
    Public Function getNextDocNumber(ByVal con As SqlClient.SqlConnection, ByVal docNum As String, ByVal paddedNum As String, ByVal dept As Integer) As String
        Dim tempSQL As String
        Dim retVal As String

        Dim cmd1 As New SqlClient.SqlCommand
        cmd1.Connection = con

        tempSQL = "SELECT TOP 1 DocNumber FROM Documents WHERE " & _
                  "DocNumberPadded > @paddedNum AND DepartmentID = @dept" & _
                  " ORDER BY DocNumberPadded"
        cmd1.CommandText = tempSQL
        cmd1.Parameters.AddWithValue("@paddedNum", If(paddedNum, String.Empty))
        cmd1.Parameters.AddWithValue("@dept", dept)
        retVal = cmd1.ExecuteScalar & ""
        cmd1.Dispose()

        Return retVal
    End Function

    ''' <summary>
    ''' Logs a "No Image Converted" entry for every document that has no row in Images, after
    ''' showing the count and letting the user cancel; progress goes to status once per document.
    ''' </summary>
    Public Sub FindDocumentsWithoutImages(ByVal con As SqlClient.SqlConnection, _
                                          ByVal status As Status)
        Dim tempSQL As String

        Dim cmd1 As New SqlClient.SqlCommand
        cmd1.Connection = con

        Dim dt As New DataTable
        Dim da As New SqlClient.SqlDataAdapter

        ' The LEFT JOIN keeps every document, and those with no matching image get NULL in
        ' b.DocID, so the WHERE leaves exactly the documents without images.
        tempSQL = "SELECT a.[DocID],[DocNumber] FROM Documents a " & _
            "LEFT JOIN Images b ON a.DocID = b.DocID " & _
            "WHERE b.DocID IS NULL"
        cmd1.CommandText = tempSQL
        da.SelectCommand = cmd1
        ' The table is filled only to learn the row count for the prompt; the rows themselves are
        ' read again below through a separate reader, so the query runs twice.
        da.Fill(dt)

        Dim docCount As Integer = dt.Rows.Count

        Dim totalDocs As Integer = 0

        ' The reader is opened before the prompt, which is why the Cancel branch has to close it
        ' as well.
        Dim reader As SqlClient.SqlDataReader = cmd1.ExecuteReader

        Dim answer = MessageBox.Show(String.Format("There are {0} documents without images, now creating an error message for each one.", docCount), "Find Documents Without Images", MessageBoxButtons.OKCancel)

        ' Closing the message box with its close button also returns Cancel, so only an explicit
        ' OK starts writing entries.
        If answer = Windows.Forms.DialogResult.Cancel Then
            MessageBox.Show("Cancel pressed, no errors have been created.")
            reader.Close()
            cmd1.Dispose()
            Exit Sub
        ElseIf answer = Windows.Forms.DialogResult.OK Then
            While reader.Read
                ' The SqlDataReader overload of GetDataField returns trimmed text, so DocID comes
                ' back as a string and is converted to Integer for the log entry.
                Dim docID As String = GetDataField(reader, "DocID")
                Dim docnum As String = GetDataField(reader, "DocNumber")

                ' Each entry is written straight to storage through WriteConversionLog, one call
                ' per document, instead of being collected in a list as the Parse methods do; the
                ' message goes in as exc, the label as cmt and typ, and the No_Image event type as
                ' text as sec.
                Call GlobalMethods.WriteConversionLog(CType(docID, Integer), docnum, String.Empty, String.Empty, "This document does not have a converted image.", String.Empty, "No Image Converted", GlobalMethods.EventType.No_Image.ToString(), "No Image Converted")

                totalDocs += 1
                status.UpdateStatus(String.Format("Checking Doc {0}({1}) for images ", docnum, docID), False)
            End While

            reader.Close()
            cmd1.Dispose()

            MessageBox.Show(String.Format("Done creating errors for the {0} documents without images.", docCount), "Find Documents Without Images")
        End If

    End Sub

    ''' <summary>
    ''' Makes a value fit inside a single-quoted SQL literal by doubling each quote, so O'Brien
    ''' becomes O''Brien; Nothing becomes an empty string through the concatenation first.
    ''' </summary>
    Public Function SqlSafe(ByVal o As Object) As String
        Dim retVal As String = o & ""
        Return retVal.Replace("'", "''")
    End Function

#Region "Helper Methods"

    ''' <summary>
    ''' Writes a conversion log entry to the database field
    ''' </summary>
    Public Sub WriteConversionLog(ByVal docId As Integer, ByVal docNum As String, ByVal origVal As String, ByVal newVal As String, _
                                  ByVal exc As String, ByVal detail As String, _
                                  ByVal cmt As String, ByVal sec As String, ByVal typ As String)
        ' Maps the positional arguments onto the log record: exc fills Exception, detail fills
        ' InnerException, sec fills ConversionSection and typ fills Type. Since all are strings,
        ' arguments passed in the wrong order land in the wrong columns without any error.
        Dim log As New ConversionStorage.Domain.ConversionLog With {.DocID = docId, _
                                          .ConversionSection = sec, _
                                          .DocNumber = docNum, _
                                          .Exception = exc, _
                                          .Comment = cmt, _
                                          .InnerException = detail, _
                                          .Type = typ, _
                                          .NewValue = newVal, _
                                          .OriginalValue = origVal}

        ' Stored at once, one call per entry, whereas the Parse and GetDataFieldAs methods append
        ' to a list owned by the caller.
        ConversionStorage.DataController.ConversionLogProvider.StoreConversionLog(log)
    End Sub

#End Region

    ''' <summary>
    ''' Converts a string to a date
    ''' It returns Nothing if the passed string is empty 
    ''' Logs an ArgumentException if the string is present but cannot be evaluated as a date
    ''' </summary>
    ''' <param name="sourceText">the string to check</param>
    ''' <param name="fieldName">the name of the field being checked (for exception)</param>
    Public Function ParseDate(ByVal sourceText As String, ByVal fieldName As String, _
                                    ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), _
                                    ByVal logTemplate As ConversionStorage.Domain.ConversionLog, _
                                    Optional ByVal format As String = "") As Date?
        ' Nothing, empty or blank text returns Nothing with no log entry; only text that fails to
        ' parse is logged. Every exception from parsing is caught, so the caller always gets a
        ' date or Nothing and never an exception.
        ParseDate = Nothing
        If Not String.IsNullOrWhiteSpace(sourceText) Then
            Try

                If String.IsNullOrEmpty(format) Then
                    ' Without a format the text is read by invariant culture rules, which put the
                    ' month before the day: "03/04/2020" becomes 4 March 2020.
                    ParseDate = DateTime.Parse(sourceText, CultureInfo.InvariantCulture)
                Else
                    ' With a format the text must match it exactly under the installed UI culture,
                    ' for example "20200304" with "yyyyMMdd"; a time part or extra characters make
                    ' the parse fail and be logged.
                    ParseDate = DateTime.ParseExact(sourceText, format, CultureInfo.InstalledUICulture)
                End If

            Catch ex As Exception
                Dim exc As New ArgumentException(String.Format("Invalid Date: {1} could not be converted to a valid Date value.", fieldName, sourceText), "sourceText", ex)
                ' The rejected text and logTemplate go to CreateLogEntry, and the result is added
                ' to logs, the list in which the caller gathers entries for the current document.
                logs.Add(ConversionLogWriter.CreateLogEntry(logTemplate, "Invalid Date", exc, String.Empty, sourceText, EventType.Invalid_Date))
            End Try
        End If
        Return ParseDate
    End Function

    ''' <summary>
    ''' Converts a string to a DateTime
    ''' It returns Nothing if the passed string is empty 
    ''' Logs an ArgumentException if the string is present but cannot be evaluated as a date
    ''' </summary>
    ''' <param name="sourceText">the string to check</param>
    ''' <param name="fieldName">the name of the field being checked (for exception)</param>
    Public Function ParseDateTime(ByVal sourceText As String, ByVal fieldName As String, _
                                    ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), _
                                    ByVal logTemplate As ConversionStorage.Domain.ConversionLog, _
                                    Optional ByVal format As String = "") As DateTime?
        ' Date and DateTime are the same type in Visual Basic, so this behaves exactly like
        ' ParseDate; only the message text and label differ, and both log as Invalid_Date.
        ParseDateTime = Nothing
        If Not String.IsNullOrWhiteSpace(sourceText) Then
            Try

                If String.IsNullOrEmpty(format) Then
                    ParseDateTime = DateTime.Parse(sourceText, CultureInfo.InvariantCulture)
                Else
                    ParseDateTime = DateTime.ParseExact(sourceText, format, CultureInfo.InstalledUICulture)
                End If

            Catch ex As Exception
                Dim exc As New ArgumentException(String.Format("Invalid DateTime: {1} could not be converted to a valid DateTime value.", fieldName, sourceText), "sourceText", ex)
                logs.Add(ConversionLogWriter.CreateLogEntry(logTemplate, "Invalid DateTime", exc, String.Empty, sourceText, EventType.Invalid_Date))
            End Try
        End If
        Return ParseDateTime
    End Function

    ''' <summary>
    ''' Converts a string to an integer
    ''' It returns Nothing if the passed string is empty 
    ''' Logs an ArgumentException if the string is present but cannot be evaluated as an integer
    ''' </summary>
    ''' <param name="sourceText">the string to check</param>
    ''' <param name="fieldName">the name of the field being checked (for exception)</param>
    Public Function ParseInteger(ByVal sourceText As String, ByVal fieldName As String, _
                                    ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), _
                                    ByVal logTemplate As ConversionStorage.Domain.ConversionLog) As Integer?
        ' Blank text leaves the result Nothing and writes no log entry.
        ParseInteger = Nothing
        If String.IsNullOrWhiteSpace(sourceText) Then
            Exit Function
        End If
        Try
            ' CInt reads the text with the current culture and rounds a fraction to the nearest
            ' even integer, so "2.5" gives 2 and "3.5" gives 4; text beyond the Integer range,
            ' such as "3000000000", overflows and is logged.
            ParseInteger = CInt(sourceText)

        Catch ex As Exception
            Dim exc As New ArgumentException(String.Format("Invalid Integer: {1} could not be converted to a valid integer value.", fieldName, sourceText), "sourceText", ex)
            logs.Add(ConversionLogWriter.CreateLogEntry(logTemplate, "Invalid Integer", exc, String.Empty, sourceText, EventType.Invalid_Integer))
        End Try
        Return ParseInteger
    End Function

    ''' <summary>
    ''' Converts a string to a Decimal
    ''' It returns Nothing if the passed string is empty 
    ''' Logs an ArgumentException if the string is present but cannot be evaluated as a decimal
    ''' </summary>
    ''' <param name="sourceText">the string to check</param>
    ''' <param name="fieldName">the name of the field being checked (for exception)</param>
    Public Function ParseDecimal(ByVal sourceText As String, ByVal fieldName As String, _
                                    ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), _
                                    ByVal logTemplate As ConversionStorage.Domain.ConversionLog) As Decimal?
        ParseDecimal = Nothing
        If String.IsNullOrWhiteSpace(sourceText) Then
            Exit Function
        End If
        Try
            ' CDec reads the text with the current culture, so the decimal and group separators it
            ' accepts depend on the machine running the migration; text such as "abc" or an
            ' out-of-range value throws and is logged, leaving Nothing.
            ParseDecimal = CDec(sourceText)
        Catch ex As Exception
            Dim exc As New ArgumentException(String.Format("Invalid Decimal: {1} could not be converted to a valid decimal value.", fieldName, sourceText), "sourceText", ex)
            logs.Add(ConversionLogWriter.CreateLogEntry(logTemplate, "Invalid Decimal", exc, String.Empty, sourceText, EventType.Invalid_Decimal))
        End Try
        Return ParseDecimal
    End Function

    ''' <summary>
    ''' Converts a string to a boolean type
    ''' </summary>
    ''' <param name="sourceValue">The string value to convert</param>
    ''' <param name="fieldName">Name of the field being converted</param>
    ''' <returns>a true or false boolean value</returns>
    Public Function ParseBoolean(ByVal sourceValue As String, _
                                 ByVal fieldName As String, _
                                 ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), _
                                 ByVal logTemplate As ConversionStorage.Domain.ConversionLog) As Boolean?
        ' The result is never Nothing despite the nullable return type: unrecognised text still
        ' yields False with a log entry, so a caller cannot tell a logged failure from a real
        ' False by the value alone.
        Dim myBoolean As Boolean = False

        ' With an empty fieldName no matching happens and False is returned without logging. When
        ' fieldName is set, sourceValue must not be Nothing, because Equals is called on it.
        If Not String.IsNullOrEmpty(fieldName) Then
            ' Matching is exact and case-sensitive: "Y" and "Yes" give True, but "y", "yes" or "
            ' Y" fall through to the logging branch.
            If sourceValue.Equals("T") Or sourceValue.Equals("Y") Or sourceValue.Equals("True") Or sourceValue.Equals("Yes") Or sourceValue.ToString.Equals("1") Then
                myBoolean = True
            ElseIf sourceValue.Equals("F") Or sourceValue.Equals("N") Or sourceValue.Equals("False") Or sourceValue.Equals("No") _
                 Or sourceValue.ToString.Equals("0") Then
                myBoolean = False
            Else
                ' There is no inner exception here because nothing was thrown; the entry records
                ' the unmatched text.
                Dim exc As New ArgumentException(String.Format("Invalid Boolean: {1} could not be converted to a valid decimal value.", fieldName, sourceValue), "sourceText", Nothing)
                logs.Add(ConversionLogWriter.CreateLogEntry(logTemplate, "Invalid Boolean", exc, String.Empty, sourceValue, EventType.Invalid_Boolean))
            End If
        End If

        Return myBoolean
    End Function

    ''' <summary>
    ''' Checks a string for a length greater than the limit set by the field in SQL
    ''' If the string value is empty or shorter than the limit, it returns the cleaned string
    ''' If the string is longer than the field limit, it returns the first [fieldLimit] characters from the cleaned string. 
    ''' </summary>
    ''' <param name="value">string to check</param>
    ''' <param name="fieldName">name of the field being examined</param>
    ''' <param name="fieldLimit">character limit of the field</param>
    ''' <remarks>Logs an ArgumentException if the string is too long AND cannot be truncated</remarks>
    Public Function CheckStringForLengthError(ByVal value As String, ByVal fieldName As String, _
                                              ByVal fieldLimit As Integer, _
                                              ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), _
                                    ByVal logTemplate As ConversionStorage.Domain.ConversionLog) As String
        ' Nothing or empty input gives "" with no cleaning and no logging.
        Dim retVal As String = ""
        If Not String.IsNullOrEmpty(value) Then
            ' Cleaner.cleanText runs first and may add its own entries to logs.
            retVal = Cleaner.cleanText(value, logs, logTemplate)
            ' The limit is checked against the original value's length, and the cleaned text is
            ' returned, cut when over-long. With fieldLimit 5 and "ABCDEFG", the first five
            ' cleaned characters are kept, "ABCDE" if cleaning changed nothing, and a Truncation
            ' entry records both the old and the new text.
            If value.Length > fieldLimit Then
                Try
                    ' Substring throws if the cleaned text is shorter than fieldLimit or if
                    ' fieldLimit is negative; the catch then logs a Value Too Long entry and the
                    ' whole cleaned text is returned.
                    retVal = retVal.Substring(0, fieldLimit)
                    ConversionLogWriter.logErrorMessages(fieldName, EventType.Truncation.ToString.Replace("_", " "), "Value Too Long", fieldName & " is longer than " & fieldLimit & " characters, truncating it to " & fieldLimit & " characters", value, retVal, logs, logTemplate)
                Catch ex As Exception
                    Dim exc As New ArgumentException(String.Format("Value Too Long{1} error trying to truncate value.", fieldName, value), "sourceText", ex)
                    logs.Add(ConversionLogWriter.CreateLogEntry(logTemplate, "Value Too Long", exc, String.Empty, value, EventType.Truncation))
                End Try
            End If
        End If

        Return retVal
    End Function

#Region "Source type overloads"

    ''' <summary>
    ''' Gets a data field value from an OleDbDataReader.
    ''' Returns empty string if the field is empty
    ''' </summary>
    ''' <param name="dataReader">DataReader to examine</param>
    ''' <param name="fieldName">Name of field to return</param>
    ''' <returns>Empty string if the field is empty, field value if it is present</returns>
    Public Function GetDataField(ByVal dataReader As OleDbDataReader, ByVal fieldName As String) As String
        ' Turns a column into trimmed text, giving "" for DBNull or a blank field name; a numeric
        ' 42 comes back as "42". An unknown field name is not caught, so the reader's Item throws
        ' for it. This overload tests the name with IsNullOrEmpty, so a name made of spaces still
        ' reaches Item, whereas the ODBC and SQL overloads treat it as blank.
        Dim result As String = String.Empty
        If Not String.IsNullOrEmpty(fieldName) Then
            If Not IsDBNull(dataReader.Item(fieldName)) Then
                result = Trim(dataReader.Item(fieldName))
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Gets a data field value from an OdbcDataReader.
    ''' Returns empty string if the field is empty
    ''' </summary>
    ''' <param name="dataReader">DataReader to examine</param>
    ''' <param name="fieldName">Name of field to return</param>
    ''' <returns>Empty string if the field is empty, field value if it is present</returns>
    Public Function GetDataField(ByVal dataReader As OdbcDataReader, ByVal fieldName As String) As String
        ' Gives the same trimmed text as the OleDb overload; dates and numbers are turned into
        ' text by Visual Basic's conversion, so their text form follows the current culture.
        Dim result As String = String.Empty
        If Not String.IsNullOrWhiteSpace(fieldName) Then
            If Not IsDBNull(dataReader.Item(fieldName)) Then
                result = Trim(dataReader.Item(fieldName))
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Gets a data field value from a SqlDataReader.
    ''' Returns empty string if the field is empty
    ''' </summary>
    ''' <param name="dataReader">DataReader to examine</param>
    ''' <param name="fieldName">Name of field to return</param>
    ''' <returns>Empty string if the field is empty, field value if it is present</returns>
    Public Function GetDataField(ByVal dataReader As SqlClient.SqlDataReader, ByVal fieldName As String) As String
        ' FindDocumentsWithoutImages reads DocID and DocNumber through this overload, so a change
        ' here changes the values it logs.
        Dim result As String = String.Empty
        If Not String.IsNullOrWhiteSpace(fieldName) Then
            If Not IsDBNull(dataReader.Item(fieldName)) Then
                result = Trim(dataReader.Item(fieldName))
            End If
        End If
        Return result
    End Function

#End Region

#Region "Destination Type overloads"

    ''' <summary>
    ''' Gets a Date? value from the OleDbDataReader and converts it to a Date?
    ''' </summary>
    ''' <param name="dataReader">DataReader contianing the value</param>
    ''' <param name="fieldName">Name of the field to get</param>
    ''' <returns>Value of the field</returns>
    Public Function GetDataFieldAsDateTime(ByVal dataReader As OleDbDataReader, _
                                           ByVal fieldName As String, _
                                           ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), _
                                           ByVal logTemplate As ConversionStorage.Domain.ConversionLog, _
                                           Optional ByVal format As String = "") As DateTime?

        ' A blank field name or DBNull gives Nothing without logging, so missing dates are never
        ' reported.
        GetDataFieldAsDateTime = Nothing
        If Not String.IsNullOrWhiteSpace(fieldName) Then
            If Not IsDBNull(dataReader.Item(fieldName)) Then
                Try '' assume it's the current date type
                    ' A value that converts directly, such as a DateTime from the provider, is
                    ' returned as it is; any conversion failure is caught and the raw value goes
                    ' to ParseDateTime instead.
                    GetDataFieldAsDateTime = dataReader.Item(fieldName)
                Catch ex As Exception
                    ' The value is read again as Object and becomes text when passed to
                    ' ParseDateTime, so a parse failure is logged there and yields Nothing.
                    Dim val = dataReader.Item(fieldName)
                    'convert to current date type
                    If String.IsNullOrEmpty(format) Then
                        ' Both branches behave the same, since ParseDateTime's format already
                        ' defaults to an empty string.
                        GetDataFieldAsDateTime = ParseDateTime(val, fieldName, logs, logTemplate)
                    Else
                        GetDataFieldAsDateTime = ParseDateTime(val, fieldName, logs, logTemplate, format)
                    End If
                End Try
            End If
        End If

    End Function

    ''' <summary>
    ''' Gets a Date? value from the OleDbDataReader and converts it to a date
    ''' </summary>
    ''' <param name="dataReader">DataReader contianing the value</param>
    ''' <param name="fieldName">Name of the field to get</param>
    ''' <returns>Value of the field</returns>
    Public Function GetDataFieldAsDate(ByVal dataReader As OleDbDataReader, _
                                       ByVal fieldName As String, _
                                           ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), _
                                           ByVal logTemplate As ConversionStorage.Domain.ConversionLog, _
                                       Optional ByVal format As String = "") As Date?

        ' Follows the same steps as the OleDb DateTime reader; since Date and DateTime are one
        ' type, only the parser called and its log label differ.
        GetDataFieldAsDate = Nothing
        If Not String.IsNullOrWhiteSpace(fieldName) Then
            If Not IsDBNull(dataReader.Item(fieldName)) Then
                Try '' assume it's the current date type
                    GetDataFieldAsDate = dataReader.Item(fieldName)
                Catch ex As Exception
                    Dim val = dataReader.Item(fieldName)
                    'convert to current date type
                    If String.IsNullOrEmpty(format) Then
                        GetDataFieldAsDate = ParseDate(val, fieldName, logs, logTemplate)
                    Else
                        GetDataFieldAsDate = ParseDate(val, fieldName, logs, logTemplate, format)
                    End If
                End Try
            End If
        End If

    End Function


    ''' <summary>
    ''' Gets a Date? value from the OdbcDataReader and converts it to a Date?
    ''' </summary>
    ''' <param name="dataReader">DataReader contianing the value</param>
    ''' <param name="fieldName">Name of the field to get</param>
    ''' <returns>Value of the field</returns>
    Public Function GetDataFieldAsDateTime(ByVal dataReader As OdbcDataReader, _
                                           ByVal fieldName As String, _
                                           ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), _
                                           ByVal logTemplate As ConversionStorage.Domain.ConversionLog, _
                                           Optional ByVal format As String = "") As DateTime?
        ' Unlike the OleDb and SQL readers, this one tries no direct assignment: the value is
        ' always turned into text and parsed, so the text form of a provider date must be readable
        ' by ParseDateTime.
        GetDataFieldAsDateTime = Nothing

        If Not String.IsNullOrWhiteSpace(fieldName) Then
            'convert to current date type
            If Not IsDBNull(dataReader.Item(fieldName)) AndAlso Not String.IsNullOrWhiteSpace(dataReader.Item(fieldName)) Then
                If String.IsNullOrEmpty(format) Then
                    ' Blank text is skipped before parsing; ParseDateTime would also return
                    ' Nothing for it, so the extra check only saves the call.
                    GetDataFieldAsDateTime = ParseDateTime(dataReader.Item(fieldName), fieldName, logs, logTemplate)
                Else
                    GetDataFieldAsDateTime = ParseDateTime(dataReader.Item(fieldName), fieldName, logs, logTemplate, format)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Converts an ODBC data reader date field to a date value.  It does not find the current value
    ''' inside the data reader.
    ''' </summary>
    Public Function GetDataFieldAsDate(ByVal dataReader As OdbcDataReader, _
                                       ByVal fieldName As String, _
                                        ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), _
                                           ByVal logTemplate As ConversionStorage.Domain.ConversionLog, _
                                       Optional ByVal format As String = "") As Date?
        ' Always parses the value as text through ParseDate, like the ODBC DateTime reader, but
        ' without the separate blank-text check, which ParseDate performs itself.
        GetDataFieldAsDate = Nothing

        If Not String.IsNullOrWhiteSpace(fieldName) Then
            If Not IsDBNull(dataReader.Item(fieldName)) Then
                'convert to current date type
                If String.IsNullOrEmpty(format) Then
                    GetDataFieldAsDate = ParseDate(dataReader.Item(fieldName), fieldName, logs, logTemplate)
                Else
                    GetDataFieldAsDate = ParseDate(dataReader.Item(fieldName), fieldName, logs, logTemplate, format)
                End If
            End If

        End If

    End Function

    ''' <summary>
    ''' Gets a Date? value from the SqlDataReader and converts it to a Date?
    ''' </summary>
    ''' <param name="dataReader">DataReader contianing the value</param>
    ''' <param name="fieldName">Name of the field to get</param>
    ''' <returns>Value of the field</returns>
    Public Function GetDataFieldAsDateTime(ByVal dataReader As SqlClient.SqlDataReader, ByVal fieldName As String,
                                       ByRef logs As List(Of ConversionStorage.Domain.ConversionLog),
                                       ByVal logTemplate As ConversionStorage.Domain.ConversionLog,
                                       Optional ByVal format As String = "") As DateTime?
        ' Uses the same direct-then-parse approach as the OleDb reader; a SQL datetime column
        ' converts directly, while other column types may reach ParseDateTime.
        GetDataFieldAsDateTime = Nothing
        If Not String.IsNullOrWhiteSpace(fieldName) Then
            If Not IsDBNull(dataReader.Item(fieldName)) Then
                Try '' assume it's the current date type
                    GetDataFieldAsDateTime = dataReader.Item(fieldName)
                Catch ex As Exception
                    Dim val = dataReader.Item(fieldName)
                    'convert to current date type
                    If String.IsNullOrEmpty(format) Then
                        GetDataFieldAsDateTime = ParseDateTime(val, fieldName, logs, logTemplate)
                    Else
                        GetDataFieldAsDateTime = ParseDateTime(val, fieldName, logs, logTemplate, format)
                    End If
                End Try
            End If
        End If

    End Function

    ''' <summary>
    ''' Gets a Integer? value from the OdbcDataReader and converts it to a Integer?
    ''' </summary>
    ''' <param name="dataReader">DataReader contianing the value</param>
    ''' <param name="fieldName">Name of the field to get</param>
    ''' <returns>Value of the field</returns>
    Public Function GetDataFieldAsInteger(ByVal dataReader As OdbcDataReader, ByVal fieldName As String, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), _
                                    ByVal logTemplate As ConversionStorage.Domain.ConversionLog) As Integer?
        ' The ODBC value is always converted to text and sent to ParseInteger, so CInt's rounding
        ' applies: "12.5" becomes 12 and "13.5" becomes 14.
        GetDataFieldAsInteger = Nothing
        If Not String.IsNullOrWhiteSpace(fieldName) Then
            If Not IsDBNull(dataReader.Item(fieldName)) Then
                GetDataFieldAsInteger = ParseInteger(dataReader.Item(fieldName), fieldName, logs, logTemplate)
            End If
        End If
    End Function

    ''' <summary>
    ''' Gets a Integer? value from the OleDbDataReader and converts it to a Integer?
    ''' </summary>
    ''' <param name="dataReader">DataReader contianing the value</param>
    ''' <param name="fieldName">Name of the field to get</param>
    ''' <returns>Value of the field</returns>
    Public Function GetDataFieldAsInteger(ByVal dataReader As OleDbDataReader, ByVal fieldName As String, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), _
                                    ByVal logTemplate As ConversionStorage.Domain.ConversionLog) As Integer?
        ' A value the provider returns as a number is assigned directly; when that conversion
        ' fails the value is parsed as text and any failure is logged. DBNull and blank field
        ' names give Nothing with no entry.
        GetDataFieldAsInteger = Nothing
        If Not String.IsNullOrWhiteSpace(fieldName) Then
            If Not IsDBNull(dataReader.Item(fieldName)) Then
                Try 'assume the value is an integer
                    GetDataFieldAsInteger = dataReader.Item(fieldName)
                Catch ex As Exception
                    GetDataFieldAsInteger = ParseInteger(dataReader.Item(fieldName), fieldName, logs, logTemplate)
                End Try

            End If
        End If
    End Function

    Public Function GetDataFieldAsInteger(ByVal dataReader As SqlClient.SqlDataReader, ByVal fieldName As String, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), _
                                    ByVal logTemplate As ConversionStorage.Domain.ConversionLog) As Integer?
        ' Works like the OleDb integer reader, with the same direct assignment first and
        ' ParseInteger as the fallback.
        GetDataFieldAsInteger = Nothing
        If Not String.IsNullOrWhiteSpace(fieldName) Then
            If Not IsDBNull(dataReader.Item(fieldName)) Then
                Try 'assume the value is an integer
                    GetDataFieldAsInteger = dataReader.Item(fieldName)
                Catch ex As Exception
                    GetDataFieldAsInteger = ParseInteger(dataReader.Item(fieldName), fieldName, logs, logTemplate)
                End Try

            End If
        End If
    End Function

    ''' <summary>
    ''' Gets a Decimal? value from the OdbcDataReader and converts it to a Decimal?
    ''' </summary>
    ''' <param name="dataReader">DataReader contianing the value</param>
    ''' <param name="fieldName">Name of the field to get</param>
    ''' <returns>Value of the field</returns>
    Public Function GetDataFieldAsDecimal(ByVal dataReader As OdbcDataReader, ByVal fieldName As String, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), _
                                    ByVal logTemplate As ConversionStorage.Domain.ConversionLog) As Decimal?
        ' The value is always parsed as text through ParseDecimal, so the culture of the running
        ' machine decides how its separators are read.
        GetDataFieldAsDecimal = Nothing
        If Not String.IsNullOrWhiteSpace(fieldName) Then
            If Not IsDBNull(dataReader.Item(fieldName)) Then
                GetDataFieldAsDecimal = ParseDecimal(dataReader.Item(fieldName), fieldName, logs, logTemplate)
            End If
        End If
    End Function

    ''' <summary>
    ''' Gets a Decimal? value from the OleDbDataReader and converts it to a Decimal?
    ''' </summary>
    ''' <param name="dataReader">DataReader contianing the value</param>
    ''' <param name="fieldName">Name of the field to get</param>
    ''' <returns>Value of the field</returns>
    Public Function GetDataFieldAsDecimal(ByVal dataReader As OleDbDataReader, ByVal fieldName As String, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), _
                                    ByVal logTemplate As ConversionStorage.Domain.ConversionLog) As Decimal?
        ' Direct assignment comes first; on failure the value is passed as text to ParseDecimal,
        ' which logs input it cannot read.
        GetDataFieldAsDecimal = Nothing
        If Not String.IsNullOrWhiteSpace(fieldName) Then
            If Not IsDBNull(dataReader.Item(fieldName)) Then
                Try 'assume the value is a decimal
                    GetDataFieldAsDecimal = dataReader.Item(fieldName)
                Catch ex As Exception
                    GetDataFieldAsDecimal = ParseDecimal(dataReader.Item(fieldName), fieldName, logs, logTemplate)
                End Try

            End If
        End If
    End Function

    Public Function GetDataFieldAsDecimal(ByVal dataReader As SqlClient.SqlDataReader, ByVal fieldName As String, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), _
                             ByVal logTemplate As ConversionStorage.Domain.ConversionLog) As Decimal?
        ' Works like the OleDb decimal reader, with the same direct assignment first and
        ' ParseDecimal as the fallback.
        GetDataFieldAsDecimal = Nothing
        If Not String.IsNullOrWhiteSpace(fieldName) Then
            If Not IsDBNull(dataReader.Item(fieldName)) Then
                Try 'assume the value is a decimal
                    GetDataFieldAsDecimal = dataReader.Item(fieldName)
                Catch ex As Exception
                    GetDataFieldAsDecimal = ParseDecimal(dataReader.Item(fieldName), fieldName, logs, logTemplate)
                End Try

            End If
        End If
    End Function

    ''' <summary>
    ''' Gets a data field to a Boolean? type
    ''' </summary>
    ''' <param name="dataReader">DataReader containing the field to retrieve</param>
    ''' <param name="fieldName">Name of the field to retrieve</param>
    Public Function GetDataFieldAsBoolean(ByVal dataReader As OdbcDataReader, ByVal fieldName As String, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), _
                                    ByVal logTemplate As ConversionStorage.Domain.ConversionLog) As Boolean?
        ' The value goes to ParseBoolean as text, so an ODBC column holding 1 or 0 gives True or
        ' False, while other text such as "yes" gives False and a log entry; DBNull gives Nothing.
        GetDataFieldAsBoolean = Nothing

        If Not String.IsNullOrWhiteSpace(fieldName) Then
            If Not IsDBNull(dataReader.Item(fieldName)) Then
                GetDataFieldAsBoolean = ParseBoolean(dataReader.Item(fieldName), fieldName, logs, logTemplate)
            End If
        End If

    End Function

    ''' <summary>
    ''' Gets a data field to a Boolean? type
    ''' </summary>
    ''' <param name="dataReader">DataReader containing the field to retrieve</param>
    ''' <param name="fieldName">Name of the field to retrieve</param>
    Public Function GetDataFieldAsBoolean(ByVal dataReader As OleDbDataReader, ByVal fieldName As String, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), _
                                    ByVal logTemplate As ConversionStorage.Domain.ConversionLog) As Boolean?
        ' A Boolean from the provider is returned directly; only when that conversion fails is the
        ' value matched as text by ParseBoolean.
        GetDataFieldAsBoolean = Nothing

        If Not String.IsNullOrWhiteSpace(fieldName) Then
            If Not IsDBNull(dataReader.Item(fieldName)) Then
                Try 'assume it's the current type first
                    GetDataFieldAsBoolean = dataReader.Item(fieldName)
                Catch ex As Exception
                    GetDataFieldAsBoolean = ParseBoolean(dataReader.Item(fieldName), fieldName, logs, logTemplate)
                End Try
            End If
        End If

    End Function

#End Region

End Module
