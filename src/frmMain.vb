' Copies recorded-document data from a chosen source into a SQL Server destination database.
' Convert reads the form's text boxes, opens the destination with Windows authentication and
' creates three bookkeeping tables if they are absent. It then creates a text log in the chosen
' folder and opens either an OLE DB SQL Server source or an ODBC text-file source, depending on
' radDb. Each checked section runs in a fixed order, and each is framed by start and end rows
' written through GlobalMethods.WriteConversionLog. SetTestVaribleValues and the SetOLE setters
' fill shared variables with the table and column names of one OLE DB source layout.
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports ConversionStorage
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Name of the source database, substituted for [database] in the OLE DB connection string; it
    ''' is read only when radDb is checked.
    ''' </summary>
    Friend WithEvents txtSrcData As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Destination catalog; Convert uses it both for its own SqlConnection and in the call to
    ''' DataController.CreateConnectionString.
    ''' </summary>
    Friend WithEvents txtDestDatabase As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Destination SQL Server name, substituted for [server] in the destination connection string.
    ''' </summary>
    Friend WithEvents txtDestSql As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Server that holds the OLE DB source; ignored when the ODBC text source is chosen.
    ''' </summary>
    Friend WithEvents txtSrcServer As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Folder of source text files, passed as the dbq value of the ODBC text driver, where each
    ''' file in the folder acts as a table.
    ''' </summary>
    Friend WithEvents txtSrcFiles As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Folder for ConversionLog.txt; Convert adds a trailing backslash when it is missing.
    ''' </summary>
    Friend WithEvents txtLogFolder As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Checked selects the OLE DB SQL Server source; unchecked selects the ODBC text-file source,
    ''' both in Convert and in SetTestVaribleValues.
    ''' </summary>
    Friend WithEvents radDb As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' Each of these check boxes is read once by Convert to decide whether its section runs.
    ''' </summary>
    Friend WithEvents chkDocs As System.Windows.Forms.CheckBox
    Friend WithEvents chkRelated As System.Windows.Forms.CheckBox
    Friend WithEvents chkPartyAddress As System.Windows.Forms.CheckBox
    Friend WithEvents chkNames As System.Windows.Forms.CheckBox
    Friend WithEvents chkLegal As System.Windows.Forms.CheckBox
    Friend WithEvents chkParcel As System.Windows.Forms.CheckBox
    Friend WithEvents chkCust As System.Windows.Forms.CheckBox
    Friend WithEvents chkSubdiv As System.Windows.Forms.CheckBox
    Friend WithEvents chkInst As System.Windows.Forms.CheckBox
    Friend WithEvents chkImages As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Table creation runs before the Try, so an exception there leaves Convert while the form is
    ''' still enabled and the cursor unchanged. From the Try onward, any exception skips the
    ''' remaining sections but still passes through Finally.
    ''' </summary>
    Public Sub Convert()

        ' All form values are read once here, so edits made to the boxes while the run is going on
        ' have no effect on it.
        Dim srcServer As String = Me.txtSrcServer.Text
        Dim srcData As String = Me.txtSrcData.Text
        Dim destSql As String = Me.txtDestSql.Text
        Dim destDb As String = Me.txtDestDatabase.Text
        Dim logPath As String = Me.txtLogFolder.Text
        Dim srcDataFilePath As String = Me.txtSrcFiles.Text

        'Open the destination database...
        Dim connString As String = "Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;"
        ' The inner Replace runs first; with destSql "SRV1" and destDb "Deeds" the result is "Data
        ' Source=SRV1;Initial Catalog=Deeds;Integrated Security=SSPI;".
        connString = Replace(Replace(connString, "[database]", destDb), "[server]", destSql)
        ' This one open connection is used for the table checks, is handed to every section and is
        ' closed in Finally.
        Dim sqlConn As New SqlConnection(connString)
        sqlConn.Open()

        'Create the connection string...
        DataController.CreateConnectionString(destSql, destDb)

        If Not srcDataFilePath.EndsWith("\") Then srcDataFilePath &= "\"

        Dim odbcConn As New Odbc.OdbcConnection
        srcDataFilePath = Me.txtSrcFiles.Text
        ' The ODBC text driver treats the dbq folder as the database and each text file in it as a
        ' table.
        odbcConn.ConnectionString = "Driver={Microsoft Text-Treiber (*.txt; *.csv)};dbq=" & srcDataFilePath
        Dim oleConn As New OleDb.OleDbConnection
        ' Template with placeholders, filled in only on the OLE DB branch.
        Dim srcConnString As String = "Provider=SQLOLEDB.1;Persist Security Info=False;Integrated Security=SSPI;Initial Catalog=[database];Data Source=[server];"

        ' The table is created only when HasConversionTable returns False; nothing is dropped, so
        ' a rerun keeps the rows already stored.
        If Not GlobalMethods.HasConversionTable(sqlConn, "ConversionKey") Then
            Dim sqlCreateTable As String = String.Empty
            Dim sqlCreateCmd As New SqlCommand
            sqlCreateCmd.Connection = sqlConn
            'Create the ConversionKey table...
            sqlCreateTable = "CREATE TABLE ConversionKey ([DocID] int, [DocumentID] varchar(50), [Department] varchar(50), [AttachmentID] varchar(50))"
            ' ConversionKey holds an int DocID beside three varchar(50) identifiers.
            sqlCreateCmd.CommandText = sqlCreateTable
            sqlCreateCmd.ExecuteNonQuery()

            'Create the index...
            sqlCreateTable = "CREATE INDEX idxID ON ConversionKey (DocumentID, DocID)"
            ' The index leads with DocumentID, so lookups by DocumentID alone can use it. The name
            ' idxID is reused on the other tables, which SQL Server allows because index names
            ' need only be unique within one table.
            sqlCreateCmd.CommandText = sqlCreateTable
            sqlCreateCmd.ExecuteNonQuery()
        End If

        'Create the conversion logging tables...
        'Create the Conversion log table if necessary...
        If Not GlobalMethods.HasConversionTable(sqlConn, "ConversionLog") Then
            Dim sqlCreateTable As String = String.Empty
            Dim sqlCreateCmd As New SqlCommand
            sqlCreateCmd.Connection = sqlConn
            'Create the ConversionLog table...
            sqlCreateTable = "CREATE TABLE ConversionLog ([DocNumber] varchar(50), [ConversionSection] varchar(50), [Type] varchar(50), [EventTime] DateTime, " & _
                                "[ActionTaken] varchar(50), [Corrected] bit, [Comment] varchar(255), [OriginalValue] varchar(MAX), [NewValue] varchar(MAX), [Exception] varchar(MAX), [InnerException] varchar(MAX), [DocID] int," & _
                                "[LogId] int IDENTITY(1,1) NOT NULL, " & _
                                " CONSTRAINT [PK_ConversionLog] PRIMARY KEY CLUSTERED ([LogId] ASC))"
            ' LogId is an IDENTITY(1,1) clustered key, so rows are numbered 1, 2, 3 in insert
            ' order. The value and exception columns are varchar(MAX), so long text is stored
            ' without truncation.
            sqlCreateCmd.CommandText = sqlCreateTable
            sqlCreateCmd.ExecuteNonQuery()

            'Create the index...
            sqlCreateTable = "CREATE INDEX idxID ON ConversionLog (DocID, DocNumber)"
            sqlCreateCmd.CommandText = sqlCreateTable
            sqlCreateCmd.ExecuteNonQuery()

            'turn on conversion logging
            GlobalMethods.SetOption("conversion_data_enabled", "yes", sqlConn, Nothing)
            ' This block runs only on the run that creates ConversionLog, so the
            ' conversion_data_enabled option is set to yes once; later runs leave the option as it
            ' stands.
            sqlCreateCmd.Dispose()
        End If

        'Create the Conversion review tables if necessary...
        If Not GlobalMethods.HasConversionTable(sqlConn, "ConvReviewMissingDocsDB") Then
            Dim sqlCreateTable As String = String.Empty
            Dim sqlCreateCmd As New SqlCommand
            sqlCreateCmd.Connection = sqlConn
            'Create the ConvReviewMissingDocsDB table...
            sqlCreateTable = "CREATE TABLE ConvReviewMissingDocsDB ([ID] int IDENTITY(1,1) NOT NULL, [DocNumber] varchar(20), [ExpectedNextDocNumber] varchar(20), [NextDocNumber] varchar(20), [Book] varchar(30), [Page] varchar(10), [VolCert] varchar(10), [DocID] int, [DepartmentID] int, [RecordingDate] datetime CONSTRAINT [PK_ConvReviewMissingDocsDB] PRIMARY KEY CLUSTERED([ID] ASC))"
            ' ID is an identity clustered key; the document number columns are varchar(20),
            ' narrower than the varchar(50) DocNumber of ConversionLog.
            sqlCreateCmd.CommandText = sqlCreateTable
            sqlCreateCmd.ExecuteNonQuery()

            'Create the index...
            sqlCreateTable = "CREATE INDEX idxID ON ConvReviewMissingDocsDB (DocID, DocNumber, RecordingDate)"
            sqlCreateCmd.CommandText = sqlCreateTable
            sqlCreateCmd.ExecuteNonQuery()
            sqlCreateCmd.Dispose()
        End If


        ' Both settings are undone in Finally, so the form is re-enabled even when a section
        ' throws.
        Me.Cursor = Cursors.WaitCursor
        Me.SetFormState(False)

        Try
            ' With "C:\Logs" the file becomes "C:\Logs\ConversionLog.txt"; without the added
            ' backslash it would be "C:\LogsConversionLog.txt".
            If Not logPath.EndsWith("\") Then logPath &= "\"

            ' FileMode.Create truncates an existing file, so each run's text log replaces the
            ' previous one.
            mLogFileFileStream = New IO.FileStream(logPath & "ConversionLog.txt", IO.FileMode.Create)
            mLogFileStreemWriter = New IO.StreamWriter(mLogFileFileStream)

            ' Run-level rows pass DocID 0 and empty strings.
            ' EventType.Start_Conversion.ToString().Replace("_", " ") yields "Start Conversion",
            ' and every section row below uses the same underscore-to-space pattern.
            GlobalMethods.WriteConversionLog(0, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, "Begin conversion", ConversionSections.Conversion.ToString(), EventType.Start_Conversion.ToString().Replace("_", " "))
            Me.WriteLogEntry("Begin conversion [" & Now.ToShortDateString() & " " & Now.ToLongTimeString() & "]")

            ' Typed Object so that one variable can carry either an OleDbConnection or an
            ' OdbcConnection into every Convert section call.
            Dim srcDbConn As Object

            If Me.radDb.Checked = True Then
                srcDbConn = oleConn
                ' With srcServer "OLD1" and srcData "Records", the result ends "Initial
                ' Catalog=Records;Data Source=OLD1;".
                srcConnString = Replace(Replace(srcConnString, "[database]", srcData), "[server]", srcServer)
                oleConn.ConnectionString = srcConnString
                oleConn.Open()
            Else
                srcDbConn = odbcConn
                ' The ODBC connection string is set here as well as at its creation, so it holds
                ' the value of srcDataFilePath at this point.
                odbcConn.ConnectionString = "Driver={Microsoft Text-Treiber (*.txt; *.csv)};dbq=" & srcDataFilePath
                odbcConn.Open()
            End If

            ' Sections run in this fixed order: instruments, subdivisions, customers, documents,
            ' parties, legals, related docs, images. An exception in one skips every later section
            ' and the End conversion row, and the Finally below still runs.
            If Me.chkInst.Checked = True Then
                GlobalMethods.WriteConversionLog(0, "", "", "", "", "", "Converting Instruments", ConversionSections.Instruments.ToString(), EventType.Start_Section.ToString().Replace("_", " "))
                WriteLogEntry("Converting instruments...")
                ConvertInstruments(srcDbConn, sqlConn)
                GlobalMethods.WriteConversionLog(0, "", "", "", "", "", "Finished Instruments", ConversionSections.Instruments.ToString(), EventType.End_Section.ToString().Replace("_", " "))
                WriteLogEntry("Converting instruments...")
            End If


            If Me.chkSubdiv.Checked = True Then
                ' Subdivisions and customers are both logged under ConversionSections.Lookups, so
                ' their rows share one section name and differ only in their text.
                GlobalMethods.WriteConversionLog(0, "", "", "", "", "", "Converting Subdivisions", ConversionSections.Lookups.ToString(), EventType.Start_Section.ToString().Replace("_", " "))
                WriteLogEntry("Converting subdivisions...")
                ConvertSubdivisions(srcDbConn, sqlConn)
                GlobalMethods.WriteConversionLog(0, "", "", "", "", "", "Finished Subdivisions", ConversionSections.Lookups.ToString(), EventType.End_Section.ToString().Replace("_", " "))
                WriteLogEntry("Converting subdivisions...")
            End If

            ' Only database log rows are written for customers; no line for this section goes to
            ' the text log.
            If Me.chkCust.Checked = True Then
                'Convert customers here.
                GlobalMethods.WriteConversionLog(0, "", "", "", "", "", "Converting Customers", ConversionSections.Lookups.ToString(), EventType.Start_Section.ToString().Replace("_", " "))
                ConvertCustomers(srcDbConn, sqlConn)
                GlobalMethods.WriteConversionLog(0, "", "", "", "", "", "Finished Customers", ConversionSections.Lookups.ToString(), EventType.End_Section.ToString().Replace("_", " "))
            End If

            ' Documents are logged under ConversionSections.Documents, and the text log gets a
            ' line before the section starts but none after it ends.
            If Me.chkDocs.Checked = True Then
                'Convert Documents here.
                GlobalMethods.WriteConversionLog(0, "", "", "", "", "", "Converting Documents", ConversionSections.Documents.ToString(), EventType.Start_Section.ToString().Replace("_", " "))
                WriteLogEntry("Converting documents...")
                ConvertDocuments(srcDbConn, sqlConn)
                GlobalMethods.WriteConversionLog(0, "", "", "", "", "", "Finished Documents", ConversionSections.Documents.ToString(), EventType.End_Section.ToString().Replace("_", " "))
            End If

            ' Parties follow documents in the fixed order, with their own start and end rows under
            ' ConversionSections.Parties.
            If Me.chkNames.Checked = True Then
                'Convert parties here.
                GlobalMethods.WriteConversionLog(0, "", "", "", "", "", "Converting Parties", ConversionSections.Parties.ToString(), EventType.Start_Section.ToString().Replace("_", " "))
                WriteLogEntry("Converting parties...")
                ConvertParties(srcDbConn, sqlConn)
                GlobalMethods.WriteConversionLog(0, "", "", "", "", "", "Finished Parties", ConversionSections.Parties.ToString(), EventType.End_Section.ToString().Replace("_", " "))
            End If

            ' Legals come after parties in the fixed order and are logged under
            ' ConversionSections.Legals.
            If Me.chkLegal.Checked = True Then
                'Convert legals here.
                GlobalMethods.WriteConversionLog(0, "", "", "", "", "", "Converting Legals", ConversionSections.Legals.ToString(), EventType.Start_Section.ToString().Replace("_", " "))
                WriteLogEntry("Converting legals...")
                ConvertLegals(srcDbConn, sqlConn)
                GlobalMethods.WriteConversionLog(0, "", "", "", "", "", "Finished Legals", ConversionSections.Legals.ToString(), EventType.End_Section.ToString().Replace("_", " "))
            End If

            If Me.chkPartyAddress.Checked = True Then
            End If

            ' Related docs come after legals in the fixed order and are logged under
            ' ConversionSections.Related.
            If Me.chkRelated.Checked = True Then
                'Convert related docs here.
                GlobalMethods.WriteConversionLog(0, "", "", "", "", "", "Converting Related Docs", ConversionSections.Related.ToString(), EventType.Start_Section.ToString().Replace("_", " "))
                WriteLogEntry("Converting related docs...")
                ConvertRelatedDocs(srcDbConn, sqlConn)
                GlobalMethods.WriteConversionLog(0, "", "", "", "", "", "Finished Related Docs", ConversionSections.Related.ToString(), EventType.End_Section.ToString().Replace("_", " "))
            End If

            If Me.chkParcel.Checked = True Then
            End If


            ' Images run last of the sections and get their own ConversionSections.Images start
            ' and end rows.
            If Me.chkImages.Checked = True Then
                'Update the document image locations.
                GlobalMethods.WriteConversionLog(0, "", "", "", "", "", "Converting Images", ConversionSections.Images.ToString(), EventType.Start_Section.ToString().Replace("_", " "))
                WriteLogEntry("Converting images...")
                ConvertImages(srcDbConn, sqlConn)
                GlobalMethods.WriteConversionLog(0, "", "", "", "", "", "Finished Images", ConversionSections.Images.ToString(), EventType.End_Section.ToString().Replace("_", " "))
            End If

            ' Written only when no section threw, so a missing End Conversion row in ConversionLog
            ' marks a run that stopped early.
            GlobalMethods.WriteConversionLog(0, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, "End conversion", ConversionSections.Conversion.ToString, EventType.End_Conversion.ToString().Replace("_", " "))
            ' The two trailing newlines end the text log with a blank line after the closing
            ' timestamp.
            Me.WriteLogEntry("End conversion [" & Now.ToShortDateString & " " & Now.ToLongTimeString & "]" & Environment.NewLine & Environment.NewLine)
        Finally
            ' This part runs whether the run ends or a section throws, so the text log, the form
            ' and the connections are never left held. Close flushes the buffered lines first, and
            ' closing the StreamWriter also closes the FileStream under it; a writer that is
            ' Nothing, or already closed because this run's log file could not be made, is left.
            If Not IsNothing(mLogFileStreemWriter) Then mLogFileStreemWriter.Close()

            Me.Cursor = Cursors.Default
            Me.SetFormState(True)

            ' Both source connections were created with New, and both are closed even though only
            ' one was opened; Close on an ADO.NET connection that was never opened has no effect.
            If Not IsNothing(oleConn) Then
                oleConn.Close()
                oleConn.Dispose()
            End If

            If Not IsNothing(odbcConn) Then
                odbcConn.Close()
                odbcConn.Dispose()
            End If

            ' The destination connection is closed last, after both source connections.
            sqlConn.Close()
            sqlConn.Dispose()
        End Try

        ' Reached only when every section finished; a section's exception has left Convert above.
        Dim s As Status = New Status(0)
        s.UpdateMessage("Conversion complete!", True)

    End Sub

    ''' <summary>
    ''' Picks the OLE DB or ODBC set of test names from radDb, so the radio button should be set
    ''' before this is called. A message box reports which set was applied.
    ''' </summary>
    Public Sub SetTestVaribleValues()
        If radDb.Checked Then
            SetOLEVariables()
            MessageBox.Show("Conversion Variables set with testing values for OLE Connection.")
        Else
            SetODBCVariables()
            MessageBox.Show("Conversion Variables set with testing values for ODBC Connection.")
        End If
    End Sub
    ''' <summary>
    ''' Calls one setter per record group, each assigning table and column names of the OLE DB
    ''' source layout to shared variables that keep those values until something assigns them again.
    ''' </summary>
    Public Sub SetOLEVariables()
        SetOLELookupVariables()
        SetOLEDocumentVariables()
        SetOLEPartyVariables()
        SetOLELegalVariables()
        SetOLERelatedVariables()
        SetOLEImageVariables()
        SetOLEMarriageVariables()
        SetOLEBirthVariables()
        SetOLEDeathVariables()
        SetOLEBrandVariables()
        SetOLEOtherVariables()

    End Sub
    Public Sub SetOLELookupVariables()
        ' The brackets are needed because the table name contains a hyphen. Both
        ' instrumentCodeField and instrumentNameField name the Code column, so code and name are
        ' read from the same value.
        instrumentsTable = "[Codes-Docs]"
        instrumentCodeField = "Code"
        instrumentNameField = "Code"
        ' Subdivision and customer names are left empty in this layout.
        subdivisionsTable = ""
        subdivNameField = ""
        subdivCodeField = ""
        subdivDescField = ""
        customersTable = ""

    End Sub
    Public Sub SetOLEDocumentVariables()
        ' All document fields map columns of the General table.
        documentsTable = "General"
        docInstNameField = ""
        docInstCodeField = "Type"
        docBookField = "Book"
        docPageField = "Page"
        docVolField = ""
        ' The column name Doc# holds a # sign. Key serves as both the backup document number and
        ' the link key, and the same Key column name is also used by parties, legals and related
        ' docs.
        sDocNumberField = "Doc#"
        sBackupDocNumberField = "Key"
        sDocLinkKeyField = "Key"
        recordDateMMDDField = "RecDate"
        recordTimeField = ""
        recordTimeAorP = ""
        documentDateField = "SignDate"
        pagesField = "Pages"
        createByField = ""
        createDateTimeField = ""
        modifiedDateTimeField = "LastModDate"
        feeField = ""
        considerationField = ""
        mortgageAmountField = ""
        docCustomerIdField = ""
        receiveFromField = ""
        returnToField = ""
        ' Three address lines plus city, state and zip map to separate columns, while
        ' returnToField, the name, is left empty.
        returnAdd1Field = "Address1"
        returnAdd2Field = "Address2"
        returnAdd3Field = "Address3"
        returnCityField = "City"
        returnStateField = "State"
        returnZipField = "Zip"
        returnDateField = "ReturnDate"
        docNotesField = ""
        docNote1Field = ""
        docNote2Field = ""
        docNote3Field = ""
        uccDescField = ""
        fileNumberField = ""
        docTitleNumberField = ""
        releasedByField = ""
        expirationDateField = ""
        validatedDateField = ""
        voidField = ""
        eRecordedField = ""
    End Sub
    Public Sub SetOLEPartyVariables()
        ' Grantors, grantees and all parties come from one Parties table. They are told apart by
        ' the PT column, where the value "1" marks a grantor and "2" a grantee.
        grantorsTable = "Parties"
        granteesTable = "Parties"
        partiesTable = "Parties"
        sPartyDocKeyField = "Key"
        sPartyTypeField = "PT"
        sPartyNameField = "Name"
        sPartySortField = ""
        sGrantorType = "1"
        ' Grantor and grantee names both map to the Name column, the same column as
        ' sPartyNameField; their address fields are left empty.
        sGrantorNameField = "Name"
        sGrantorAddress1Field = ""
        sGrantorAddress2Field = ""
        sGrantorAddress3Field = ""
        sGrantorCityField = ""
        sGrantorStateField = ""
        sGrantorZipField = ""
        sGranteeType = "2"
        sGranteeNameField = "Name"
        sGranteeAddress1Field = ""
        sGranteeAddress2Field = ""
        sGranteeAddress3Field = ""
        sGranteeCityField = ""
        sGranteeStateField = ""
        sGranteeZipField = ""

    End Sub
    Public Sub SetOLELegalVariables()
        ' Legal rows link to documents through Key. The mapping is not one to one by name: the lot
        ' value comes from GovUnit, the subdivision from Plat and the abstract number from Parcel.
        legalsTable = "Properties"
        parcelsTable = ""
        legalDocKeyField = "Key"
        legalCityField = ""
        legalSubdivisionField = "Plat"
        legalBlockField = "Block"
        legalLotField = "GovUnit"
        legalTwpField = "Town"
        legalRgeField = "Range"
        legalSecField = "Section"
        legalNotesField = ""
        legal1Field = ""
        legal2Field = ""
        legal3Field = ""
        legalPageField = ""
        legalAbstractNumberField = "Parcel"
        legalSurveyNameField = ""
        legalSortOrderField = ""

    End Sub
    Public Sub SetOLERelatedVariables()
        ' Related documents link through Key and hold a single book and page pair; no document
        ' number or volume column is named.
        relatedDocsTable = "Referrals"
        relatedDocKeyField = "Key"
        relatedDocNumField = ""
        relatedBook1Field = "Book"
        relatedPage1Field = "Page"
        relatedVolField = ""
    End Sub
    Public Sub SetOLEImageVariables()
        ' No image table or image columns are mapped; only the folder names below are set.
        imagesTable = ""
        sImageDocumentNumField = ""
        sImageBookField = ""
        sImagePageField = ""
        sImagelocation1Field = ""
        sImageFileField = ""
        sImagePageNumberField = ""

        realPropertySourceImageFolder = "Real Property"
        birthSourceImageFolder = "Births Index"
        brandsSourceImageFolder = "Brands"
        ' Unlike the source folder names, this destination folder name ends with a backslash.
        brandsDestFolder = "MB\"
        deathSourceImageFolder = "Deaths Index"
        marriagesSourceImageFolder = "Marriages"
    End Sub
    Public Sub SetOLEMarriageVariables()
        ' Document-level marriage fields map columns of MarriageRecords, such as LicenseNumber,
        ' ApplicationDate and CeremonyDate.
        marriageLicensesTable = "MarriageRecords"
        marriageDocBookField = "Book"
        marriageDocPageField = "Page"
        marriageDocVolField = ""
        marriageLicenseNumberField = "LicenseNumber"
        marriageAppDateField = "ApplicationDate"
        marriageDateField = "CeremonyDate"
        marriageStatusField = ""
        marriageCeremonyCityField = "CeremonyCity"
        marriageCeremonyCountyField = "CeremonyCounty"
        marriageCeremonyStateField = ""
        marriageReturnedDateField = ""
        marriageRetunedByField = ""
        marriageRetunedByTitleField = ""
        marriageResidenceStreetField = ""
        marriageResidenceCityField = ""
        marriageResidenceStateField = ""
        marriageResidenceZipField = ""
        marriageIssuedDateField = ""
        marriageIssuedByField = ""
        marriageIssuedByCountyField = ""
        marriageIssuedByTitleField = ""
        marriageLocationField = ""
        marriageRecordedDateField = "DateRecorded"
        marriageRecordedByField = ""
        marriageRecordedByTitleField = ""
        marriageMailtoStreetField = ""
        marriageMailToCityField = ""
        marriageMailToStateField = ""
        marriageMailToZipField = ""
        ' CeremonyPerformedBy is mapped both here and as marriageOfficientNameField below, so one
        ' column feeds both fields.
        marriagePerformedByField = "CeremonyPerformedBy"
        marriageTypeField = "CeremonyType"
        marriageFiveDayWaiverField = ""
        marriageHadCouncelingField = ""
        marriageAreApplicantsRelatedField = ""
        marriageHowRelatedField = ""
        marriageDocReceivedFromField = ""
        marriageDocPagesField = ""
        marriageDocNotesField = ""

        'Party ---------------------------------------------------------------------
        marriageBrideTable = ""
        ' Neither party table is named. The first party's fields take columns with the Groom
        ' prefix, and the second party's fields further down take the Bride prefix.
        marriageGroomTable = ""
        marriagePartyFirstNameField = ""
        marriagePartyMiddleNameField = ""
        marriagePartyLastNameField = "GroomName"
        marriagePartySuffixNameField = "GroomSuffix"
        marriagePartyAltFirstNameField = ""
        marriagePartyAltMiddleNameField = ""
        marriagePartyAltLastNameField = ""
        marriagePartySSNField = "GroomSSN"
        marriagePartyProofTypeIDField = ""
        marriagePartyProofDescriptionField = ""
        marriagePartyRaceIDField = "GroomRace"
        ' Date of birth, birthplace, marriage count and the end date and reason of a prior
        ' marriage each come from their own Groom column.
        marriagePartyDOBField = "GroomDOB"
        marriagePartyBirthNameField = ""
        marriagePartyMaidenNameField = ""
        marriagePartyPOBField = ""
        marriagePartyBirthplaceField = "GroomBirthplace"
        marriagePartyMarriageCountField = "GroomMarriageCount"
        marriagePartyPrevMarriageLocationField = ""
        marriagePartyDateEndedField = "GroomMarriageEndDate"
        marriagePartyApproximateEndDateField = ""
        marriagePartyEndReasonIDField = "GroomMarriageEndReason"
        ' Residence maps street, city, state and county, with zip left empty; college and
        ' education years map two separate columns.
        marriagePartyStreetField = "GroomAddress"
        marriagePartyCityField = "GroomCity"
        marriagePartyStateField = "GroomState"
        marriagePartyZipField = ""
        marriagePartyResidenceCountyField = "GroomCounty"
        marriagePartyCollegeField = "GroomCollegeYears"
        marriagePartyEducationField = "GroomEduYears"
        marriagePartyHasFelonyConvictionField = ""
        marriagePartyFelonyLocationField = ""
        marriagePartyCourtTypeField = "" 'maybe a split of CourtType
        marriagePartyPreviousPartnerField = "" 'may be in EndReason
        marriagePartyClassificationField = ""
        marriagePartyGenderField = ""
        marriagePartyProofAgeField = ""
        marriagePartyRelatedToApplicantField = ""
        marriagePartyDelinquentSupportField = ""
        marriagePartyDivorcedLast30Field = ""
        marriagePartyEmailAddressField = ""
        marriagePartyTelephoneField = ""
        marriagePartyBirthCountyField = ""
        marriagePartyBirthCityField = ""
        marriagePartyEitherMarriedField = ""
        marriagePartyVoluntaryContributionField = ""
        marriagePartyOtherMarriedField = ""
        marriagePartyIsFirstMarriageField = ""

        'Party 2 -----------------------------------------------------------------------------------
        marriageParty2FirstNameField = ""
        marriageParty2MiddleNameField = ""
        ' The second party takes only a last name from BrideName; first, middle and suffix are
        ' left empty.
        marriageParty2LastNameField = "BrideName"
        marriageParty2SuffixNameField = ""
        marriageParty2AltFirstNameField = ""
        marriageParty2AltMiddleNameField = ""
        marriageParty2AltLastNameField = ""
        marriageParty2SSNField = "BrideSSN"
        marriageParty2ProofTypeIDField = ""
        marriageParty2ProofDescriptionField = ""
        marriageParty2RaceIDField = "BrideRace"
        marriageParty2DOBField = "BrideDOB"
        marriageParty2BirthNameField = ""
        ' The bride's maiden name has its own column, while the matching first-party field is
        ' empty.
        marriageParty2MaidenNameField = "BrideMaidenName"
        marriageParty2POBField = ""
        marriageParty2BirthplaceField = "BrideBirthPlace"
        marriageParty2MarriageCountField = "BrideMarriageCount"
        marriageParty2PrevMarriageLocationField = ""
        marriageParty2DateEndedField = "BrideMarriageDateEnded"
        marriageParty2ApproximateEndDateField = ""
        marriageParty2EndReasonIDField = "BrideMarriageEndReason"
        marriageParty2StreetField = "BrideAddress"
        marriageParty2CityField = "BrideCity"
        marriageParty2StateField = "BrideState"
        marriageParty2ZipField = ""
        marriageParty2ResidenceCountyField = "BrideCounty"
        marriageParty2CollegeField = "BrideCollegeYears"
        marriageParty2EducationField = "BrideEduYears"
        MarriageParty2HasFelonyConvictionField = ""
        MarriageParty2FelonyLocationField = ""
        MarriageParty2CourtTypeField = "" 'maybe a split of CourtType
        marriageParty2PreviousPartnerField = "" 'may be in EndReason
        marriageParty2ClassificationField = ""
        marriageParty2GenderField = ""
        marriageParty2ProofAgeField = ""
        marriageParty2RelatedToApplicantField = ""
        marriageParty2DelinquentSupportField = ""
        marriageParty2DivorcedLast30Field = ""
        marriageParty2EmailAddressField = ""
        marriageParty2TelephoneField = ""
        marriageParty2BirthCountyField = ""
        marriageParty2BirthCityField = ""
        marriageParty2EitherMarriedField = ""
        marriageParty2VoluntaryContributionField = ""
        marriageParty2OtherMarriedField = ""
        marriageParty2IsFirstMarriageField = ""

        'Mother Info------------------------------------------------------------------------
        marriagePartyMotherFullNameField = "GroomMotherName"
        ' For each parent only a full name and a birthplace column are mapped; the split name
        ' parts and address fields stay empty.
        marriagePartyMotherFirstNameField = ""
        marriagePartyMotherMiddleNameField = ""
        marriagePartyMotherLastNameField = ""
        marriagePartyMotherMaidenNameField = ""
        marriagePartyMotherPOBField = "GroomMotherBirthplace"
        marriagePartyMotherLocationField = ""
        marriagePartyMotherAddressField = ""
        marriagePartyMotherCityField = ""
        marriagePartyMotherStateField = ""
        marriagePartyMotherZipField = ""

        'Father Info ---------------------------------------------------------------------
        marriagePartyFatherFullNameField = "GroomFatherName"
        marriagePartyFatherFirstNameField = ""
        marriagePartyFatherMiddleNameField = ""
        marriagePartyFatherLastNameField = ""
        marriagePartyFatherMaidenNameField = ""
        marriagePartyFatherPOBField = "GroomFatherBirthplace"
        marriagePartyFatherLocationField = ""
        marriagePartyFatherAddressField = ""
        marriagePartyFatherCityField = ""
        marriagePartyFatherStateField = ""
        marriagePartyFatherZipField = ""

        'Mother Info 2 ------------------------------------------------------------------
        marriageParty2MotherFullNameField = "BrideMotherName"
        ' The bride's parents follow the same pattern: BrideMotherName and BrideFatherName give
        ' the full name, and a matching birthplace column is set.
        marriageParty2MotherFirstNameField = ""
        marriageParty2MotherMiddleNameField = ""
        marriageParty2MotherLastNameField = ""
        marriageParty2MotherMaidenNameField = ""
        marriageParty2MotherPOBField = "BrideMotherBirthplace"
        marriageParty2MotherLocationField = ""
        marriageParty2MotherAddressField = ""
        marriageParty2MotherCityField = ""
        marriageParty2MotherStateField = ""
        marriageParty2MotherZipField = ""

        'Father Info 2------------------------------------------------------------------
        marriageParty2FatherFullNameField = "BrideFatherName"
        marriageParty2FatherFirstNameField = ""
        marriageParty2FatherMiddleNameField = ""
        marriageParty2FatherLastNameField = ""
        marriageParty2FatherMaidenNameField = ""
        marriageParty2FatherPOBField = "BrideFatherBirthPlace"
        marriageParty2FatherLocationField = ""
        marriageParty2FatherAddressField = ""
        marriageParty2FatherCityField = ""
        marriageParty2FatherStateField = ""
        marriageParty2FatherZipField = ""

        'Witness1-----------------------------------------------------------------------
        marriageWitness1NameField = "Witness1Name"
        ' Each witness maps a single full-name column plus city and state; split names, address,
        ' county, zip and phone stay empty.
        marriageWitness1FirstNameField = ""
        marriageWitness1LastNameField = ""
        marriageWitness1AddressField = ""
        marriageWitness1CityField = "Witness1City"
        marriageWitness1CountyField = ""
        marriageWitness1StateField = "Witness1State"
        marriageWitness1ZipField = ""
        marriageWitness1PhoneField = ""

        'Witness2-----------------------------------------------------------------------
        marriageWitness2NameField = "Witness2Name"
        marriageWitness2FirstNameField = ""
        marriageWitness2LastNameField = ""
        marriageWitness2AddressField = ""
        marriageWitness2CityField = "Witness2City"
        marriageWitness2CountyField = ""
        marriageWitness2StateField = "Witness2State"
        marriageWitness2ZipField = ""
        marriageWitness2PhoneField = ""

        'Officient--------------------------------------------------------------------------
        marriageOfficientNameField = "CeremonyPerformedBy"
        marriageOfficientFirstNameField = ""
        marriageOfficientFirstNameField = ""
        marriageOfficientLastNameField = ""
        ' The officiant's title and full address map PerformedBy columns, while county,
        ' credentials and phone stay empty.
        marriageOfficientTitleField = "PerformedByTitle"
        marriageOfficientAddressField = "PerformedByAddress"
        marriageOfficientCityField = "PerformedByCity"
        marriageOfficientCountyField = ""
        marriageOfficientStateField = "PerformedByState"
        marriageOfficientZipField = "PerformedByZip"
        marriageOfficientCredentialsField = ""
        marriageOfficientPhoneField = ""
    End Sub

 End Class
