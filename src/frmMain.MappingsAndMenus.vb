' Maps table and column names from two kinds of source data onto the form's shared mapping fields,
' and handles the menu and button actions that report on or test the destination database. The
' SetOLE* methods and the setODBC* methods write the same birth, death, brand and other fields, so
' whichever group runs last decides the names. Later import code then reads those names. Each
' report method builds an integrated-security SQL Server connection string from the destination
' server and database text boxes, opens it, and hands it to a GlobalMethods routine. It shows a
' wait cursor while that routine runs, then restores the cursor and closes the connection in a
' Finally block. The connection-check menu items open and close a connection only to tell the user
' whether it worked.
Imports System.Data.OleDb
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Xml.XPath

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Folder picker used by btnImageBrowse_Click. Its chosen path is written into txtSrcImages.
    ''' </summary>
    Friend WithEvents dlgFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents txtSrcImages As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Date entry box. txtDate_Leave rewrites its text through GlobalMethods.AutoFormatDate
    ''' whenever focus leaves it.
    ''' </summary>
    Friend WithEvents txtDate As System.Windows.Forms.TextBox

#Region "ODBC Conversion Methods "
    ''' <summary>
    ''' Assigns the birth table and column names for the OLE source layout. setODBCBirthVariables
    ''' writes the same fields, so calling SetODBCVariables after this replaces these names with its
    ''' own values.
    ''' </summary>
    Public Sub SetOLEBirthVariables()
        birthTable = "BirthRecords"
        birthKeyField = "Key"
        birthLastNameField = "Surname"
        birthFirstNameField = "FirstName"
        birthMiddleNameField = "MiddleName"
        birthDOBField = "BirthDate"
        birthFatherNameField = "FatherName"
        birthMotherNameField = "MotherName"
        birthSexField = "Sex"
        birthRaceField = "Race"
        birthAmendmentField = "Amendment"
        birthImageKeyField = "ImageKey"
        birthDODField = "DeceasedDate"
        birthPrintCountField = ""
        birthStolenField = "Stolen"
        birthImageFlagField = ""
        birthCertNumField = "CertificateNo"
        birthCountyField = "BirthCounty"
        birthCityField = "BirthCity"
        birthAlertField = ""
        birthAlertMsgField = ""
        birthRecNumField = "RecordNo"
        birthDocTypeField = "Document"
        birthDateEnteredField = "DateEntered"
        birthDocBookField = "Book"
        birthDocPageField = "Page"
        birthDocVolCertField = "Volume"
        birthDocFileNumberField = ""
        birthDocReturnDateField = ""
        birthDocReturnToField = ""
        birthDocReturnAddress1Field = ""
        birthDocReturnAddress2Field = ""
        birthDocReturnCityField = ""
        birthDocReturnStateField = ""
        birthDocReturnZipField = ""
        birthDocReceivedFromField = ""
        birthDocCommentsField = "Comments"
    End Sub

    ''' <summary>
    ''' Assigns the death table and column names for the OLE source layout. Both deathLastNameField
    ''' and the other name fields are overwritten if setODBCDeathVariables runs afterwards.
    ''' </summary>
    Public Sub SetOLEDeathVariables()
        deathTable = "DeathRecords"
        deathLastNameField = "DeceasedLastName"
        deathFirstNameField = "FirstName"
        deathMiddleNameField = "MiddleName"
        deathRecDateField = "DateEntered"
        deathSexField = "Sex"
        deathRaceField = "Race"
        deathFatherNameField = "FatherName"
        deathMotherNameField = "MotherName"
        deathImageKeyField = "ImageKey"
        deathAmendmentField = "Amendment"
        deathDODField = "DateOfDeath"
        deathSSNField = "SocialSecurityNumber"
        deathDOBField = "DateOfBirth"
        deathCertNumField = "CertificateNo"
        deathFullNameField = "FullName"
        deathImageFlgField = ""
        deathDisinterDateField = "DisentermentDate"
        deathImageFlg2Field = ""
        deathImageKey2Field = ""
        deathYearsField = "Years"
        deathMonthsField = "Month"
        deathHrsField = "Hours"
        deathMinsField = "Minutes"
        deathCityField = "CityOfDeath"
        deathPlaceField = "PlaceOfDeath"
        deathCountyField = "CountyOfDeath"
        deathCemetaryField = "Cemetary"
        deathPlotField = "Plot"
        deathOccupationField = "Occupation"
        deathAddressField = "Address"
        deathInformantField = "Informant"
        deathMaidenNameField = "MaidenName"
        deathDocNumField = ""
        ' This second assignment to deathRecDateField replaces the "DateEntered" value set earlier
        ' in this method, so the field holds an empty string when the method returns.
        deathRecDateField = ""
        deathDocBookField = "Book"
        deathDocPageField = "Page"
        deathDocVolCertField = "Volume"
        deathDocTypeField = "Document"
        deathDocFileNumberField = ""
        deathDocReturnDateField = ""
        deathDocReturnToField = ""
        deathDocReturnAddress1Field = ""
        deathDocReturnAddress2Field = ""
        deathDocReturnCityField = ""
        deathDocReturnStateField = ""
        deathDocReturnZipField = ""
        deathDocPagesField = ""
        deathDocReceivedFromField = ""
        deathCommentsField = "Comments"
    End Sub

    ''' <summary>
    ''' Sets every brand mapping field, including brandsTable and brandsSourceFolder, to an empty
    ''' string for the OLE layout. setODBCBrandVariables gives many of the same fields real column
    ''' names.
    ''' </summary>
    Public Sub SetOLEBrandVariables()
        brandsTable = ""
        brandsDocNumField = ""
        brandsIdField = ""
        brandsInstrumentTypeName = ""
        brandsSourceFolder = ""
        brandsFileDateField = ""
        brandsBookField = ""
        brandsPageField = ""
        brandsVolCertField = ""
        brandsPagesField = ""
        brandsDocumentDateField = ""
        brandsValidationDateField = ""
        brandsOwnerNameField = ""
        brandsReturnToField = ""
        brandsReturnAdd1Field = ""
        brandsReturnAdd2Field = ""
        brandsReturnAdd3Field = ""
        brandsReturnCityField = ""
        brandsReturnStateField = ""
        brandsReturnZipField = ""
        brandsReturnDateField = ""
        brandsFeeField = ""
        brandsPhoneField = ""
        brandsEmailField = ""
        brandsAgentNameField = ""
        brandsCommentsField = ""
        brandsCustomFieldGroupName = ""
        brandsBrandNameField = ""
        brandsNameCustomFieldName = ""
        brandsLetterFieldName = ""
        brandsLetterCustomFieldName = ""
        brandsNumbersFieldName = ""
        brandsNumberCustomFieldName = ""
        brandsCharacterFieldName = ""
        brandsCharacterCustomFieldName = ""
        brandsRanchFieldName = ""
        brandsRanchCustomFieldName = ""
        brandsTransferredToFieldName = ""
        brandsTransferredToCustomFieldName = ""
        brandsTransferredFromFieldName = ""
        brandsTransferredFromCustomFieldName = ""
        brandsFileDateCustomFieldName = ""
        brandsTransferDateField = ""
        brandsTransferDateCustomField = ""
        brandsAnimalTypeField = ""
        brandsAnimalTypeCustomField = ""
        brandsAnimalSexField = ""
        brandsAnimalSexCustomField = ""
        brandsEarMarkField = ""
        brandsEarMarkCustomField = ""
        brandsSide1Field = ""
        brandsSide1CustomField = ""
        brandsSide2Field = ""
        brandsSide2CustomField = ""
        brandsLocation1FieldName = ""
        brandsLocation1CustomFieldName = ""
        brandsLocation2FieldName = ""
        brandsLocation2CustomFieldName = ""
    End Sub

    ''' <summary>
    ''' Sets the military discharge, titles and historical index table and column fields to empty
    ''' strings. The assignments match setODBCOtherVariables line for line.
    ''' </summary>
    Public Sub SetOLEOtherVariables()
        militaryDischargeTable = ""
        titlesTable = ""
        historicalIndexTable = ""
        sHIListingNameFromField = ""
        sHIListingNameToField = ""
        sHIImagePathField = ""
        sHIFileNameField = ""
        sHIPageNumberField = ""
        sHIParentField = ""
    End Sub

    ''' <summary>
    ''' Runs every ODBC mapping setter in a fixed order: lookup, document, party, legal, related,
    ''' image and marriage, then birth, death, brand and other. Because the birth, death, brand and
    ''' other setters overwrite the same fields as the SetOLE* methods, calling this after any
    ''' SetOLE* method replaces the OLE names.
    ''' </summary>
    Public Sub SetODBCVariables()

        'These are used to set the appropriate values for the ODBC
        'tables.

        'Unique for real estate and marriages:
        setODBCLookUpVariables()
        setODBCDocumentVariables()
        setODBCPartyVariables()
        setODBCLegalVariables()
        setODBCRelatedVariables()
        setODBCImageVariables()
        setODBCMarriageVariables()

        'Unique for birth, death, and Brands
        setODBCBirthVariables()
        ' The death setter runs after setODBCImageVariables. Both set death-related names: the
        ' image setter sets deathImagesTable, and this one sets deathTable, both to the same text
        ' file name.
        setODBCDeathVariables()
        setODBCBrandVariables()
        setODBCOtherVariables()
    End Sub

    ''' <summary>
    ''' Sets the lookup-table mappings for instruments, subdivisions and customers. Only the
    ''' instrument code and name fields receive a column name.
    ''' </summary>
    Public Sub setODBCLookUpVariables()
        instrumentsTable = ""
        instrumentCodeField = "Code"
        ' Code and name are both read from the same "Code" column, so any lookup keyed on either
        ' field sees the same value.
        instrumentNameField = "Code"
        subdivisionsTable = ""
        subdivNameField = ""
        subdivCodeField = ""
        subdivDescField = ""
        customersTable = ""

    End Sub

    ''' <summary>
    ''' Sets the document-level column names used for real estate and marriages, along with
    ''' defaultRecordDate. Every field except defaultRecordDate and feeField is assigned an empty
    ''' string.
    ''' </summary>
    Public Sub setODBCDocumentVariables()
        documentsTable = ""
        docInstNameField = ""
        docInstCodeField = ""
        docBookField = ""
        docPageField = ""
        docVolField = ""
        defaultRecordDate = "1/1/1800"
        sDocNumberField = ""
        sBackupDocNumberField = ""
        recordDateMMDDField = ""
        docCustomerIdField = ""
        documentDateField = ""
        createDateTimeField = ""
        modifiedDateTimeField = ""
        recordTimeField = ""
        recordTimeAorP = ""
        receiveFromField = ""
        returnToField = ""
        returnAdd1Field = ""
        returnAdd2Field = ""
        returnAdd3Field = ""
        returnCityField = ""
        returnStateField = ""
        returnZipField = ""
        returnDateField = ""
        uccDescField = ""
        fileNumberField = ""
        docTitleNumberField = ""
        releasedByField = ""
        expirationDateField = ""
        mortgageAmountField = ""
        validatedDateField = ""
        createByField = ""
        considerationField = ""
        docNotesField = ""
        docNote1Field = ""
        docNote2Field = ""
        docNote3Field = ""
        pagesField = ""
        voidField = ""
        ' The fee is the only document column given a name here. It reads from "Fee1".
        feeField = "Fee1"
        eRecordedField = ""


    End Sub

    ''' <summary>
    ''' Sets the grantor, grantee and combined party table and column names, all as empty strings.
    ''' </summary>
    Public Sub setODBCPartyVariables()

        grantorsTable = ""
        granteesTable = ""
        partiesTable = ""
        sPartyTypeField = ""
        sPartyNameField = ""
        sPartySortField = ""
        sGrantorNameField = ""
        sGrantorAddress1Field = ""
        sGrantorAddress2Field = ""
        sGrantorAddress3Field = ""
        sGrantorCityField = ""
        sGrantorStateField = ""
        sGrantorZipField = ""
        sGranteeNameField = ""
        sGranteeAddress1Field = ""
        sGranteeAddress2Field = ""
        sGranteeAddress3Field = ""
        sGranteeCityField = ""
        sGranteeStateField = ""
        sGranteeZipField = ""

    End Sub

    ''' <summary>
    ''' Sets the legal description and parcel table and column names, all as empty strings.
    ''' </summary>
    Public Sub setODBCLegalVariables()

        legalsTable = ""
        parcelsTable = ""
        legalDocKeyField = ""
        legalCityField = ""
        legalSubdivisionField = ""
        legalBlockField = ""
        legalLotField = ""
        legalTwpField = ""
        legalRgeField = ""
        legalSecField = ""
        legalNotesField = ""
        legal1Field = ""
        legal2Field = ""
        legal3Field = ""
        legalPageField = ""
        legalAbstractNumberField = ""
        legalSurveyNameField = ""
        legalSortOrderField = ""

    End Sub

    ''' <summary>
    ''' Sets the related-document table and its key, book, page, document number and volume columns,
    ''' all as empty strings.
    ''' </summary>
    Public Sub setODBCRelatedVariables()


        relatedDocsTable = ""
        relatedDocKeyField = ""
        relatedBook1Field = ""
        relatedDocNumField = ""
        relatedPage1Field = ""
        relatedVolField = ""


    End Sub

    ''' <summary>
    ''' Sets the image table and column names, and the source image folder names for each record
    ''' type. The folder names are plain relative names such as "Births" and "Deaths".
    ''' </summary>
    Public Sub setODBCImageVariables()


        imagesTable = ""
        sImageDocumentNumField = ""
        sImageBookField = ""
        sImagePageField = ""
        sImagelocation1Field = ""
        sImageFileField = ""
        sImagePageNumberField = ""
        realPropertySourceImageFolder = "Real Property"

        'Unique for birth and death and brands and marriages

        birthSourceImageFolder = "Births"
        ' brandsSourceImageFolder holds "Brands", the same text that setODBCBrandVariables later
        ' puts in brandsSourceFolder.
        brandsSourceImageFolder = "Brands"
        brandsDestFolder = "MB\"
        ' deathImagesTable points at the same text file that setODBCDeathVariables assigns to
        ' deathTable.
        deathImagesTable = "DeathData.TXT"
        deathSourceImageFolder = "Deaths"
        marriagesSourceImageFolder = "Marriages"

    End Sub

    ''' <summary>
    ''' Maps marriage license columns in the "MarriageData.TXT" text table. It covers the license
    ''' number, dates, return mailing address, document type, and first, middle and last names for
    ''' two parties.
    ''' </summary>
    Public Sub setODBCMarriageVariables()

        marriageLicensesTable = "MarriageData.TXT"
        marriageDocBookField = ""
        marriageDocPageField = ""
        marriageDocVolField = ""
        marriageLicenseNumberField = "DocNumber"
        marriageAppDateField = ""
        marriageDateField = "MarriageDate"
        marriageStatusField = ""
        marriageRecordedDateField = "RecordDate"
        marriageRecordedByField = ""
        marriageRecordedByTitleField = ""
        marriageMailtoStreetField = "ReturnAddr1"
        marriageMailToCityField = "ReturnCity"
        marriageMailToStateField = "ReturnState"
        marriageMailToZipField = "ReturnZip"
        marriagePerformedByField = ""
        marriageTypeField = "DocType"
        marriageDocReceivedFromField = ""
        marriageDocNotesField = ""
        ' The Party1* and Party2* columns feed two separate sets of name fields, one for each
        ' party on the license.
        marriagePartyFirstNameField = "Party1First"
        marriagePartyMiddleNameField = "Party1Middle"
        marriagePartyLastNameField = "Party1Last"
        marriageParty2FirstNameField = "Party2First"
        marriageParty2MiddleNameField = "Party2Middle"
        marriageParty2LastNameField = "Party2Last"

    End Sub

    ''' <summary>
    ''' Points birthTable at the births text table and sets every birth column field to an empty
    ''' string. Some fields, such as birthRecNumField and birthDocTypeField, are assigned twice with
    ''' the same value.
    ''' </summary>
    Public Sub setODBCBirthVariables()
        ' The square brackets let a table name that contains a space be used as a single
        ' identifier in a query.
        birthTable = "[Births Index_DOCS.TXT]"
        birthKeyField = ""
        birthLastNameField = ""
        birthFirstNameField = ""
        birthMiddleNameField = ""
        birthDOBField = ""
        birthFatherNameField = ""
        birthMotherNameField = ""
        birthSexField = ""
        birthRaceField = ""
        birthDocBookField = ""
        birthDocPageField = ""
        birthDocVolCertField = ""
        birthAmendmentField = ""
        birthDateEnteredField = ""
        birthImageKeyField = ""
        birthDODField = ""
        birthDocCommentsField = ""
        birthPrintCountField = ""
        birthStolenField = ""
        birthDocTypeField = ""
        birthImageFlagField = ""
        birthRecNumField = ""
        birthCertNumField = ""
        birthCountyField = ""
        birthCityField = ""
        birthAlertField = ""
        birthAlertMsgField = ""
        birthRecNumField = ""
        birthDocTypeField = ""
        birthDateEnteredField = ""
        birthDocBookField = ""
        birthDocPageField = ""
        birthDocVolCertField = ""
        birthDocFileNumberField = ""
        birthDocReturnDateField = ""
        birthDocReturnToField = ""
        birthDocReturnAddress1Field = ""
        birthDocReturnAddress2Field = ""
        birthDocReturnCityField = ""
        birthDocReturnStateField = ""
        birthDocReturnZipField = ""
        birthDocReceivedFromField = ""
        birthDocCommentsField = ""


    End Sub

    ''' <summary>
    ''' Maps death columns in the "DeathData.TXT" text table: names, death and birth dates,
    ''' certificate number, county, image name, book, page, volume, document type and comments.
    ''' </summary>
    Public Sub setODBCDeathVariables()

        deathTable = "DeathData.TXT"
        deathLastNameField = "LastName"
        deathFirstNameField = "FirstName"
        deathMiddleNameField = "MiddleName"
        deathRecDateField = "RecordDate"
        deathSexField = ""
        deathRaceField = ""
        deathFatherNameField = ""
        deathMotherNameField = ""
        deathImageKeyField = "ImageName"
        deathAmendmentField = ""
        deathDODField = "DeathDate"
        deathSSNField = ""
        deathDOBField = "BirthDate"
        deathCertNumField = "CertNum"
        deathFullNameField = ""
        deathCountyField = "DeathCounty"
        deathCemetaryField = ""
        deathPlotField = ""
        deathOccupationField = ""
        deathAddressField = ""
        deathInformantField = ""
        deathMaidenNameField = ""
        deathDocNumField = ""
        ' This repeat assignment replaces the "RecordDate" value set earlier in this method, so
        ' deathRecDateField is empty when the method returns.
        deathRecDateField = ""
        deathDocBookField = "Book"
        deathDocPageField = "Page"
        deathDocVolCertField = "Volume"
        deathDocTypeField = "DocType"
        deathDocFileNumberField = ""
        deathDocReturnDateField = ""
        deathDocReturnToField = ""
        deathDocReturnAddress1Field = ""
        deathDocReturnAddress2Field = ""
        deathDocReturnCityField = ""
        deathDocReturnStateField = ""
        deathDocReturnZipField = ""
        deathDocPagesField = ""
        deathDocReceivedFromField = ""
        deathCommentsField = "Comments"

    End Sub

    ''' <summary>
    ''' Maps brand columns in the "BrandData.TXT" text table: document number, type, record date,
    ''' page count, owner, return name and address, and remarks. All custom-field and brand-detail
    ''' names are left as empty strings.
    ''' </summary>
    Public Sub setODBCBrandVariables()

        brandsTable = "BrandData.TXT"
        brandsDocNumField = "DocNumber"
        ' The brand id and the document number both come from the "DocNumber" column.
        brandsIdField = "DocNumber"
        brandsInstrumentTypeName = "DocType"
        brandsSourceFolder = "Brands"
        brandsFileDateField = "RecordDate"
        brandsBookField = ""
        brandsPageField = ""
        brandsVolCertField = ""
        brandsPagesField = "NumPages"
        brandsDocumentDateField = ""
        brandsValidationDateField = ""
        brandsOwnerNameField = "Owner"
        brandsReturnToField = "ReturnName"
        brandsReturnAdd1Field = "ReturnAddr1"
        brandsReturnAdd2Field = "ReturnAddr2"
        brandsReturnAdd3Field = ""
        brandsReturnCityField = "ReturnCity"
        brandsReturnStateField = "ReturnState"
        brandsReturnZipField = "ReturnZip"
        brandsReturnDateField = ""
        brandsFeeField = ""
        brandsPhoneField = ""
        brandsEmailField = ""
        brandsAgentNameField = ""
        brandsCommentsField = "Remarks"
        brandsCustomFieldGroupName = ""
        brandsBrandNameField = ""
        brandsNameCustomFieldName = ""
        brandsLetterFieldName = ""
        brandsLetterCustomFieldName = ""
        brandsNumbersFieldName = ""
        brandsNumberCustomFieldName = ""
        brandsCharacterFieldName = ""
        brandsCharacterCustomFieldName = ""
        brandsRanchFieldName = ""
        brandsRanchCustomFieldName = ""
        brandsTransferredToFieldName = ""
        brandsTransferredToCustomFieldName = ""
        brandsTransferredFromFieldName = ""
        brandsTransferredFromCustomFieldName = ""
        brandsFileDateCustomFieldName = ""
        brandsTransferDateField = ""
        brandsTransferDateCustomField = ""
        brandsAnimalTypeField = ""
        brandsAnimalTypeCustomField = ""
        brandsAnimalSexField = ""
        brandsAnimalSexCustomField = ""
        brandsEarMarkField = ""
        brandsEarMarkCustomField = ""
        brandsSide1Field = ""
        brandsSide1CustomField = ""
        brandsSide2Field = ""
        brandsSide2CustomField = ""
        brandsLocation1FieldName = ""
        brandsLocation1CustomFieldName = ""
        brandsLocation2FieldName = ""
        brandsLocation2CustomFieldName = ""

    End Sub

    ''' <summary>
    ''' Sets the same fields as SetOLEOtherVariables, to the same empty values.
    ''' </summary>
    Public Sub setODBCOtherVariables()
        militaryDischargeTable = ""
        titlesTable = ""
        historicalIndexTable = ""
        sHIListingNameFromField = ""
        sHIListingNameToField = ""
        sHIImagePathField = ""
        sHIFileNameField = ""
        sHIPageNumberField = ""
        sHIParentField = ""
    End Sub
#End Region

    Private Sub txtDestDatabase_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Copies the chosen folder into txtSrcImages only when the user confirms the dialog.
    ''' Cancelling leaves the previous text unchanged.
    ''' </summary>
    Private Sub btnImageBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        'Choose folder dialog
        If dlgFolder.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtSrcImages.Text = dlgFolder.SelectedPath
        End If

    End Sub

    Private Sub radDb_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Runs the document count report against the destination database and passes it the log folder
    ''' taken from txtLogFolder.
    ''' </summary>
    Public Sub CreateDocCountReport()
        Dim sdestinationDatabaseServer As String
        Dim sdestinationDatabaseName As String
        Dim dbConn As New SqlConnection
        Dim localLogFolder As String

        sdestinationDatabaseServer = Me.txtDestSql.Text
        sdestinationDatabaseName = Me.txtDestDatabase.Text
        localLogFolder = Me.txtLogFolder.Text

        ' Fills the template placeholders with the text box values. For example, server "SQL01"
        ' and database "Recs" give "Data Source=SQL01;Initial Catalog=Recs;Integrated
        ' Security=SSPI;". That means Windows authentication is used.
        dbConn.ConnectionString = Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", sdestinationDatabaseName), "[server]", sdestinationDatabaseServer)

        ' Open is called before the Try, so if the connection cannot be opened the exception
        ' reaches the caller before the cursor changes.
        dbConn.Open()
        Try
            ' The wait cursor is set inside the Try so the Finally block restores the default
            ' cursor and closes the connection even if the report throws.
            Me.Cursor = Cursors.WaitCursor
            GlobalMethods.DoDocCountsReport(dbConn, localLogFolder)
        Finally
            Me.Cursor = Cursors.Default
            dbConn.Close()
            dbConn.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Runs the marriage license balance report. It builds and opens the connection the same way as
    ''' CreateDocCountReport and cleans up in the same Finally pattern.
    ''' </summary>
    Public Sub CreateMarriageLicenseReport()
        Dim sdestinationDatabaseServer As String
        Dim sdestinationDatabaseName As String
        Dim dbConn As New SqlConnection
        Dim localLogFolder As String

        sdestinationDatabaseServer = txtDestSql.Text()
        sdestinationDatabaseName = txtDestDatabase.Text()
        localLogFolder = txtLogFolder.Text()

        dbConn.ConnectionString = Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", sdestinationDatabaseName), "[server]", sdestinationDatabaseServer)

        dbConn.Open()
        Try
            Me.Cursor = Cursors.WaitCursor
            GlobalMethods.DoMarriageLicenseBalanceReport(dbConn, localLogFolder)
        Finally
            Me.Cursor = Cursors.Default
            dbConn.Close()
            dbConn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the titles balancing report. It uses the same connection setup, wait cursor and cleanup
    ''' as the other report methods.
    ''' </summary>
    Public Sub CreateTitlesReport()
        Dim sDestinationDatabaseServer As String
        Dim sDestinationDatabaseName As String
        Dim dbConn As New SqlConnection
        Dim localLogFolder As String

        sDestinationDatabaseServer = txtDestSql.Text()
        sDestinationDatabaseName = txtDestDatabase.Text()
        localLogFolder = txtLogFolder.Text()

        dbConn.ConnectionString = Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", sDestinationDatabaseName), "[server]", sDestinationDatabaseServer)

        dbConn.Open()
        Try
            Me.Cursor = Cursors.WaitCursor
            GlobalMethods.DoTitlesBalancingReport(dbConn, localLogFolder)
        Finally
            Me.Cursor = Cursors.Default
            dbConn.Close()
            dbConn.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Runs the conversion report. Besides the open connection and log folder, it passes a new
    ''' Status object to GlobalMethods.DoConversionReport.
    ''' </summary>
    Public Sub CreateConversionReport()
        Dim sDestinationDatabaseServer As String
        Dim sDestinationDatabaseName As String
        Dim dbConn As New SqlConnection
        Dim localLogFolder As String

        sDestinationDatabaseServer = txtDestSql.Text()
        sDestinationDatabaseName = txtDestDatabase.Text()
        localLogFolder = txtLogFolder.Text()

        dbConn.ConnectionString = Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", sDestinationDatabaseName), "[server]", sDestinationDatabaseServer)

        dbConn.Open()
        Try
            Me.Cursor = Cursors.WaitCursor
            ' A new Status constructed with 0 is created on each call, so no status carries over
            ' from an earlier report run.
            Dim status As New Status(0)
            GlobalMethods.DoConversionReport(dbConn, localLogFolder, status)
        Finally
            Me.Cursor = Cursors.Default
            dbConn.Close()
            dbConn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Searches the destination database for documents that have no images. It opens a
    ''' SqlConnection from the text boxes, and it also gives the same server and database names to
    ''' ConversionStorage.DataController.
    ''' </summary>
    Public Sub FindDocsWithoutImages()

        Dim sDestinationDatabaseServer As String
        Dim sDestinationDatabaseName As String
        Dim dbConn As New SqlConnection

        sDestinationDatabaseServer = txtDestSql.Text()
        sDestinationDatabaseName = txtDestDatabase.Text()

        dbConn.ConnectionString = Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", sDestinationDatabaseName), "[server]", sDestinationDatabaseServer)

        dbConn.Open()
        Try
            ' CreateConnectionString receives the same server and database names that were used to
            ' build dbConn, and it is called before the search starts.
            ConversionStorage.DataController.CreateConnectionString(sDestinationDatabaseServer, sDestinationDatabaseName)
            Me.Cursor = Cursors.WaitCursor
            Dim status As New Status(0)
            GlobalMethods.FindDocumentsWithoutImages(dbConn, status)
        Finally
            Me.Cursor = Cursors.Default
            dbConn.Close()
            dbConn.Dispose()
        End Try

    End Sub


    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SetTestVaribleValues()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub SaveServerSettingsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SaveSettings()
    End Sub

    ''' <summary>
    ''' Tests the source database by opening and closing an OLE DB connection through the SQLOLEDB
    ''' provider with Windows authentication. The result is shown in a message box.
    ''' </summary>
    Private Sub CheckSourceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim bError As Boolean
        Dim sSrcServer As String
        Dim sSrcData As String
        Dim sConString As String

        sSrcServer = txtSrcServer.Text()
        sSrcData = txtSrcData.Text()

        ' The source check uses the OLE DB SQL Server provider, while the destination check and
        ' the report methods use SqlClient. That is why this template adds a Provider entry.
        sConString = "Provider=SQLOLEDB.1;Persist Security Info=False;Integrated Security=SSPI;" & _
            "Initial Catalog=[database];Data Source=[server];"
        sConString = Replace(Replace(sConString, "[database]", sSrcData), "[server]", sSrcServer)

        Dim dbCon As New OleDbConnection
        dbCon.ConnectionString = sConString

        ' Any exception from Open or Close sets bError. bError starts as False, so reaching the
        ' end of the Try without an exception reports success.
        Try
            dbCon.Open()
            dbCon.Close()
        Catch ex As Exception
            bError = True
        End Try

        If bError = True Then
            MessageBox.Show("Could not connect to database", "Database or server not found", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MessageBox.Show("Successfully connected to database", "Connection successful", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Tests the destination database with the same SqlClient connection string template the report
    ''' methods use. It shows a success or failure message box.
    ''' </summary>
    Private Sub CheckDestinationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim bError As Boolean
        Dim sDestServer As String
        Dim sDestData As String
        Dim sConString As String

        sDestServer = txtDestSql.Text()
        sDestData = txtDestDatabase.Text()

        sConString = "Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;"

        sConString = Replace(Replace(sConString, "[database]", sDestData), "[server]", sDestServer)

        Dim dbCon As New SqlConnection
        dbCon.ConnectionString = sConString

        Try
            dbCon.Open()
            dbCon.Close()
        Catch ex As Exception
            bError = True
        End Try

        If bError = True Then
            MessageBox.Show("Could not connect to database", "Database or server not found", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MessageBox.Show("Successfully connected to database", "Connection successful", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' This menu item runs only the conversion report. The other report methods are not called
    ''' here.
    ''' </summary>
    Private Sub ReportsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CreateConversionReport()
    End Sub

    Private Sub radSrc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Opens the log viewer modally for the destination server and database. The Using block
    ''' disposes the form when the dialog closes.
    ''' </summary>
    Private Sub ViewConversionLogToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Using lg As New Conversions.frmLog
            lg.ServerName = txtDestSql.Text
            lg.DatabaseName = txtDestDatabase.Text
            lg.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Reformats whatever the user typed when focus leaves the box, so the text shows the result of
    ''' AutoFormatDate.
    ''' </summary>
    Private Sub txtDate_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        txtDate.Text = GlobalMethods.AutoFormatDate(txtDate.Text)
    End Sub

    Private Sub txtDate_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Opens the log viewer modally for the destination server and database. Unlike
    ''' ViewConversionLogToolStripMenuItem_Click, it also passes GlobalMethods.SharedConnection to
    ''' the form through its con property.
    ''' </summary>
    Private Sub ViewConversionLogToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim lg As New Conversions.frmLog
        lg.ServerName = txtDestSql.Text
        lg.DatabaseName = txtDestDatabase.Text
        lg.con = GlobalMethods.SharedConnection
        lg.ShowDialog()
        ' A form shown modally is hidden, not disposed, when it closes.
        lg.Dispose()
    End Sub
End Class
