Imports System.Data.Odbc
Imports ConversionStorage
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Deployment.Application
Imports ZenmeLix.ZENRATORImaging
Imports System.IO

''' <summary>
''' Runs the conversion one stage at a time, and each stage is a pair of routines. A Convert routine
''' opens a command on the source connection (OLE DB when frmMain.radDb is checked, otherwise ODBC),
''' fills a DataTable only to count rows for a Status bar, then runs the same query as a data reader
''' and passes each row to a Process routine. Process routines read columns through
''' GlobalMethods.GetDataField using the module-level field-name variables, pass the values through
''' a validator, and store the result through the ConversionStorage data controllers, gathering
''' ConversionLog entries on the way. Documents must be converted first: parties, related docs and
''' images find their DocID through GlobalMethods.GetKeyId using the link key that
''' ProcessDocumentRecords stores as a ConversionKey. Legals also resolve cities and subdivisions
''' written by ConvertSubdivisions, and image placement reads each document's department, recording
''' date and page count back from the destination.
''' </summary>
Module modMain

    ''' <summary>
    ''' USE_SOURCE_DATABASE is defined as the negation of this constant, so the two can never both
    ''' be True, and changing this one flips both.
    ''' </summary>
    Public Const USE_SOURCE_TEXT_FILE As Boolean = True
    Public Const USE_SOURCE_DATABASE As Boolean = Not USE_SOURCE_TEXT_FILE

    ''' <summary>
    ''' This exact pattern is passed to GlobalMethods.ParseDateTime for recording dates.
    ''' ProcessDocumentRecords builds its input as MMDD + YYYY + space + four-digit hhmm + space +
    ''' AM/PM, for example "0315" + "1998" + " 0230 PM" gives "03151998 0230 PM". The hh token is
    ''' 12-hour, which is why ProcessDocumentRecords forces the hour into 01–12 before parsing.
    ''' </summary>
    Public Const REC_DATE_FORMAT As String = "MMddyyyy hhmm tt"
    ''' <summary>
    ''' Pattern for document and return dates, which the source holds as eight digits.
    ''' ProcessDocumentRecords prefixes "19" to six-digit values before parsing, so "980315" is
    ''' parsed as "19980315".
    ''' </summary>
    Public Const INST_DATE_FORMAT As String = "yyyyMMdd"
    Public Const DATE_FORMAT_TIME = ""


    Public bImageFileSplitFailed As Boolean = False


    ' Department Names
    Public Const LAND_DEPT As String = "RECORDER"
    ''' <summary>
    ''' These department names are compared with the text of frmMain.cboDeptImageList in
    ''' ConvertImages. The combo text must equal one of the marriage, marriage application, birth or
    ''' death names to switch the image table. Any other text keeps whatever imagesTable already
    ''' holds.
    ''' </summary>
    Public Const MARRIAGE_DEPT As String = "MARRIAGE"
    Public Const MARRIAGE_APP_DEPT As String = "MARRIAGE APPLICATIONS"
    Public Const UCC_DEPT As String = "UCC"
    Public Const VITALS_DEPT As String = "VITALS"
    Public Const BIRTH_DEPT As String = "BIRTH"
    Public Const DEATH_DEPT As String = "DEATH"
    Public Const MILITART_DISCH_DEPT As String = "MILITARY DISCHARGE"


    ' Default date used when we are unable to parse the original date/date string
    Public DEFAULT_DATE As Date = DateValue("01/01/1800")
    ''' <summary>
    ''' DEFAULT_DATE is the fallback that ProcessDocumentRecords hands to setRecordingDateTime. Both
    ''' values are built with DateValue when the module is first used, not on every read.
    ''' </summary>
    Public DEFAULT_DATE_TIME As Date = DateValue("01/01/1800")

    ' ===================== SOURCE FILE NAMES AND TABLE NAMES ============================
    ' ****************************************************************************************************************
    ' Step 2 - Instruments (Document Type)
    ' ****************************************************************************************************************
    Public instrumentsTable As String = "InstTable"
    ''' <summary>
    ''' Read by loadInstrumentsMappingFile, which expects OldCode and NewCode columns. The name is
    ''' concatenated unquoted into the SELECT, so it must be a plain table name valid for the ODBC
    ''' source.
    ''' </summary>
    Public instrumentsMappingTable As String = ""

    ' ****************************************************************************************************************
    ' Step 2 - Subdivisions
    ' ****************************************************************************************************************
    Public subdivisionsTable As String = "IndexTable"

    ' ****************************************************************************************************************
    ' Step 2 - Customers
    ' ****************************************************************************************************************
    Public customersTable As String = ""

    ' ****************************************************************************************************************
    ' Step 2 - Adding Document Records
    ' ****************************************************************************************************************
    Public documentsTable As String = "InstTable"
    Public alchemyDeedsTable As String = "Deed"
    Public alchemyMortTable As String = "Mort"
    Public alchemyMiscTable As String = "Misc"

    ' ****************************************************************************************************************
    ' Step 3 - Adding Parties
    ' ****************************************************************************************************************
    Public grantorsTable As String = ""
    ''' <summary>
    ''' ConvertParties reads grantors from grantorsTable and grantees from granteesTable, and
    ''' filters each by sPartyTypeField. Both variables may name the same table, because the type
    ''' filter is what separates the rows.
    ''' </summary>
    Public granteesTable As String = ""
    Public partiesTable As String = ""

    ' ****************************************************************************************************************
    ' Step 4a - Adding Legals
    ' ****************************************************************************************************************
    Public legalsTable As String = ""

    Public parcelsTable As String = ""

    ' ****************************************************************************************************************
    ' Step 5 - Update documents with Related Docs
    ' ****************************************************************************************************************
    Public relatedDocsTable As String = ""

    ' ****************************************************************************************************************
    ' Step 6 - Linking Images
    ' ****************************************************************************************************************
    Public imagesTable As String = ""

    ' ****************************************************************************************************************
    ' Step 7 - Updating Marriage Records
    ' ****************************************************************************************************************
    Public marriageImagesTable As String = ""
    ''' <summary>
    ''' ConvertImages copies one of these into imagesTable when the selected image department
    ''' matches, so each must name a table with the same image columns as the general images table.
    ''' </summary>
    Public marriageAppsImagesTable As String = ""
    Public birthImagesTable As String = ""
    Public deathImagesTable As String = ""
    Public marriageLicensesTable As String = ""
    Public marriageBrideTable As String = ""
    Public marriageGroomTable As String = ""
    Public birthTable As String = "BirthRecords"
    Public deathTable As String = "DeathRecords"

    ' ****************************************************************************************************************
    ' Step 8 - Updating Brand Records
    ' ****************************************************************************************************************
    Public brandsTable As String = ""


    ' ****************************************************************************************************************
    ' Step 10 - Update Military Discharge
    ' ****************************************************************************************************************
    Public militaryDischargeTable As String = ""

    ' ****************************************************************************************************************
    ' Step 11 - Update Titles
    ' ****************************************************************************************************************
    Public titlesTable As String = ""

    ' ****************************************************************************************************************
    ' Step 12 - Upgrade Historical Index
    ' ****************************************************************************************************************
    Public historicalIndexTable As String = ""

    ' ===================== SOURCE FIELD NAMES ============================
    ' ****************************************************************************************************************
    ' Step 2 - Instruments (Document Type)
    ' ****************************************************************************************************************
    Public instrumentCodeField = "CODE"
    ''' <summary>
    ''' Both name and code read the CODE column. ConvertInstruments' SELECT returns only CODE, so
    ''' each instrument is stored with its code as its name, and any other column name here would
    ''' not be present in the reader.
    ''' </summary>
    Public instrumentNameField = "CODE"

    ''' <summary>
    ''' Three fixed instruments that ConvertInstruments adds after the source codes, whatever the
    ''' source contains. Each code/name pair goes through the same InstrumentsValidator and
    ''' InsertInstrument path as a source row.
    ''' </summary>
    Public alchemyDeedCode As String = "ALCHEMY-DEED"
    Public alchemyDeedName As String = "ALCHEMY DEED"

    Public alchemyMortCode As String = "ALCHEMY-MORT"
    Public alchemyMortName As String = "ALCHEMY MORT"

    Public alchemyMiscCode As String = "ALCHEMY-MISC"
    Public alchemyMiscName As String = "ALCHEMY MISC"

    ' ****************************************************************************************************************
    ' Step 2 - Cities
    ' ****************************************************************************************************************
    Public cityNameField As String = "COMPONENT1"

    ' ****************************************************************************************************************
    ' Step 2 - Subdivisions
    ' ****************************************************************************************************************
    Public subdivNameField As String = "COMPONENT1"
    ''' <summary>
    ''' ConvertSubdivisions' first query selects only COMPONENT1 (for cities) and its second selects
    ''' COMPONENT1 and COMPONENT2 (for subdivisions), so these column names must match those SELECT
    ''' lists.
    ''' </summary>
    Public subdivCodeField As String = "COMPONENT2"
    Public subdivDescField As String = ""

    ''' <summary>
    ''' Fallback department for ProcessDocumentRecords when frmMain.cboDepartments is blank. If both
    ''' are empty, the department ID stays 1.
    ''' </summary>
    Public documentDefaultDeptName As String = ""
    Public birthDeptName As String = "Birth"
    Public deathDeptName As String = "Death"
    Public marriageDeptName As String = "Marriage"
    Public brandsDeptName As String = "Brands"
    ' ****************************************************************************************************************
    ' Step 2 - Adding Document Records
    ' ****************************************************************************************************************
    Public defaultRecordDate As String = "1/1/1800"
    ' For Vitals Index
    Public sDocNumberField As String = "FEENUM"
    ''' <summary>
    ''' Read when the primary document-number column comes back empty. If this column also yields
    ''' nothing, the document is numbered "Unknown".
    ''' </summary>
    Public sBackupDocNumberField As String = ""
    ''' <summary>
    ''' Source column stored as each inserted document's ConversionKey.DocumentID. Parties, related
    ''' docs and images resolve their DocID from this value through GetKeyId, so their tables must
    ''' carry the same key values.
    ''' </summary>
    Public sDocLinkKeyField As String = "Id"

    ' For Real Property
    Public recordDateMMDDField As String = "MMDD"
    ''' <summary>
    ''' MMDD and YEAR are read as four-character strings and joined into MMddyyyy.
    ''' ProcessDocumentRecords repairs zero runs in either part before parsing.
    ''' </summary>
    Public recordDateYYYYField As String = "YEAR"


    ''' <summary>
    ''' RECTIME is treated as four characters, hhmm, and RECAMPM as the AM/PM marker. A blank or
    ''' "0000" time becomes 0800 AM.
    ''' </summary>
    Public recordTimeField As String = "RECTIME"
    Public recordTimeAorP As String = "RECAMPM"

    Public docInstNameField As String = ""
    ''' <summary>
    ''' The raw code is passed to setInstrumentCode. ConvertInstruments stores instruments from the
    ''' same CODE column, so every code found on a document also exists as an instrument.
    ''' </summary>
    Public docInstCodeField As String = "CODE"

    Public docBookField As String = "BOOK"
    Public docPageField As String = "PAGE"
    Public docVolField As String = ""

    Public documentDateField As String = "INSTDATE"

    Public pagesField As String = "PAGECNT"

    Public createByField As String = ""
    Public createDateTimeField As String = ""

    Public modifiedDateTimeField As String = ""

    ''' <summary>
    ''' Both the fee and the consideration are divided by 100 when positive, so a stored 12500
    ''' becomes 125.00. Zero or negative values are kept unchanged.
    ''' </summary>
    Public feeField As String = "PAYMENT"
    Public considerationField As String = "INSTAMOUNT"
    Public mortgageAmountField As String = ""

    Public docCustomerIdField = ""

    Public receiveFromField As String = ""

    ''' <summary>
    ''' RETNAME1 becomes ReturnTo. RETNAME2, RETNAME3 and RETNAME4 go into ProcessDocumentRecords'
    ''' address split as address line one, address line two and a city/state line.
    ''' </summary>
    Public returnToField As String = "RETNAME1"
    Public returnAdd1Field As String = "RETNAME2"
    Public returnAdd2Field As String = "RETNAME3"
    Public returnAdd3Field As String = "RETNAME4"
    Public returnCityField As String = ""
    Public returnStateField As String = ""
    ''' <summary>
    ''' Zip5 and Zip4 are joined with a hyphen only when both are present. Either one being
    ''' non-empty also switches the address split into its city/state mode.
    ''' </summary>
    Public returnZipField As String = "RETZIP5"
    Public returnZip4Field As String = "RETZIP4"
    ''' <summary>
    ''' Apart from giving the return date, RETDATE is the second fallback (after INSTDATE) for a
    ''' zero recording month/day or year.
    ''' </summary>
    Public returnDateField As String = "RETDATE"

    Public docNotesField As String = ""
    Public docNote1Field As String = ""
    Public docNote2Field As String = ""
    Public docNote3Field As String = ""

    Public uccDescField As String = ""

    Public fileNumberField As String = ""
    Public docTitleNumberField As String = ""
    Public releasedByField As String = ""
    Public expirationDateField As String = ""
    Public validatedDateField As String = ""
    Public voidField As String = ""
    Public eRecordedField As String = ""

    ' ****************************************************************************************************************
    ' Step 3 - Adding Parties
    ' ****************************************************************************************************************
    Public sPartyDocKeyField As String = ""
    ''' <summary>
    ''' sPartyTypeField is compared with sGrantorType or sGranteeType inside single quotes in
    ''' ConvertParties' WHERE clause. When sPartySortField is set it orders the rows, and because
    ''' party sort numbers are assigned in arrival order, the source order becomes the stored order.
    ''' </summary>
    Public sPartyTypeField As String = ""
    Public sPartyNameField As String = ""
    Public sPartySortField As String = ""

    Public sGrantorType As String = ""
    Public sGrantorNameField As String = ""

    Public sGrantorAddress1Field As String = ""
    Public sGrantorAddress2Field As String = ""
    Public sGrantorAddress3Field As String = ""
    Public sGrantorCityField As String = ""
    Public sGrantorStateField As String = ""
    Public sGrantorZipField As String = ""

    Public sGranteeType As String = ""
    Public sGranteeNameField As String = ""
    Public sGranteeAddress1Field As String = ""
    Public sGranteeAddress2Field As String = ""
    Public sGranteeAddress3Field As String = ""
    Public sGranteeCityField As String = ""
    Public sGranteeStateField As String = ""
    Public sGranteeZipField As String = ""
    ' ****************************************************************************************************************
    ' Step 4a - Adding Legals
    ' ****************************************************************************************************************
    Public legalDocKeyField As String = ""

    ''' <summary>
    ''' City and subdivision values are codes resolved against the destination by GetCityIDByCode
    ''' and GetSubIDByCode, so ConvertSubdivisions must have run before legals.
    ''' </summary>
    Public legalCityField As String = ""
    Public legalSubdivisionField As String = ""
    Public legalBlockField As String = ""
    Public legalLotField As String = ""
    Public legalTwpField As String = ""
    Public legalRgeField As String = ""
    Public legalSecField As String = ""

    Public legalNotesField As String = ""
    Public legal1Field As String = ""
    Public legal2Field As String = ""
    Public legal3Field As String = ""

    Public legalPageField As String = ""
    Public legalAbstractNumberField As String = ""
    Public legalSurveyNameField As String = ""
    ''' <summary>
    ''' When set, this column orders the legals query and supplies each legal's sort directly. When
    ''' blank, each legal gets one more than the highest sort already stored for its document.
    ''' </summary>
    Public legalSortOrderField As String = ""

    ' ****************************************************************************************************************
    ' Step 5 - Update documents with Related Docs
    ' ****************************************************************************************************************
    Public relatedDocKeyField As String = ""
    ''' <summary>
    ''' When the year column has a value it is prefixed to the number column with no separator;
    ''' otherwise the number is used alone.
    ''' </summary>
    Public relatedDocYearField As String = ""
    Public relatedDocNumField As String = ""
    Public relatedBook1Field As String = ""
    Public relatedPage1Field As String = ""
    Public relatedVolField As String = ""
    ' ****************************************************************************************************************
    ' Step 6 - Linking Images
    ' ****************************************************************************************************************
    Public sImageDocumentNumField As String = ""
    Public sImageBookField As String = ""
    Public sImagePageField As String = ""
    Public sImagelocation1Field As String = ""
    ''' <summary>
    ''' The file column supplies two things: the file name, which is the text after the last
    ''' backslash, and the sub-folder under the source image root, which is the text up to and
    ''' including that backslash.
    ''' </summary>
    Public sImageFileField As String = ""
    Public sImagePageNumberField As String = ""

    Public realPropertySourceImageFolder As String = "Real Property"
    Public birthSourceImageFolder As String = "Births Index"
    Public brandsSourceImageFolder As String = "Brands"
    Public brandsDestFolder As String = "MB\"
    Public deathSourceImageFolder As String = "Deaths Index"
    Public marriagesSourceImageFolder As String = "Marriages"

    ' ****************************************************************************************************************
    ' Step 7 - Updating Marriage Records
    ' ****************************************************************************************************************
    ' Marriage License Fields
    Public marriageLicenseNumberField As String = ""
    Public marriageAppDateField As String = ""
    Public marriageDateField As String = ""
    Public marriageStatusField As String = ""
    Public marriageCeremonyCityField As String = ""
    Public marriageCeremonyCountyField As String = ""
    Public marriageCeremonyStateField As String = ""
    Public marriageReturnedDateField As String = ""
    Public marriageRetunedByField As String = ""
    Public marriageRetunedByTitleField As String = ""
    Public marriageResidenceStreetField As String = ""
    Public marriageResidenceCityField As String = ""
    Public marriageResidenceStateField As String = ""
    Public marriageResidenceZipField As String = ""
    Public marriageIssuedDateField As String = ""
    Public marriageIssuedByField As String = ""
    Public marriageIssuedByCountyField As String = ""
    Public marriageIssuedByTitleField As String = ""
    Public marriageLocationField As String = ""
    Public marriageRecordedDateField As String = ""
    Public marriageRecordedByField As String = ""
    Public marriageRecordedByTitleField As String = ""
    Public marriageMailtoStreetField As String = ""
    Public marriageMailToCityField As String = ""
    Public marriageMailToStateField As String = ""
    Public marriageMailToZipField As String = ""
    Public marriagePerformedByField As String = ""
    Public marriageTypeField As String = ""
    Public marriageFiveDayWaiverField As String = ""
    Public marriageHadCouncelingField As String = ""
    Public marriageAreApplicantsRelatedField As String = ""
    Public marriageHowRelatedField As String = ""

    ' Marriage Documents Fields
    Public marriageDocRecordDateField As String = ""
    Public marriageDocReturnToField As String = ""
    Public marriageDocReceivedFromField As String = ""
    Public marriageDocBookField As String = ""
    Public marriageDocPageField As String = ""
    Public marriageDocVolField As String = ""
    Public marriageDocPagesField As String = ""
    Public marriageDocNotesField As String = ""

    ' Group 1 Fields
    Public marriagePartyFirstNameField As String = ""
    Public marriagePartyMiddleNameField As String = ""
    Public marriagePartyLastNameField As String = ""
    Public marriagePartySuffixNameField As String = ""
    Public marriagePartyAltFirstNameField As String = ""
    Public marriagePartyAltMiddleNameField As String = ""
    Public marriagePartyAltLastNameField As String = ""
    Public marriagePartySSNField As String = ""
    Public marriagePartyProofTypeIDField As String = ""
    Public marriagePartyProofDescriptionField As String = ""
    Public marriagePartyRaceIDField As String = ""
    Public marriagePartyDOBField As String = ""
    Public marriagePartyBirthNameField As String = ""
    Public marriagePartyMaidenNameField As String = ""
    Public marriagePartyPOBField As String = ""
    Public marriagePartyBirthplaceField As String = ""
    Public marriagePartyMarriageCountField As String = ""
    Public marriagePartyPrevMarriageLocationField As String = ""
    Public marriagePartyDateEndedField As String = ""
    Public marriagePartyApproximateEndDateField As String = ""
    Public marriagePartyEndReasonIDField As String = ""
    Public marriagePartyStreetField As String = ""
    Public marriagePartyCityField As String = ""
    Public marriagePartyStateField As String = ""
    Public marriagePartyZipField As String = ""
    Public marriagePartyResidenceCountyField As String = ""
    Public marriagePartyCollegeField As String = ""
    Public marriagePartyEducationField As String = ""
    Public marriagePartyHasFelonyConvictionField As String = ""
    Public marriagePartyFelonyLocationField As String = ""
    Public marriagePartyCourtTypeField As String = ""
    Public marriagePartyPreviousPartnerField As String = ""
    Public marriagePartyClassificationField As String = ""
    Public marriagePartyGenderField As String = ""
    Public marriagePartyProofAgeField As String = ""
    Public marriagePartyRelatedToApplicantField As String = ""
    Public marriagePartyDelinquentSupportField As String = ""
    Public marriagePartyDivorcedLast30Field As String = ""
    Public marriagePartyEmailAddressField As String = ""
    Public marriagePartyTelephoneField As String = ""
    Public marriagePartyBirthCountyField As String = ""
    Public marriagePartyBirthCityField As String = ""
    Public marriagePartyEitherMarriedField As String = ""
    Public marriagePartyVoluntaryContributionField As String = ""
    Public marriagePartyOtherMarriedField As String = ""
    Public marriagePartyIsFirstMarriageField As String = ""
    Public marriagePartyMotherFullNameField As String = ""
    Public marriagePartyMotherFirstNameField As String = ""
    Public marriagePartyMotherMiddleNameField As String = ""
    Public marriagePartyMotherLastNameField As String = ""
    Public marriagePartyMotherMaidenNameField As String = ""
    Public marriagePartyMotherPOBField As String = ""
    Public marriagePartyMotherLocationField As String = ""
    Public marriagePartyMotherAddressField As String = ""
    Public marriagePartyMotherCityField As String = ""
    Public marriagePartyMotherStateField As String = ""
    Public marriagePartyMotherZipField As String = ""
    Public marriagePartyFatherFullNameField As String = ""
    Public marriagePartyFatherFirstNameField As String = ""
    Public marriagePartyFatherMiddleNameField As String = ""
    Public marriagePartyFatherLastNameField As String = ""
    Public marriagePartyFatherMaidenNameField As String = ""
    Public marriagePartyFatherPOBField As String = ""
    Public marriagePartyFatherLocationField As String = ""
    Public marriagePartyFatherAddressField As String = ""
    Public marriagePartyFatherCityField As String = ""
    Public marriagePartyFatherStateField As String = ""
    Public marriagePartyFatherZipField As String = ""

    ' Group 2 Fields
    Public marriageParty2FirstNameField As String = ""
    Public marriageParty2MiddleNameField As String = ""
    Public marriageParty2LastNameField As String = ""
    Public marriageParty2SuffixNameField As String = ""
    Public marriageParty2AltFirstNameField As String = ""
    Public marriageParty2AltMiddleNameField As String = ""
    Public marriageParty2AltLastNameField As String = ""
    Public marriageParty2SSNField As String = ""
    Public marriageParty2ProofTypeIDField As String = ""
    Public marriageParty2ProofDescriptionField As String = ""
    Public marriageParty2RaceIDField As String = ""
    Public marriageParty2DOBField As String = ""
    Public marriageParty2BirthNameField As String = ""
    Public marriageParty2MaidenNameField As String = ""
    Public marriageParty2POBField As String = ""
    Public marriageParty2BirthplaceField As String = ""
    Public marriageParty2MarriageCountField As String = ""
    Public marriageParty2PrevMarriageLocationField As String = ""
    Public marriageParty2DateEndedField As String = ""
    Public marriageParty2ApproximateEndDateField As String = ""
    Public marriageParty2EndReasonIDField As String = ""
    Public marriageParty2StreetField As String = ""
    Public marriageParty2CityField As String = ""
    Public marriageParty2StateField As String = ""
    Public marriageParty2ZipField As String = ""
    Public marriageParty2ResidenceCountyField As String = ""
    Public marriageParty2CollegeField As String = ""
    Public marriageParty2EducationField As String = ""
    Public MarriageParty2HasFelonyConvictionField As String = ""
    Public MarriageParty2FelonyLocationField As String = ""
    Public MarriageParty2CourtTypeField As String = ""
    Public marriageParty2PreviousPartnerField As String = ""
    Public marriageParty2ClassificationField As String = ""
    Public marriageParty2GenderField As String = ""
    Public marriageParty2ProofAgeField As String = ""
    Public marriageParty2RelatedToApplicantField As String = ""
    Public marriageParty2DelinquentSupportField As String = ""
    Public marriageParty2DivorcedLast30Field As String = ""
    Public marriageParty2EmailAddressField As String = ""
    Public marriageParty2TelephoneField As String = ""
    Public marriageParty2BirthCountyField As String = ""
    Public marriageParty2BirthCityField As String = ""
    Public marriageParty2EitherMarriedField As String = ""
    Public marriageParty2VoluntaryContributionField As String = ""
    Public marriageParty2OtherMarriedField As String = ""
    Public marriageParty2IsFirstMarriageField As String = ""
    Public marriageParty2MotherFullNameField As String = ""
    Public marriageParty2MotherFirstNameField As String = ""
    Public marriageParty2MotherMiddleNameField As String = ""
    Public marriageParty2MotherLastNameField As String = ""
    Public marriageParty2MotherMaidenNameField As String = ""
    Public marriageParty2MotherPOBField As String = ""
    Public marriageParty2MotherLocationField As String = ""
    Public marriageParty2MotherAddressField As String = ""
    Public marriageParty2MotherCityField As String = ""
    Public marriageParty2MotherStateField As String = ""
    Public marriageParty2MotherZipField As String = ""
    Public marriageParty2FatherFullNameField As String = ""
    Public marriageParty2FatherFirstNameField As String = ""
    Public marriageParty2FatherMiddleNameField As String = ""
    Public marriageParty2FatherLastNameField As String = ""
    Public marriageParty2FatherMaidenNameField As String = ""
    Public marriageParty2FatherPOBField As String = ""
    Public marriageParty2FatherLocationField As String = ""
    Public marriageParty2FatherAddressField As String = ""
    Public marriageParty2FatherCityField As String = ""
    Public marriageParty2FatherStateField As String = ""
    Public marriageParty2FatherZipField As String = ""

    ' Witness Fields
    Public marriageWitness1NameField As String = ""
    Public marriageWitness1FirstNameField As String = ""
    Public marriageWitness1LastNameField As String = ""
    Public marriageWitness1AddressField As String = ""
    Public marriageWitness1CityField As String = ""
    Public marriageWitness1CountyField As String = ""
    Public marriageWitness1StateField As String = ""
    Public marriageWitness1ZipField As String = ""
    Public marriageWitness1PhoneField As String = ""
    Public marriageWitness2NameField As String = ""
    Public marriageWitness2FirstNameField As String = ""
    Public marriageWitness2LastNameField As String = ""
    Public marriageWitness2AddressField As String = ""
    Public marriageWitness2CityField As String = ""
    Public marriageWitness2CountyField As String = ""
    Public marriageWitness2StateField As String = ""
    Public marriageWitness2ZipField As String = ""
    Public marriageWitness2PhoneField As String = ""

    ' Officiant Fields
    Public marriageOfficientNameField As String = ""
    Public marriageOfficientFirstNameField As String = ""
    Public marriageOfficientLastNameField As String = ""
    Public marriageOfficientTitleField As String = ""
    Public marriageOfficientAddressField As String = ""
    Public marriageOfficientCityField As String = ""
    Public marriageOfficientCountyField As String = ""
    Public marriageOfficientStateField As String = ""
    Public marriageOfficientZipField As String = ""
    Public marriageOfficientCredentialsField As String = ""
    Public marriageOfficientPhoneField As String = ""

    ' ****************************************************************************************************************
    ' Step 7.1 - Create Historical Index Listing
    ' ****************************************************************************************************************
    Public sHIListingNameFromField As String = ""
    Public sHIListingNameToField As String = ""
    Public sHIImagePathField As String = ""
    Public sHIFileNameField As String = ""
    Public sHIPageNumberField As String = ""
    Public sHIParentField As String = ""

    ' ****************************************************************************************************************
    ' Step 8 - Updating Birth Records
    ' ****************************************************************************************************************
    ' Birth Record
    Public birthKeyField As String = ""
    Public birthLastNameField As String = ""
    Public birthFirstNameField As String = ""
    Public birthMiddleNameField As String = ""
    Public birthDOBField As String = ""
    Public birthDODField As String = ""
    Public birthFatherNameField As String = ""
    Public birthMotherNameField As String = ""
    Public birthSexField As String = ""
    Public birthPrintCountField As String = ""
    Public birthStolenField As String = ""
    Public birthImageFlagField As String = ""
    Public birthCertNumField As String = ""
    Public birthCountyField As String = ""
    Public birthCityField As String = ""
    Public birthAlertField As String = ""
    Public birthAlertMsgField As String = ""
    Public birthRaceField As String = ""
    Public birthAmendmentField As String = ""
    Public birthImageKeyField As String = ""
    Public birthRecNumField As String = ""
    Public birthDateEnteredField As String = ""
    ' Birth Document Fields
    Public birthDocTypeField As String = ""
    Public birthDocBookField As String = ""
    Public birthDocPageField As String = ""
    Public birthDocVolCertField As String = ""
    Public birthDocFileNumberField As String = ""
    Public birthDocReturnDateField As String = ""
    Public birthDocReturnToField As String = ""
    Public birthDocReturnAddress1Field As String = ""
    Public birthDocReturnAddress2Field As String = ""
    Public birthDocReturnCityField As String = ""
    Public birthDocReturnStateField As String = ""
    Public birthDocReturnZipField As String = ""
    Public birthDocReceivedFromField As String = ""
    Public birthDocPagesField As String = ""
    Public birthDocCommentsField As String = ""

    ' ****************************************************************************************************************
    ' Step 9 - Updating Death Records
    ' ****************************************************************************************************************
    ' Death Record
    Public deathLastNameField As String = ""
    Public deathFirstNameField As String = ""
    Public deathMiddleNameField As String = ""
    Public deathSexField As String = ""
    Public deathRaceField As String = ""
    Public deathFatherNameField As String = ""
    Public deathMotherNameField As String = ""
    Public deathImageKeyField As String = ""
    Public deathAmendmentField As String = ""
    Public deathDODField As String = ""
    Public deathSSNField As String = ""
    Public deathDOBField As String = ""
    Public deathCertNumField As String = ""
    Public deathFullNameField As String = ""
    Public deathImageFlgField As String = ""
    Public deathDisinterDateField As String = ""
    Public deathImageFlg2Field As String = ""
    Public deathImageKey2Field As String = ""
    Public deathYearsField As String = ""
    Public deathMonthsField As String = ""
    Public deathHrsField As String = ""
    Public deathMinsField As String = ""
    Public deathCityField As String = ""
    Public deathPlaceField As String = ""
    Public deathCountyField As String = ""
    Public deathCemetaryField As String = ""
    Public deathPlotField As String = ""
    Public deathOccupationField As String = ""
    Public deathAddressField As String = ""
    Public deathInformantField As String = ""
    Public deathMaidenNameField As String = ""
    Public deathDocNumField As String = ""
    Public deathRecDateField As String = ""
    ' Death Document Fields
    Public deathDocTypeField As String = ""
    Public deathDocBookField As String = ""
    Public deathDocPageField As String = ""
    Public deathDocVolCertField As String = ""
    Public deathDocFileNumberField As String = ""
    Public deathDocReturnDateField As String = ""
    Public deathDocReturnToField As String = ""
    Public deathDocReturnAddress1Field As String = ""
    Public deathDocReturnAddress2Field As String = ""
    Public deathDocReturnCityField As String = ""
    Public deathDocReturnStateField As String = ""
    Public deathDocReturnZipField As String = ""
    Public deathDocReceivedFromField As String = ""
    Public deathDocPagesField As String = ""
    Public deathCommentsField As String = ""

    ' ****************************************************************************************************************
    ' Step 10 - Updating Brand Records
    ' ****************************************************************************************************************
    Public brandsDocNumField As String = ""
    Public brandsIdField As String = ""
    Public brandsInstrumentTypeName As String = ""

    Public brandsSourceFolder As String = ""

    Public brandsFileDateField = ""
    Public brandsBookField As String = ""
    Public brandsPageField As String = ""
    Public brandsVolCertField As String = ""
    Public brandsPagesField As String = ""
    Public brandsDocumentDateField As String = ""
    Public brandsValidationDateField As String = ""
    Public brandsOwnerNameField As String = ""
    Public brandsReturnToField As String = ""
    Public brandsReturnAdd1Field As String = ""
    Public brandsReturnAdd2Field As String = ""
    Public brandsReturnAdd3Field As String = ""
    Public brandsReturnCityField As String = ""
    Public brandsReturnStateField As String = ""
    Public brandsReturnZipField As String = ""
    Public brandsReturnDateField As String = ""
    Public brandsFeeField As String = ""
    Public brandsPhoneField As String = ""
    Public brandsEmailField As String = ""
    Public brandsAgentNameField As String = ""
    Public brandsCommentsField As String = ""
    Public brandsCustomFieldGroupName As String = ""
    Public brandsBrandNameField As String = ""
    Public brandsNameCustomFieldName As String = ""
    Public brandsLetterFieldName As String = ""
    Public brandsLetterCustomFieldName As String = ""
    Public brandsNumbersFieldName As String = ""
    Public brandsNumberCustomFieldName As String = ""
    Public brandsCharacterFieldName As String = ""
    Public brandsCharacterCustomFieldName As String = ""
    Public brandsRanchFieldName As String = ""
    Public brandsRanchCustomFieldName As String = ""
    Public brandsTransferredToFieldName As String = ""
    Public brandsTransferredToCustomFieldName As String = ""
    Public brandsTransferredFromFieldName As String = ""
    Public brandsTransferredFromCustomFieldName As String = ""
    Public brandsFileDateCustomFieldName As String = ""

    Public brandsTransferDateField As String = ""
    Public brandsTransferDateCustomField As String = ""
    Public brandsAnimalTypeField As String = ""
    Public brandsAnimalTypeCustomField As String = ""
    Public brandsAnimalSexField As String = ""
    Public brandsAnimalSexCustomField As String = ""
    Public brandsEarMarkField As String = ""
    Public brandsEarMarkCustomField As String = ""
    Public brandsSide1Field As String = ""
    Public brandsSide1CustomField As String = ""
    Public brandsSide2Field As String = ""
    Public brandsSide2CustomField As String = ""
    Public brandsLocation1FieldName As String = ""
    Public brandsLocation1CustomFieldName As String = ""
    Public brandsLocation2FieldName As String = ""
    Public brandsLocation2CustomFieldName As String = ""

    ' *****************************************************
    Dim sLastImageFile = ""
    Dim sLastDocNum = ""
    Dim sLastBusName = ""
    Dim iLastDocID As Integer = 0

    Dim docRecCount As Integer = 0

    ''' <summary>
    ''' Stores one instrument per distinct CODE in instrumentsTable through ProcessInstruments, then
    ''' adds the three fixed instruments. The query runs twice: once through the adapter into
    ''' objSrcDataTable to count rows, then again as the reader that drives the loop.
    ''' </summary>
    Public Sub ConvertInstruments(ByVal conSrc As Object, ByVal sqlDestConnection As SqlConnection)

        Dim objSrcDataTable As New DataTable
        Dim objDestCmd As New SqlCommand
        Dim sSrcSQL As String = String.Empty
        Dim objSrcCmd
        Dim adpSrc
        Dim dr

        ' The provider follows the source-type radio. The command and adapter are late-bound
        ' Objects so that one code path serves both OLE DB and ODBC.
        If frmMain.radDb.Checked Then
            objSrcCmd = New OleDbCommand
            adpSrc = New OleDbDataAdapter
        Else
            objSrcCmd = New OdbcCommand
            adpSrc = New OdbcDataAdapter
        End If

        sSrcSQL = instrumentsTable

        objSrcCmd.Connection = conSrc
        objDestCmd.Connection = sqlDestConnection

        ' DISTINCT makes each code validated and stored once even though many documents share it.
        sSrcSQL = "SELECT distinct CODE FROM " & sSrcSQL

        objSrcCmd.CommandText = sSrcSQL
        adpSrc.SelectCommand = objSrcCmd

        adpSrc.Fill(objSrcDataTable)

        Dim aSrcRecCount As Integer = 0

        aSrcRecCount = objSrcDataTable.Rows.Count

        ' The command is executed a second time to stream the rows; the fill above served only to
        ' count them.
        dr = objSrcCmd.executeReader

        Do While dr.Read
            ProcessInstruments(dr, sqlDestConnection, Nothing)
        Loop

        ' The fixed instruments are added after the source loop, so a source code equal to one of
        ' them reaches StoreInstrument first. Any resulting failure is caught and logged by
        ' InsertInstrument.
        ProcessSpecialInstruments(alchemyDeedCode, alchemyDeedName, sqlDestConnection, Nothing)
        ProcessSpecialInstruments(alchemyMortCode, alchemyMortName, sqlDestConnection, Nothing)
        ProcessSpecialInstruments(alchemyMiscCode, alchemyMiscName, sqlDestConnection, Nothing)

        dr.Close()
        objDestCmd.Dispose()
        objSrcCmd.Dispose()
    End Sub
    ''' <summary>
    ''' Same path as ProcessInstruments, but the code and name come from the arguments instead of
    ''' reader columns. The log list is stored only if the validator's setters added entries to it.
    ''' </summary>
    Private Sub ProcessSpecialInstruments(ByVal instrumentCode As String, ByVal instrumentName As String, ByVal sqlDestConnection As SqlClient.SqlConnection, ByVal status As Status)
        Dim logs As New List(Of ConversionLog)
        Dim validator As New InstrumentsValidator
        validator.setInstrumentName(instrumentName, logs)
        validator.setCode(instrumentCode, instrumentName, logs)

        Dim vo = validator.Validate

        InsertInstrument(vo)

        If logs.Any Then
            'Store logs
            ConversionLogProvider.StoreConversionLogs(logs)
        End If

    End Sub
    ''' <summary>
    ''' Builds one instrument from the current row: the name column goes to setInstrumentName, and
    ''' the code column goes to setCode together with that name. Validate returns the Instrument
    ''' that InsertInstrument stores, and any log entries gathered for the row are written before
    ''' returning.
    ''' </summary>
    Private Sub ProcessInstruments(ByVal dataReader As Object, ByVal sqlDestConnection As SqlConnection, ByVal status As Status)
        Dim code As String
        Dim instrumentName As String
        Dim logs As New List(Of ConversionStorage.Domain.ConversionLog)

        Dim validator As New InstrumentsValidator

        instrumentName = GlobalMethods.GetDataField(dataReader, instrumentNameField)
        validator.setInstrumentName(instrumentName, logs)
        code = GlobalMethods.GetDataField(dataReader, instrumentCodeField)
        validator.setCode(code, instrumentName, logs)

        Dim vo = validator.Validate

        InsertInstrument(vo)

        If logs.Any Then
            'Store logs
            ConversionLogProvider.StoreConversionLogs(logs)
        End If

    End Sub

    ''' <summary>
    ''' Failures are caught here and written as a conversion log row in the Instruments section, so
    ''' one bad code does not stop the loop. When the exception has an inner exception, that inner
    ''' exception's full text is recorded.
    ''' </summary>
    Public Sub InsertInstrument(ByVal instrument As Domain.Instrument)
        Try
            Instruments.StoreInstrument(instrument)
        Catch ex As Exception
            GlobalMethods.WriteConversionLog(0, String.Empty, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString(), String.Empty), "Exception occurred writing instrument", GlobalMethods.ConversionSections.Instruments.ToString(), GlobalMethods.EventType.Exception.ToString())
        End Try
    End Sub

    'needs StartDate added into the index table, so it won't be 1/1/1900 for all
    Public Sub ConvertSubdivisions(ByVal conSrc As Object, ByVal sqlDestConnection As SqlConnection)
        ' Makes two passes over subdivisionsTable, both filtered to Type 'T' and SubType 'P'. The
        ' first stores one city per distinct COMPONENT1; the second stores one subdivision per
        ' distinct COMPONENT1/COMPONENT2 pair whose COMPONENT2 is not empty. Each pass fills a
        ' DataTable only to size its Status, then executes the same command again as a reader.
        Dim objSrcDataTable As New DataTable
        Dim objDestCmd As New SqlCommand
        Dim objDr
        Dim objDrs
        Dim sSrcSQL As String = String.Empty
        Dim objSrcCmd
        Dim adpSrc

        Dim sSQL As String = String.Empty


        sSQL = subdivisionsTable

        ' The provider follows the source-type radio, as for instruments.
        If frmMain.radDb.Checked Then
            objSrcCmd = New OleDbCommand
            adpSrc = New OleDbDataAdapter
        Else
            objSrcCmd = New OdbcCommand
            adpSrc = New OdbcDataAdapter
        End If

        objSrcCmd.Connection = conSrc
        objDestCmd.Connection = sqlDestConnection

        ' DISTINCT on COMPONENT1 alone keeps a single city row per name, even when many
        ' subdivisions share it.
        sSrcSQL = "SELECT distinct COMPONENT1  FROM " & sSQL & " Where Type = 'T' and SubType = 'P'"

        objSrcCmd.CommandText = sSrcSQL
        adpSrc.SelectCommand = objSrcCmd

        Dim objCitiesDataTable As New DataTable
        Dim aRecCount As Integer

        adpSrc.Fill(objCitiesDataTable)
        aRecCount = objCitiesDataTable.Rows.Count

        ' The Status counts toward the number of distinct names, and each reader row increments it
        ' once before processing.
        Dim objStatus As New Status(aRecCount)
        objDr = objSrcCmd.executeReader

        Do While objDr.Read
            objStatus.incrementCount()
            ProcessCities(objDr, sqlDestConnection, objStatus)
        Loop
        objDr.Close()


        ' A new command and adapter are built for the subdivision pass instead of reusing the city
        ' query's command.
        If frmMain.radDb.Checked Then
            objSrcCmd = New OleDbCommand
            adpSrc = New OleDbDataAdapter
        Else
            objSrcCmd = New OdbcCommand
            adpSrc = New OdbcDataAdapter
        End If

        objSrcCmd.Connection = conSrc
        objDestCmd.Connection = sqlDestConnection

        ' Rows whose COMPONENT2 is an empty string are dropped. Rows whose COMPONENT2 is NULL are
        ' dropped as well, because in SQL a comparison with NULL using <> is not true.
        sSrcSQL = "SELECT distinct COMPONENT1, COMPONENT2  FROM " & sSQL & " Where Type = 'T' and SubType = 'P' and COMPONENT2 <> ''"

        objSrcCmd.CommandText = sSrcSQL
        adpSrc.SelectCommand = objSrcCmd
        objSrcDataTable = New DataTable
        adpSrc.Fill(objSrcDataTable)
        aRecCount = objSrcDataTable.Rows.Count

        objStatus = New Status(aRecCount)
        objDrs = objSrcCmd.executeReader

        Do While objDrs.Read
            objStatus.incrementCount()
            ProcessSubdivisions(objDrs, sqlDestConnection, objStatus)
        Loop
        objDrs.Close()


        objDestCmd.Dispose()
        objSrcCmd.Dispose()

    End Sub
    ''' <summary>
    ''' Stores one subdivision. Its name is COMPONENT1 and COMPONENT2 joined by a hyphen, so "AUROR"
    ''' and "12" give "AUROR-12", and its code is COMPONENT2 alone. The city ID is chosen from a
    ''' fixed list of COMPONENT1 values.
    ''' </summary>
    Public Sub ProcessSubdivisions(ByVal dr As Object, ByVal sqlDestConnection As SqlClient.SqlConnection, ByVal status As Status)


        Dim logs As New List(Of ConversionStorage.Domain.ConversionLog)
        Dim validator As New SubdivisionsValidator
        Dim name As String = GlobalMethods.GetDataField(dr, subdivNameField)
        Dim code As String = GlobalMethods.GetDataField(dr, subdivCodeField)

        status.UpdateStatus("Converting Subdivisions: " & name, False)

        validator.setSubdivisionName(name & "-" & code)
        validator.setSubdivisionCode(code)
        ' Default city ID for any name not in the list below. String.Equals is an exact,
        ' case-sensitive comparison, so "auror" or a value with extra spaces also falls to 1.
        Dim cityId As Integer = 1

        ' Each listed COMPONENT1 value maps to a hard-coded ID from 2 to 9. These IDs are used as
        ' given and are not looked up in the Cities rows that ProcessCities wrote.
        If name.Equals("AUROR") Then
            cityId = 2
        ElseIf name.Equals("BROOK") Then
            cityId = 3
        ElseIf name.Equals("BRUCE") Then
            cityId = 4
        ElseIf name.Equals("BUSHN") Then
            cityId = 5
        ElseIf name.Equals("ELKTO") Then
            cityId = 6
        ElseIf name.Equals("SINAI") Then
            cityId = 7
        ElseIf name.Equals("VOLGA") Then
            cityId = 8
        ElseIf name.Equals("WHITE") Then
            cityId = 9
        End If

        validator.setCityID(cityId)

        Dim vo As Domain.Subdivision = validator.Validate()

        InsertSubdivision(vo)

        If logs.Any Then
            'Store logs
            ConversionLogProvider.StoreConversionLogs(logs)
        End If
    End Sub

    ''' <summary>
    ''' Errors are caught and written to the conversion log under the Customers section name, so the
    ''' loop continues with the next subdivision.
    ''' </summary>
    Public Sub InsertSubdivision(ByVal subdivision As Domain.Subdivision)
        Try
            Subdivisions.StoreSubdivision(subdivision)
        Catch ex As Exception
            GlobalMethods.WriteConversionLog(0, String.Empty, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString(), String.Empty), "Exception occurred writing subdivision", GlobalMethods.ConversionSections.Customers.ToString(), GlobalMethods.EventType.Exception.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Stores one city from the COMPONENT1 column. The name is not passed through Cleaner or a
    ''' validator.
    ''' </summary>
    Public Sub ProcessCities(ByVal dr As Object, ByVal sqlDestConnection As SqlClient.SqlConnection, ByVal status As Status)
        Dim logs As New List(Of ConversionStorage.Domain.ConversionLog)

        Dim cityName As String = GlobalMethods.GetDataField(dr, cityNameField)

        ' Names longer than 50 characters are cut down, so a 60-character name keeps its first 50,
        ' and no log entry records the cut.
        If cityName.Length > 50 Then
            cityName = cityName.Substring(0, 50)
        End If

        Dim city = New Domain.City
        city.CityName = cityName

        InsertCity(city)

        If logs.Any Then
            'Store logs
            ConversionLogProvider.StoreConversionLogs(logs)
        End If
    End Sub

    ''' <summary>
    ''' Storage errors are logged instead of thrown, so a duplicate or rejected city does not end
    ''' the city pass.
    ''' </summary>
    Public Sub InsertCity(ByVal city As Domain.City)
        Try
            Cities.StoreCity(city)
        Catch ex As Exception
            GlobalMethods.WriteConversionLog(0, String.Empty, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString(), String.Empty), "Exception occurred writing city", GlobalMethods.ConversionSections.Customers.ToString(), GlobalMethods.EventType.Exception.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Reads every column of customersTable and passes each row to ProcessCustomers. The command
    ''' and its reader are late-bound, so this stage runs against either an OLE DB or an ODBC
    ''' source.
    ''' </summary>
    Public Sub ConvertCustomers(ByVal conSrc As Object, ByVal sqlDestConnection As SqlConnection)

        Dim objSrcDataTable As New DataTable
        Dim objSrcCmd
        Dim objDestCmd As New SqlCommand
        Dim adpSrc
        Dim sSrcSQL As String = String.Empty
        Dim aRecCount As Integer = 0

        If frmMain.radDb.Checked Then
            objSrcCmd = New OleDbCommand
            adpSrc = New OleDbDataAdapter
        Else
            objSrcCmd = New OdbcCommand
            adpSrc = New OdbcDataAdapter
        End If

        sSrcSQL = customersTable

        sSrcSQL = "SELECT * FROM " & sSrcSQL

        objSrcCmd.Connection = conSrc
        objSrcCmd.CommandText = sSrcSQL

        adpSrc.SelectCommand = objSrcCmd
        adpSrc.Fill(objSrcDataTable)

        aRecCount = objSrcDataTable.Rows.Count

        Dim aStatus As New Status(aRecCount)
        ' A single list is shared by all rows. ProcessCustomers stores and clears it after each
        ' customer it stores.
        Dim customerLogs As New List(Of Domain.ConversionLog)
        Dim drSrc
        drSrc = objSrcCmd.executeReader

        Do While drSrc.Read
            aStatus.incrementCount()
            ProcessCustomers(drSrc, sqlDestConnection, aStatus, customerLogs)
        Loop

        drSrc.Close()
        objSrcCmd.Dispose()
        objDestCmd.Dispose()

    End Sub
    ''' <summary>
    ''' Each column is read by a fixed name (Name, Address1, Address2, City, State, Zip, Phone, Fax,
    ''' EMail, Contact, CreditCustomer, DebitCustomer, CustomerCode). Each value is passed through
    ''' Cleaner.cleanText with a new ConversionLog tagged Customers, then handed to the matching
    ''' validator setter. After Validate, InsertCustomer stores the customer and the shared logs are
    ''' flushed and cleared. Any exception skips the rest of the row and writes one log entry naming
    ''' the customer.
    ''' </summary>
    Public Sub ProcessCustomers(ByVal dataReader As Object, ByVal con As SqlClient.SqlConnection, ByVal status As Status, ByVal logs As List(Of Domain.ConversionLog))

        Dim customerValidator As New CustomersValidator
        Dim customerName As String = String.Empty
        Dim log As Domain.ConversionLog
        Try
            Dim address1, address2, city, contact, credit, externalId, debit, email, fax, name, phone, state, zip As String
            Dim customer As Domain.Customer
            ' Populate fields
            name = GlobalMethods.GetDataField(dataReader, "Name")
            ' customerName keeps the uncleaned name for the exception message, because name is
            ' overwritten with the cleaned value.
            customerName = name
            log = New Domain.ConversionLog() With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString()}
            name = Cleaner.cleanText(name, logs, log)

            customerValidator.setName(name)

            status.UpdateStatus("Converting customer " & name, False)

            address1 = GlobalMethods.GetDataField(dataReader, "Address1")
            log = New Domain.ConversionLog() With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString()}
            address1 = Cleaner.cleanText(address1, logs, log)
            customerValidator.setAddress1(address1)
            address2 = GlobalMethods.GetDataField(dataReader, "Address2")
            log = New Domain.ConversionLog() With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString()}
            address2 = Cleaner.cleanText(address2, logs, log)
            customerValidator.setAddress2(address2)
            city = GlobalMethods.GetDataField(dataReader, "City")
            log = New Domain.ConversionLog() With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString()}
            city = Cleaner.cleanText(city, logs, log)
            customerValidator.setCity(city)
            state = GlobalMethods.GetDataField(dataReader, "State")
            log = New Domain.ConversionLog() With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString()}
            state = Cleaner.cleanText(state, logs, log)
            customerValidator.setState(state)
            zip = GlobalMethods.GetDataField(dataReader, "Zip")
            log = New Domain.ConversionLog() With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString()}
            zip = Cleaner.cleanText(zip, logs, log)
            customerValidator.setZip(zip)
            phone = GlobalMethods.GetDataField(dataReader, "Phone")
            log = New Domain.ConversionLog() With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString()}
            phone = Cleaner.cleanText(phone, logs, log)
            customerValidator.setPhone(phone)
            fax = GlobalMethods.GetDataField(dataReader, "Fax")
            log = New Domain.ConversionLog() With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString()}
            fax = Cleaner.cleanText(fax, logs, log)
            customerValidator.setFax(fax)
            email = GlobalMethods.GetDataField(dataReader, "EMail")
            log = New Domain.ConversionLog() With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString()}
            email = Cleaner.cleanText(email, logs, log)
            customerValidator.setEMail(email)
            contact = GlobalMethods.GetDataField(dataReader, "Contact")
            log = New Domain.ConversionLog() With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString()}
            contact = Cleaner.cleanText(contact, logs, log)
            customerValidator.setContact(contact)
            credit = GlobalMethods.GetDataField(dataReader, "CreditCustomer")
            log = New Domain.ConversionLog() With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString()}
            credit = Cleaner.cleanText(credit, logs, log)
            customerValidator.setCredit(credit)
            debit = GlobalMethods.GetDataField(dataReader, "DebitCustomer")
            log = New Domain.ConversionLog() With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString()}
            debit = Cleaner.cleanText(debit, logs, log)
            customerValidator.setDebit(debit)
            externalId = GlobalMethods.GetDataField(dataReader, "CustomerCode")
            log = New Domain.ConversionLog() With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString()}
            externalId = Cleaner.cleanText(externalId, logs, log)
            customerValidator.setExternalID(externalId)

            customer = customerValidator.Validate

            InsertCustomer(con, customer)

            ' Logs are stored and cleared per customer, so each batch written holds only this
            ' row's cleaning messages.
            If logs.Any Then
                'Store logs
                ConversionLogProvider.StoreConversionLogs(logs)

                'Clear logs
                logs.Clear()
            End If
        Catch e As Exception
            GlobalMethods.WriteConversionLog(0, String.Empty, String.Empty, String.Empty, e.Message, If(e.InnerException IsNot Nothing, e.InnerException.ToString(), String.Empty), "Exception occurred processing customer record for " & customerName, GlobalMethods.ConversionSections.Customers.ToString(), GlobalMethods.EventType.Exception.ToString())

        End Try

    End Sub
    ''' <summary>
    ''' Returns the new customer ID from GlobalMethods.GetNewRecordID on the Customers table, or 0
    ''' when storing throws.
    ''' </summary>
    Public Function InsertCustomer(ByVal sqlConnection As SqlConnection, ByVal customer As Domain.Customer) As Integer
        Dim customerID As Integer
        Try
            ConversionStorage.DataController.Customers.StoreCustomer(customer)
            customerID = GlobalMethods.GetNewRecordID(sqlConnection, "Customers")
        Catch e As Exception
            GlobalMethods.WriteConversionLog(0, String.Empty, String.Empty, String.Empty, e.Message, If(e.InnerException IsNot Nothing, e.InnerException.ToString(), String.Empty), "Exception occurred writing customer record", GlobalMethods.ConversionSections.Customers.ToString(), GlobalMethods.EventType.Exception.ToString())
            customerID = 0
        End Try
        Return customerID
    End Function
    ''' <summary>
    ''' Streams every row of documentsTable into ProcessDocumentRecords, sharing one log list and
    ''' one destination command. The progress total comes from SELECT COUNT(*) when the application
    ''' is network-deployed or frmMain.chkDataTable is unchecked; otherwise the whole table is
    ''' filled into memory once just to count it.
    ''' </summary>
    Public Sub ConvertDocuments(ByVal conSrc As Object, ByVal sqlDestConnection As SqlConnection)

        Dim objSrcDataTable As New DataTable
        Dim objDestCmd As New SqlCommand
        Dim sDocLogs As New List(Of ConversionStorage.Domain.ConversionLog)
        Dim sDocLog As New ConversionStorage.Domain.ConversionLog
        Dim objSrcCmd, objSrcCmd1, adpSrc
        Dim objDr
        Dim sSQL As String = String.Empty
        Dim sSrcSQL As String
        Dim iRecCount As Integer = 0

        If frmMain.radDb.Checked Then
            objSrcCmd = New OleDb.OleDbCommand
            objSrcCmd1 = New OleDb.OleDbCommand
            adpSrc = New OleDb.OleDbDataAdapter
        Else
            objSrcCmd = New OdbcCommand
            objSrcCmd1 = New OdbcCommand
            adpSrc = New OdbcDataAdapter
        End If

        sSQL = documentsTable

        objSrcCmd.Connection = conSrc
        objSrcCmd1.Connection = conSrc

        objDestCmd.Connection = sqlDestConnection

        sSrcSQL = "SELECT * FROM " & sSQL
        objSrcCmd.CommandText = sSrcSQL

        If ApplicationDeployment.IsNetworkDeployed Or frmMain.chkDataTable.Checked = False Then
            sSrcSQL = "SELECT COUNT(*) FROM " & documentsTable
            objSrcCmd1.CommandText = sSrcSQL

            ' Appending "" to the scalar and then applying Val turns a null or non-numeric result
            ' into 0 instead of throwing.
            iRecCount = CInt(Val(objSrcCmd1.ExecuteScalar & ""))
        Else
            adpSrc.SelectCommand = objSrcCmd
            ' A CommandTimeout of 0 removes the time limit, because this fill reads every document
            ' row.
            adpSrc.SelectCommand.CommandTimeout = 0


            adpSrc.Fill(objSrcDataTable)
            iRecCount = objSrcDataTable.Rows.Count
        End If

        Dim aStatus As New Status(iRecCount)

        ' The reader re-runs SELECT *, so rows are processed in the order the source returns them.
        objDr = objSrcCmd.executeReader

        Do While objDr.Read
            aStatus.incrementCount()
            ProcessDocumentRecords(objDr, sqlDestConnection, objDestCmd, aStatus, sDocLogs, Nothing)
        Loop


        objDr.Close()
        objDestCmd.Dispose()
        objSrcCmd.Dispose()
        objSrcCmd1.Dispose()

    End Sub
    ''' <summary>
    ''' Builds an old-code to new-code dictionary from instrumentsMappingTable, using the ODBC
    ''' command and adapter the caller supplies. The query excludes NULL OldCode values. A repeated
    ''' OldCode makes Dictionary.Add throw ArgumentException, and a NULL NewCode makes the String
    ''' conversion throw, so every mapping row needs a unique OldCode and a non-null NewCode.
    ''' </summary>
    Public Function loadInstrumentsMappingFile(ByVal odbcSrcCommand As OdbcCommand, ByVal odbcDataAdapter As OdbcDataAdapter) As Dictionary(Of String, String)
        Dim sSrcSQL As String
        Dim objSrcDataTable As New DataTable

        Dim dict As New Dictionary(Of String, String)


        sSrcSQL = "SELECT OldCode, NewCode FROM " & instrumentsMappingTable & " where OldCode IS NOT NULL"

        odbcSrcCommand.CommandText = sSrcSQL
        odbcDataAdapter.SelectCommand = odbcSrcCommand
        odbcDataAdapter.Fill(objSrcDataTable)

        Dim dr As OdbcDataReader = odbcSrcCommand.ExecuteReader
        Dim newCode As String = String.Empty
        Dim oldCode As String = String.Empty
        While dr.Read
            oldCode = dr.Item("OldCode")
            newCode = dr.Item("NewCode")
            dict.Add(oldCode, newCode)
        End While
        dr.Close()
        Return dict
    End Function
    ''' <summary>
    ''' Returns "MISC" for a null or empty instrument; any other value comes back unchanged, so
    ''' "DEED" stays "DEED".
    ''' </summary>
    Public Function mapDocType(sInstrument As String) As String
        If String.IsNullOrEmpty(sInstrument) Then
            Return "MISC"
        Else
            If sInstrument.Equals("") Then
                Return ""
            Else
                Return sInstrument
            End If
        End If
    End Function
    ''' <summary>
    ''' Turns one source row into a destination document. It resolves the department and doc number,
    ''' repairs and parses the recording date and time, parses the document and return dates, splits
    ''' the return address, scales the money fields and validates. In add mode it may create a
    ''' receipt, then stores the document, its ConversionKey, its DocumentInstrument, an event log
    ''' and fees. In update mode it merges the values into the existing document found by number and
    ''' department.
    ''' </summary>
    Public Sub ProcessDocumentRecords(ByVal dataReader As Object, ByVal sqlDestConnection As SqlClient.SqlConnection, ByVal cmdDest As SqlCommand, ByVal status As Status, ByVal logsList As List(Of ConversionStorage.Domain.ConversionLog), ByVal instMap As Dictionary(Of String, String))
        Dim newDocValidator As New DocumentsValidator

        ' Carries the doc number into every log entry written for this row. It starts as "Unknown"
        ' so that entries written before the number is read still carry a value.
        Dim sectionLog As New ConversionStorage.Domain.ConversionLog With {.DocNumber = "Unknown", .ConversionSection = GlobalMethods.ConversionSections.Documents.ToString()}
        Dim sDocInstCode As String = String.Empty
        Dim sBook As String = String.Empty
        Dim sAction As String = String.Empty
        Dim iDocID As Integer = 0
        ' The mode comes from frmMain.radAddDocs: add mode inserts new records with receipts and
        ' fees, and any other setting updates documents found by number.
        If frmMain.radAddDocs.Checked Then
            sAction = "Add Records"
        Else
            sAction = "Update Records"
        End If

        Try

            Dim sDeptName As String = frmMain.cboDepartments.Text
            ' Department lookup order: the department combo text first, then
            ' documentDefaultDeptName, then ID 1 when both are empty.
            Dim docDeptId As Integer = 1

            If Not String.IsNullOrEmpty(sDeptName) Then
                docDeptId = GlobalMethods.GetDepartmentID(sqlDestConnection, sDeptName)
            ElseIf Not String.IsNullOrEmpty(documentDefaultDeptName) Then
                docDeptId = GlobalMethods.GetDepartmentID(sqlDestConnection, documentDefaultDeptName)
            End If

            newDocValidator.setDepartmentID(docDeptId)

            Dim sDocNum As String = "Unknown"
            ' When sDocNumberField is empty, the number stays "Unknown" and setDocNumber is not
            ' called.
            If Not String.IsNullOrEmpty(sDocNumberField) Then
                sDocNum = GlobalMethods.GetDataField(dataReader, sDocNumberField)
                If String.IsNullOrEmpty(sDocNum) Then sDocNum = GlobalMethods.GetDataField(dataReader, sBackupDocNumberField)

                If String.IsNullOrEmpty(sDocNum) Then sDocNum = "Unknown"

                sectionLog.DocNumber = sDocNum

                ' The log's DocNumber is set to the raw value before cleaning, so cleaning
                ' messages cite the number as it appears in the source.
                sDocNum = Cleaner.cleanText(sDocNum, logsList, sectionLog)
                newDocValidator.setDocNumber(sDocNum)

            End If


            status.UpdateStatus("Processing doc " & sDocNum, False)

            Dim sRecDate As String
            Dim sRecMMDD As String = GlobalMethods.GetDataField(dataReader, recordDateMMDDField)
            Dim sRecYYYY As String = GlobalMethods.GetDataField(dataReader, recordDateYYYYField)

            Dim sRecTime As String = GlobalMethods.GetDataField(dataReader, recordTimeField)
            Dim sRecTimeAofP As String = GlobalMethods.GetDataField(dataReader, recordTimeAorP)

            ' sRecDate keeps the original MMDD+YEAR text. It is used only as the original value in
            ' the date log messages, never for parsing.
            sRecDate = sRecMMDD & sRecYYYY

            Dim sDocDate As String = GlobalMethods.GetDataField(dataReader, documentDateField)
            Dim sReturnDate As String = GlobalMethods.GetDataField(dataReader, returnDateField)

            ' Set by any repair of the recording date or time. It triggers one summary log showing
            ' the original text and the rebuilt string.
            Dim IsInvalidField As Boolean = False

            ' A month/day of "0000" is replaced from the document date, or failing that the return
            ' date, by taking the last four characters of the yyyyMMdd or yyMMdd string, so
            ' "19980315" and "980315" give "0315". A source date of another length, or starting
            ' "0000" or "9999", is skipped, and when both are skipped "0101" is used.
            If sRecMMDD = "0000" Then
                If (sDocDate.Length = 8 Or sDocDate.Length = 6) And Not sDocDate.StartsWith("0000") And Not sDocDate.StartsWith("9999") Then
                    sRecMMDD = sDocDate.Substring(sDocDate.Length - 4)
                ElseIf (sReturnDate.Length = 8 Or sReturnDate.Length = 6) And Not sReturnDate.StartsWith("0000") And Not sReturnDate.StartsWith("9999") Then
                    sRecMMDD = sReturnDate.Substring(sReturnDate.Length - 4)
                Else
                    sRecMMDD = "0101"
                End If

                IsInvalidField = True
            Else
                ' A zero month alone ("0015") becomes "0115", and a zero day alone ("0300")
                ' becomes "0301". Each repair flags the row. A blank month/day is left to fail the
                ' parse below and take the default date.
                If sRecMMDD.StartsWith("00") Then
                    sRecMMDD = "01" & sRecMMDD.Substring(2)

                    IsInvalidField = True
                ElseIf sRecMMDD.Length >= 2 AndAlso sRecMMDD.Substring(2) = "00" Then
                    sRecMMDD = sRecMMDD.Substring(0, 2) & "01"

                    IsInvalidField = True
                End If
            End If

            ' A zero year takes the first four characters of the document date, or failing that
            ' the return date, otherwise "1800", with a six-digit date read as 19yyMMdd as below.
            ' For example, "19980315" and "980315" give "1998".
            If sRecYYYY = "0000" Then
                If (sDocDate.Length = 8 Or sDocDate.Length = 6) And Not sDocDate.StartsWith("0000") And Not sDocDate.StartsWith("9999") Then
                    sRecYYYY = If(sDocDate.Length = 6, "19" & sDocDate, sDocDate).Substring(0, 4)
                ElseIf (sReturnDate.Length = 8 Or sReturnDate.Length = 6) And Not sReturnDate.StartsWith("0000") And Not sReturnDate.StartsWith("9999") Then
                    sRecYYYY = If(sReturnDate.Length = 6, "19" & sReturnDate, sReturnDate).Substring(0, 4)
                Else
                    sRecYYYY = "1800"
                End If
                IsInvalidField = True
            End If

            ' A blank or "0000" time becomes 0800 AM without flagging the row as repaired.
            If sRecTime = "0000" Or String.IsNullOrEmpty(sRecTime) Then
                sRecTime = "0800"
                sRecTimeAofP = "AM"
            Else
                ' Hours and minutes are compared as two-character strings, which orders correctly
                ' only for zero-padded digits. Hour "13" or "00" becomes "08", and minute "75"
                ' becomes "59"; either change flags the row.
                Dim aHour As String = sRecTime.Substring(0, 2)
                Dim aMin As String = sRecTime.Substring(2)

                If aHour < "01" Or aHour > "12" Then
                    aHour = "08"
                    IsInvalidField = True
                End If

                If aMin > "59" Then
                    aMin = "59"
                    IsInvalidField = True
                End If

                sRecTime = aHour & aMin

            End If

            ' A missing AM/PM is inferred by comparing the whole hhmm string with "01" and "06",
            ' so "0100" to "0559" compare inside that range. Those times, and any time starting
            ' with "12", get PM; "0600" to "1159" get AM. For example, "0230" becomes PM and
            ' "0600" becomes AM.
            If String.IsNullOrEmpty(sRecTime) Or String.IsNullOrEmpty(sRecTimeAofP) Then
                If String.IsNullOrEmpty(sRecTime) Then
                    sRecTime = "0800"
                End If
                If String.IsNullOrEmpty(sRecTimeAofP) Then
                    If sRecTime >= "01" And sRecTime <= "06" Or sRecTime.StartsWith("12") Then
                        sRecTimeAofP = "PM"
                    Else
                        sRecTimeAofP = "AM"
                    End If

                End If
            End If

            ' Assembled to match REC_DATE_FORMAT, for example "0315" + "1998" + " 0230 PM" gives
            ' "03151998 0230 PM".
            Dim sRecDateTime As String = sRecMMDD & sRecYYYY & " " & sRecTime & " " & sRecTimeAofP


            Dim docRecDate As DateTime? = Nothing
            ' If parsing throws or returns no value, the fixed fallback timestamp is used and the
            ' original MMDD+YEAR is logged. IsInvalidField is then cleared so the repair summary
            ' below is not written as well.
            Try
                docRecDate = GlobalMethods.ParseDateTime(sRecDateTime, "RecDate", logsList, sectionLog, REC_DATE_FORMAT)
                If Not docRecDate.HasValue Then
                    Throw New InvalidExpressionException
                End If
            Catch ex As Exception
                docRecDate = GlobalMethods.ParseDateTime("01011800 0800 AM", "RecDate", logsList, sectionLog, REC_DATE_FORMAT)
                ConversionLogWriter.logErrorMessages("RecDate", GlobalMethods.EventType.Invalid_Entry.ToString().Replace("_", " "),
                                                     "Invalid Rec Date", "Invalid Rec Date using default date",
                                                     "RecDate: " & sRecDate, "1/1/1800 0800 AM", logsList, sectionLog)
                IsInvalidField = False
            End Try

            ' One log entry shows both the original and the rebuilt value, so every repaired
            ' recording date can be traced back to its source.
            If IsInvalidField Then
                ConversionLogWriter.logErrorMessages("RecDate", GlobalMethods.EventType.Invalid_Entry.ToString().Replace("_", " "),
                                                     "Invalid Rec Date", "Invalid Rec Date using new value",
                                                     "RecDate: " & sRecDate, sRecDateTime, logsList, sectionLog)

            End If

            newDocValidator.setRecordingDateTime(docRecDate, DEFAULT_DATE, logsList, sectionLog)

            ' Document dates that start with "0000" or "9999", or equal "20000000", are treated as
            ' absent and leave the document date unset. Six-digit values get "19" prefixed; any
            ' other length besides 8 is logged and blanked, and ParseDate then receives an empty
            ' string.
            If Not sDocDate.StartsWith("0000") And Not sDocDate.StartsWith("9999") And Not sDocDate.Equals("20000000") Then

                If sDocDate.Length = 6 Then
                    sDocDate = "19" & sDocDate
                ElseIf sDocDate.Length <> 8 Then
                    ConversionLogWriter.logErrorMessages("DocDate", GlobalMethods.EventType.Invalid_Entry.ToString().Replace("_", " "),
                                                         "Invalid Doc Date", "Invalid Doc Date using new value",
                                                         "DocDate: " & sDocDate, "", logsList, sectionLog)
                    sDocDate = ""
                End If


                Dim docDate As DateTime? = Nothing
                Try
                    docDate = GlobalMethods.ParseDate(sDocDate, "DocDate", logsList, sectionLog, INST_DATE_FORMAT)
                    newDocValidator.setDocumentDate(docDate, logsList, sectionLog)

                Catch ex As Exception
                    ConversionLogWriter.logErrorMessages("DocDate", GlobalMethods.EventType.Invalid_Entry.ToString().Replace("_", " "),
                                                         "Invalid Doc Date", "Invalid Doc Date using default date",
                                                         "DocDate: " & sDocDate, "", logsList, sectionLog)
                End Try

            End If

            newDocValidator.setReceivedFrom(GlobalMethods.GetDataField(dataReader, receiveFromField), logsList, sectionLog)


            ' Same rules as for the document date, except that "20000000" is not excluded here.
            If Not sReturnDate.StartsWith("0000") And Not sReturnDate.StartsWith("9999") Then

                If sReturnDate.Length = 6 Then
                    sReturnDate = "19" & sReturnDate
                ElseIf sReturnDate.Length <> 8 Then
                    ConversionLogWriter.logErrorMessages("ReturnDate", GlobalMethods.EventType.Invalid_Entry.ToString().Replace("_", " "),
                                                                             "Invalid Return Date", "Invalid Return Date using new value",
                                                                             "ReturnDate: " & sReturnDate, "", logsList, sectionLog)
                    sReturnDate = ""
                End If

                Dim returnDate As DateTime? = Nothing
                Try
                    returnDate = GlobalMethods.ParseDate(sReturnDate, "RetDate", logsList, sectionLog, INST_DATE_FORMAT)
                    newDocValidator.setDateReturned(returnDate, logsList, sectionLog)
                Catch ex As Exception
                    ConversionLogWriter.logErrorMessages("RetDate", GlobalMethods.EventType.Invalid_Entry.ToString().Replace("_", " "),
                                                                             "Invalid Return Date", "Invalid Return Date using default date",
                                                                             "RetDate: " & sReturnDate, "", logsList, sectionLog)
                End Try

            End If


            newDocValidator.setReturnTo(GlobalMethods.GetDataField(dataReader, returnToField), logsList, sectionLog)

            ' Return address
            Dim sRetName1 As String = GlobalMethods.GetDataField(dataReader, returnAdd1Field)
            Dim sRetName2 As String = GlobalMethods.GetDataField(dataReader, returnAdd2Field)
            Dim sRetName3 As String = GlobalMethods.GetDataField(dataReader, returnAdd3Field)
            Dim sRetZip5 As String = GlobalMethods.GetDataField(dataReader, returnZipField)
            Dim sRetZip4 As String = GlobalMethods.GetDataField(dataReader, returnZip4Field)

            Dim sAdd1 As String = ""
            Dim sAdd2 As String = ""
            Dim sCity As String = ""
            Dim sState As String = ""
            Dim sZip As String = ""

            ' When either zip part is present, RETNAME2 and RETNAME3 become the street lines, and
            ' RETNAME4 is split into city and state at its last comma, or failing that its last
            ' space. "SOUTH DAKOTA" is shortened to "SD" first, so "SPRINGFIELD SOUTH DAKOTA"
            ' gives city "SPRINGFIELD" and state "SD". A line with neither a comma nor a space
            ' becomes the city.
            If Not String.IsNullOrEmpty(sRetZip5) Or Not String.IsNullOrEmpty(sRetZip4) Then
                sAdd1 = sRetName1
                sAdd2 = sRetName2
                sRetName3 = sRetName3.Replace("SOUTH DAKOTA", "SD")
                If sRetName3.Contains(",") Then
                    sCity = sRetName3.Substring(0, sRetName3.LastIndexOf(",")).Trim
                    sState = sRetName3.Substring(sRetName3.LastIndexOf(",") + 1).Trim
                ElseIf sRetName3.Contains(" ") Then
                    sCity = sRetName3.Substring(0, sRetName3.LastIndexOf(" ")).Trim
                    sState = sRetName3.Substring(sRetName3.LastIndexOf(" ") + 1).Trim
                Else
                    sCity = sRetName3
                End If
                ' The zip becomes "12345-6789" only when both parts exist. When only Zip4 is
                ' present the zip stays empty, because the Zip5 value is what gets assigned.
                If Not String.IsNullOrEmpty(sRetZip5) And Not String.IsNullOrEmpty(sRetZip4) Then
                    sZip = sRetZip5 & "-" & sRetZip4
                Else
                    sZip = sRetZip5
                End If

            Else
                ' With no zip there is no city/state split. An empty third line pulls the second
                ' line down, the first two lines are joined with a comma into address 1, and the
                ' third line becomes address 2. For example, "PO BOX 5", "", "ANYTOWN SD" gives
                ' address 1 "PO BOX 5" and address 2 "ANYTOWN SD".
                If String.IsNullOrEmpty(sRetName3) Then
                    sRetName3 = sRetName2
                    sRetName2 = ""
                End If

                If Not String.IsNullOrEmpty(sRetName1) And Not String.IsNullOrEmpty(sRetName2) Then
                    sAdd1 = sRetName1 & "," & sRetName2
                ElseIf Not String.IsNullOrEmpty(sRetName1) Then
                    sAdd1 = sRetName1
                ElseIf Not String.IsNullOrEmpty(sRetName2) Then
                    sAdd1 = sRetName2
                End If

                sAdd2 = sRetName3

            End If

            newDocValidator.setReturnAdd1(sAdd1, logsList, sectionLog)
            newDocValidator.setReturnAdd2(sAdd2, logsList, sectionLog)
            newDocValidator.setReturnCity(sCity, logsList, sectionLog)
            newDocValidator.setReturnState(sState, logsList, sectionLog)
            newDocValidator.setReturnZip(sZip, logsList, sectionLog)


            newDocValidator.setPages(GlobalMethods.GetDataFieldAsInteger(dataReader, pagesField, logsList, sectionLog), logsList, sectionLog)

            ' Divided by 100 only when positive, so 12500 becomes 125.00, while 0 stays 0.
            Dim iFees As Decimal = GlobalMethods.GetDataFieldAsDecimal(dataReader, feeField, logsList, sectionLog)
            If iFees > 0 Then iFees = iFees / 100

            newDocValidator.setFilingFee(iFees, logsList, sectionLog)

            Dim iConsideration As Decimal = GlobalMethods.GetDataFieldAsDecimal(dataReader, considerationField, logsList, sectionLog)
            If iConsideration > 0 Then iConsideration = iConsideration / 100

            newDocValidator.setConsideration(iConsideration, logsList, sectionLog)

            sDocInstCode = GlobalMethods.GetDataField(dataReader, docInstCodeField)



            ' The raw code is passed without using the instrument mapping dictionary; the
            ' validator also receives the destination connection.
            newDocValidator.setInstrumentCode(sqlDestConnection, sDocInstCode, logsList, sectionLog)

            newDocValidator.setBook(GlobalMethods.GetDataField(dataReader, docBookField), logsList, sectionLog)
            newDocValidator.setPage(GlobalMethods.GetDataField(dataReader, docPageField), logsList, sectionLog)

            newDocValidator.setNotes(GlobalMethods.GetDataField(dataReader, docNotesField), logsList, sectionLog)

            ' Added Mortgage Amount 20080319

            newDocValidator.setMortgageAmount(GlobalMethods.GetDataFieldAsDecimal(dataReader, mortgageAmountField, logsList, sectionLog), logsList, sectionLog)

            newDocValidator.seteRecorded(GlobalMethods.GetDataFieldAsBoolean(dataReader, eRecordedField, logsList, sectionLog), logsList, sectionLog)


            ' Paid on the validated document decides whether the receipt, fee and receipt-item
            ' steps below run.
            Dim newDocumentValueObject As Domain.Document = newDocValidator.Validate(logsList)
            Dim paid As Decimal = newDocumentValueObject.Paid

            If sAction = "Update Records" Then
                status.UpdateStatus("Updating existing doc " & sDocNum, False)

                ' In update mode the target is matched by doc number within docDeptId. When no
                ' match is found, only a log entry is written.
                iDocID = GlobalMethods.GetDocID(sqlDestConnection, sDocNum, docDeptId)
                If iDocID > 0 Then
                    ' The instrument ID is read from the existing document first; it identifies
                    ' the DocumentInstrument row that the new values are merged into.
                    Dim instrumentId As Integer = GlobalMethods.GetDocInstrumentID(sqlDestConnection, iDocID)
                    Dim documentToUpdate As Domain.Document = ConversionStorage.DataController.Documents.GetDocument(sDocNum, docDeptId)
                    ' UpdateExistingDocFields merges the newly validated values into the stored
                    ' document before it is written back.
                    documentToUpdate = GlobalMethods.UpdateExistingDocFields(documentToUpdate, newDocumentValueObject)

                    ConversionStorage.DataController.Documents.UpdateDocument(documentToUpdate)

                    Dim updateDocInstVo As DocumentInstrument = newDocValidator.ValidateDocInstrument(iDocID)

                    ' Book and page are read again from the reader as raw text, replacing what the
                    ' validator put into the DocumentInstrument value.
                    updateDocInstVo.Book = GlobalMethods.GetDataField(dataReader, docBookField)
                    updateDocInstVo.Page = GlobalMethods.GetDataField(dataReader, docPageField)

                    Dim currentDocInstrument As Domain.DocumentInstrument = ConversionStorage.DataController.DocumentInstruments.GetDocInstrument(instrumentId)


                    currentDocInstrument = GlobalMethods.UpdateExistingDocInstrumentFields(currentDocInstrument, updateDocInstVo)

                    ConversionStorage.DataController.DocumentInstruments.UpdateDocumentInstrument(currentDocInstrument)

                    ' Write to receipt record in case they are building volume
                    If paid > 0 Then
                        ' The fee and the receipt are updated against the receipt already
                        ' on the stored document, and only when this row carries a positive
                        ' payment.
                        GlobalMethods.UpdateConvertedReceiptItems(sqlDestConnection, iDocID, documentToUpdate.ReceiptID, updateDocInstVo.InstrumentId, paid)
                        GlobalMethods.UpdateConvertedTransactions(sqlDestConnection, iDocID, documentToUpdate.ReceiptID, paid)
                    End If

                Else
                    GlobalMethods.WriteConversionLog(0, sectionLog.DocNumber, sBook, sDocInstCode, "Unable to find existing docId", "No DocID found", "Unable to find document docId to do update", GlobalMethods.ConversionSections.Documents.ToString(), GlobalMethods.EventType.Invalid_Entry.ToString())
                End If

            Else
                status.UpdateStatus("Inserting new doc " & sDocNum, False)

                Dim iReceiptID As Integer = 0
                Dim sReceiptNum As String = String.Empty
                If paid > 0 Then
                    ' Receipt numbers are "CO" followed by the current receipt count plus 1,
                    ' padded to six digits, so 41 existing receipts give "CO000042".
                    Dim iReceiptCount As Integer = GlobalMethods.GetReceiptCount(sqlDestConnection) + 1
                    sReceiptNum = "CO" & iReceiptCount.ToString.PadLeft(6, "0"c)

                    ' The receipt is dated with the document's validated recording date and time;
                    ' CreateDateTime is the moment of conversion.
                    Dim newReceipt As New ConversionStorage.Domain.Receipt With {.ReceiptNumber = sReceiptNum, .ReceiptDateTime = newDocumentValueObject.RecordDateTime, .CreateDateTime = Now(), .Amount = paid}

                    ConversionStorage.DataController.receipt.StoreReceipt(newReceipt)
                    ' The new receipt's ID is set on the document before the document is stored,
                    ' so the document row references it.
                    iReceiptID = GlobalMethods.GetNewRecordID(sqlDestConnection, "Receipts")

                    newDocumentValueObject.ReceiptID = iReceiptID
                End If


                ' InsertDocRecord returns 0 on failure. That skips the conversion key, the
                ' instrument link, the event log and the fees for this row.
                If InsertDocRecord(sqlDestConnection, newDocumentValueObject) > 0 Then
                    iDocID = GlobalMethods.GetNewRecordID(sqlDestConnection, "Documents")

                    ' Read the source link key so the new document can be matched later
                    Dim sConversionKey As String = GlobalMethods.GetDataField(dataReader, sDocLinkKeyField)

                    ' The ConversionKey maps the source link key to the new DocID. Parties,
                    ' related docs and images depend on it to find this document.
                    Dim conversionKeyValueObject As New Domain.ConversionKey With {.DocID = iDocID, .DocumentID = sConversionKey, .Department = String.Empty, .AttachmentID = String.Empty}
                    ConversionStorage.DataController.ConversionKeyProvider.StoreConversionKey(conversionKeyValueObject)

                    ' The DocumentInstrument is validated only at this point because it needs the
                    ' new DocID.
                    Dim docInstValueObject As Domain.DocumentInstrument = newDocValidator.ValidateDocInstrument(iDocID)
                    ConversionStorage.DataController.DocumentInstruments.StoreDocumentInstrument(docInstValueObject)

                    GlobalMethods.InsertEventLogs(sqlDestConnection, iDocID, sectionLog.DocNumber, 1, 0)

                    ' Insert Document Fee if Doc Paid >0 
                    If paid > 0 Then
                        ' The fee records the full paid amount against the new receipt, document,
                        ' instrument and department. No fee row is written for an unpaid document.
                        GlobalMethods.InsertFees(sqlDestConnection, iReceiptID, iDocID, docInstValueObject.InstrumentId, docDeptId, paid)
                    End If
                End If
            End If

            ' Every log entry gathered for this row is stamped with the final DocID, which is 0 if
            ' none was found or created, before the shared list is stored and cleared.
            If logsList.Any Then
                For Each aLogItem As Domain.ConversionLog In logsList
                    aLogItem.DocID = iDocID
                Next
                ConversionLogProvider.StoreConversionLogs(logsList)
                'Clear logs
                logsList.Clear()
            End If
        Catch ex As Exception
            ' Any exception abandons the remaining steps for this row and writes one
            ' Documents-section log with the doc number and the instrument code read so far.
            GlobalMethods.WriteConversionLog(0, sectionLog.DocNumber, sBook, sDocInstCode, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString(), String.Empty), "Exception occurred creating document record", GlobalMethods.ConversionSections.Documents.ToString(), GlobalMethods.EventType.Exception.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Stores the document and returns the newest Documents ID, or 0 when the store throws. Callers
    ''' treat a positive result as success.
    ''' </summary>
    Public Function InsertDocRecord(ByVal con As SqlClient.SqlConnection, ByVal document As Domain.Document) As Integer
        Dim docID As Integer
        Try
            ConversionStorage.DataController.Documents.StoreDocument(document)
            docID = GlobalMethods.GetNewRecordID(con, "Documents")
        Catch ex As Exception
            GlobalMethods.WriteConversionLog(0, document.DocNumber, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString(), String.Empty), "Exception occurred writing document record", GlobalMethods.ConversionSections.Documents.ToString(), GlobalMethods.EventType.Exception.ToString())
            docID = 0
        End Try
        Return docID
    End Function
    ''' <summary>
    ''' Makes two passes over the party tables, grantors first and then grantees. Each pass filters
    ''' by the party-type column and is ordered by sPartySortField when that is set. Each pass sizes
    ''' a Status from a DataTable fill, then streams rows through the provider's own reader type
    ''' into ProcessParties, sharing one log list that ProcessParties flushes after every row.
    ''' </summary>
    Public Sub ConvertParties(ByVal conSrc As Object, ByVal sqlDestConnection As SqlConnection)
        Dim objSrcDataTable As New DataTable
        Dim objDestCmd As New SqlCommand

        Dim sSrcSQL As String = String.Empty
        Dim rowCount As Integer = 0


        Dim objDr As OleDbDataReader
        Dim objDr1 As OdbcDataReader
        Dim adpSrc
        Dim objSrcCmd
        Dim logs As New List(Of ConversionStorage.Domain.ConversionLog)


        If frmMain.radDb.Checked Then
            objSrcCmd = New OleDbCommand
            adpSrc = New OleDbDataAdapter
        Else
            objSrcCmd = New OdbcCommand
            adpSrc = New OdbcDataAdapter
        End If

        ' Grantors
        Dim sTable As String = grantorsTable

        objSrcCmd.Connection = conSrc
        objDestCmd.Connection = sqlDestConnection

        ' The type value is spliced into the SQL between single quotes, so it must be a literal
        ' the source can compare against sPartyTypeField as text.
        sSrcSQL = "SELECT * FROM " & sTable & " where " & sPartyTypeField & " = '" & sGrantorType & "'"

        If Not String.IsNullOrEmpty(sPartySortField) Then
            sSrcSQL = sSrcSQL & " ORDER BY " & sPartySortField
        End If

        objSrcCmd.CommandText = sSrcSQL
        adpSrc.SelectCommand = objSrcCmd

        Dim objGrantorsDataTable As New DataTable
        ' This fill only counts rows for the Status; the rows themselves come from the reader
        ' below.
        adpSrc.Fill(objGrantorsDataTable)
        rowCount = objGrantorsDataTable.Rows.Count
        Dim objStatus As New Status(rowCount)

        If frmMain.radDb.Checked Then
            objDr = objSrcCmd.executeReader
            Do While objDr.Read
                ProcessParties(objDr, sqlDestConnection, PartiesValidator.PartyType.Grantor, objStatus, logs)
            Loop
            objDr.Close()
        Else
            objDr1 = objSrcCmd.executeReader
            Do While objDr1.Read
                ProcessParties(objDr1, sqlDestConnection, PartiesValidator.PartyType.Grantor, objStatus, logs)
            Loop
            objDr1.Close()

        End If

        ' A new command and adapter are used for the grantee pass; the grantor reader was closed
        ' above.
        If frmMain.radDb.Checked Then
            objSrcCmd = New OleDbCommand
            adpSrc = New OleDbDataAdapter
        Else
            objSrcCmd = New OdbcCommand
            adpSrc = New OdbcDataAdapter
        End If

        ' Grantees
        sTable = granteesTable

        objSrcDataTable = New DataTable

        objSrcCmd.Connection = conSrc
        objDestCmd.Connection = sqlDestConnection

        sSrcSQL = "SELECT * FROM " & sTable & " where " & sPartyTypeField & " = '" & sGranteeType & "'"

        If Not String.IsNullOrEmpty(sPartySortField) Then
            sSrcSQL = sSrcSQL & " ORDER BY " & sPartySortField
        End If

        objSrcCmd.CommandText = sSrcSQL
        adpSrc.SelectCommand = objSrcCmd

        adpSrc.Fill(objSrcDataTable)
        rowCount = objSrcDataTable.Rows.Count
        objStatus = New Status(rowCount)

        If frmMain.radDb.Checked Then
            objDr = objSrcCmd.executeReader
            Do While objDr.Read
                ProcessParties(objDr, sqlDestConnection, PartiesValidator.PartyType.Grantee, objStatus, logs)

            Loop
            objDr.Close()
        Else
            objDr1 = objSrcCmd.executeReader
            Do While objDr1.Read
                ProcessParties(objDr1, sqlDestConnection, PartiesValidator.PartyType.Grantee, objStatus, logs)
            Loop
            objDr1.Close()
        End If


        objSrcCmd.Dispose()
        objDestCmd.Dispose()

    End Sub
    ''' <summary>
    ''' Stores one party for the document named by the row's link key. The DocID comes from GetKeyId
    ''' and stays 0 when sPartyDocKeyField is empty. The sort order is one more than the value
    ''' GetPartySort returns for that document and party type, so rows must arrive in the intended
    ''' order. The shared list is stored and cleared whether or not the row succeeded.
    ''' </summary>
    Public Sub ProcessParties(ByVal dataReader As Object, ByVal sqlDestConnection As SqlClient.SqlConnection, ByVal partyType As PartiesValidator.PartyType, ByVal status As Status, ByVal logsList As List(Of ConversionStorage.Domain.ConversionLog))
        Dim partiesValidator As New PartiesValidator
        ' Could have more than one document with the same linking key so connect it to the last document on the list

        Dim sectionLog As New ConversionStorage.Domain.ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Parties.ToString()}
        Dim iDocID As Integer
        Try
            Dim sDocLinkKey As String = String.Empty


            If Not String.IsNullOrEmpty(sPartyDocKeyField) Then

                ' The key column is read through the reader's indexer and Trim rather than
                ' GetDataField, so surrounding spaces are removed before the lookup.
                sDocLinkKey = Trim(dataReader(sPartyDocKeyField))
                iDocID = GlobalMethods.GetKeyId(sqlDestConnection, sDocLinkKey)
                sectionLog.DocNumber = sDocLinkKey

            End If

            If partyType = PartiesValidator.PartyType.Grantor Then
                status.UpdateStatus("Converting Grantors for doc link" & sDocLinkKey, False)
            Else
                status.UpdateStatus("Converting Grantees for doc link" & sDocLinkKey, False)
            End If


            partiesValidator.setPartyName(GlobalMethods.GetDataField(dataReader, sPartyNameField), logsList, sectionLog)

            ' Queried for every row, so each stored party raises the next number: if GetPartySort
            ' reports 2 for a document, this party is stored with sort 3.
            Dim sortOrder As Integer = GlobalMethods.GetPartySort(sqlDestConnection, iDocID, partyType)
            partiesValidator.setSortOrder(sortOrder + 1, logsList, sectionLog)

            partiesValidator.setPartyType(partyType)
            partiesValidator.setDocID(iDocID)

            Dim vo As Domain.Party = partiesValidator.Validate

            ' When Validate returns Nothing, nothing is stored for the row and no log entry is
            ' written.
            If vo IsNot Nothing Then
                Parties.StoreParty(vo)
            End If

        Catch ex As Exception
            Dim log As New ConversionStorage.Domain.ConversionLog()
            log.DocID = iDocID
            log.DocNumber = sectionLog.DocNumber
            log.OriginalValue = String.Empty
            log.NewValue = String.Empty
            log.Exception = ex.Message
            log.InnerException = String.Empty
            log.Comment = "Exception occurred writing party record"
            log.ConversionSection = GlobalMethods.ConversionSections.Parties.ToString()
            log.Type = GlobalMethods.EventType.Exception.ToString()
            logsList.Add(log)
        End Try

        If logsList.Any Then
            'Store logs
            ConversionLogProvider.StoreConversionLogs(logsList)

            'Clear logs
            logsList.Clear()
        End If

    End Sub
    ''' <summary>
    ''' Streams every row of legalsTable, ordered by legalSortOrderField when that is set, into
    ''' ProcessLegalRecords. Each call builds its own log list.
    ''' </summary>
    Public Sub ConvertLegals(ByVal conSrc As Object, ByVal sqlDestConnection As SqlConnection)

        Dim objSrcDataTable As New DataTable
        Dim objDestCmd As New SqlCommand

        Dim rowCount As Integer = 0

        Dim objDr As OleDbDataReader
        Dim objDr1 As OdbcDataReader
        Dim adpSrc
        Dim objSrcCmd

        If frmMain.radDb.Checked Then
            objSrcCmd = New OleDbCommand
            adpSrc = New OleDbDataAdapter
        Else
            objSrcCmd = New OdbcCommand
            adpSrc = New OdbcDataAdapter
        End If


        Dim sTable As String = legalsTable

        objSrcCmd.Connection = conSrc
        objDestCmd.Connection = sqlDestConnection
        Dim sSrcSQL As String = "SELECT * FROM " & sTable

        If Not String.IsNullOrEmpty(legalSortOrderField) Then
            sSrcSQL = sSrcSQL & " ORDER BY " & legalSortOrderField
        End If


        objSrcCmd.CommandText = sSrcSQL
        adpSrc.SelectCommand = objSrcCmd

        adpSrc.Fill(objSrcDataTable)
        rowCount = objSrcDataTable.Rows.Count

        Dim aStatus As New Status(rowCount)

        If frmMain.radDb.Checked Then
            objDr = objSrcCmd.executeReader
            Do While objDr.Read
                aStatus.incrementCount()
                ProcessLegalRecords(objDr, sqlDestConnection, aStatus)

            Loop
            objDr.Close()
        Else
            objDr1 = objSrcCmd.executeReader
            Do While objDr1.Read
                aStatus.incrementCount()
                ProcessLegalRecords(objDr1, sqlDestConnection, aStatus)
            Loop
            objDr1.Close()
        End If

        objSrcCmd.Dispose()
        objDestCmd.Dispose()
    End Sub
    ''' <summary>
    ''' Builds one legal description. The DocID comes from GetKeyId on the link key, and the city
    ''' and subdivision IDs come from code lookups. Block, lot, township, range, section, abstract
    ''' number, survey name, three custom fields, notes and page then go through LegalsValidator.
    ''' Exceptions go to ConversionLogWriter.LogException under the Legals section with the link
    ''' key.
    ''' </summary>
    Public Sub ProcessLegalRecords(ByVal dataReader As Object, ByVal sqlDestConnection As SqlClient.SqlConnection, ByVal status As Status)

        Dim lValidator As New LegalsValidator
        Dim iDocID As Integer = 0

        Dim sectionLog As New ConversionStorage.Domain.ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Legals.ToString()}
        Dim logs As New List(Of ConversionStorage.Domain.ConversionLog)
        ' Could have more than one document with the same linking key so connect it to the last document on the list
        Dim sDocLinkKey As String = String.Empty

        Try
            sDocLinkKey = GlobalMethods.GetDataField(dataReader, legalDocKeyField)
            status.UpdateStatus("Converting legals for doc link " & sDocLinkKey, False)

            ' The DocID comes from the ConversionKey stored for the link key, as for parties,
            ' related docs and images.
            iDocID = GlobalMethods.GetKeyId(sqlDestConnection, sDocLinkKey)
            lValidator.setDocID(iDocID)
            lValidator.setCityID(GlobalMethods.GetCityIDByCode(sqlDestConnection,
                                            GlobalMethods.GetDataField(dataReader, legalCityField)))

            lValidator.setSubdivisionID(GlobalMethods.GetSubIDByCode(sqlDestConnection,
                                    GlobalMethods.GetDataField(dataReader, legalSubdivisionField)))

            lValidator.setBlock(GlobalMethods.GetDataField(dataReader, legalBlockField), logs, sectionLog)
            lValidator.setLot(GlobalMethods.GetDataField(dataReader, legalLotField), logs, sectionLog)
            lValidator.setTwp(GlobalMethods.GetDataField(dataReader, legalTwpField), logs, sectionLog)
            lValidator.setRange(GlobalMethods.GetDataField(dataReader, legalRgeField), logs, sectionLog)
            lValidator.setSection(GlobalMethods.GetDataField(dataReader, legalSecField), logs, sectionLog)
            lValidator.setAbstractNumber(GlobalMethods.GetDataFieldAsInteger(dataReader, legalAbstractNumberField, logs, sectionLog))
            lValidator.setSurveyName(GlobalMethods.GetDataField(dataReader, legalSurveyNameField), logs, sectionLog)

            lValidator.setCustom1(GlobalMethods.GetDataField(dataReader, legal1Field), logs, sectionLog)
            lValidator.setCustom2(GlobalMethods.GetDataField(dataReader, legal2Field), logs, sectionLog)
            lValidator.setCustom3(GlobalMethods.GetDataField(dataReader, legal3Field), logs, sectionLog)


            lValidator.setNotes(GlobalMethods.GetDataField(dataReader, legalNotesField))
            lValidator.setPage(GlobalMethods.GetDataFieldAsInteger(dataReader, legalPageField, logs, sectionLog))


            If Not String.IsNullOrWhiteSpace(legalSortOrderField) Then
                lValidator.setLegalSort(GlobalMethods.GetDataFieldAsInteger(dataReader, legalSortOrderField, logs, sectionLog))
            Else
                ' A document whose highest stored legal sort is 2 gets 3 for this row. Because the
                ' lookup runs per row, legals for one document are numbered in the order the query
                ' returns them.
                Dim lsort As Integer = GlobalMethods.getLegalSort(sqlDestConnection, iDocID)
                lValidator.setLegalSort(lsort + 1)
            End If

            Dim vo As Domain.Legal = lValidator.Validate()

            ConversionStorage.DataController.legals.StoreLegal(vo)

            If logs.Any Then
                'Store logs
                ConversionLogProvider.StoreConversionLogs(logs)
            End If

        Catch ex As Exception
            ConversionLogWriter.LogException(iDocID, sDocLinkKey, GlobalMethods.ConversionSections.Legals, "Exception occurred while writing legal record", ex, GlobalMethods.EventType.Exception)
        End Try


    End Sub

    ''' <summary>
    ''' Streams every row of relatedDocsTable into ProcessRelatedDocs, after sizing the progress
    ''' total from a full DataTable fill. It must run after documents so that both the owning
    ''' document and any referenced document can be found by key.
    ''' </summary>
    Public Sub ConvertRelatedDocs(ByVal conSrc As Object, ByVal sqlDestConnection As SqlConnection)


        ' This procedure is responsible for the following: Related Docs

        Dim objSrcDataTable As New DataTable
        Dim objDestCmd As New SqlCommand

        Dim sSrcSQL As String = String.Empty

        Dim rowCount As Integer = 0


        Dim objDr As OleDbDataReader
        Dim objDr1 As OdbcDataReader
        Dim objSrcCmd
        Dim adpSrc
        If frmMain.radDb.Checked Then
            objSrcCmd = New OleDbCommand
            adpSrc = New OleDbDataAdapter
        Else
            objSrcCmd = New OdbcCommand
            adpSrc = New OdbcDataAdapter
        End If


        Dim sTable As String = relatedDocsTable

        objSrcCmd.Connection = conSrc
        objDestCmd.Connection = sqlDestConnection
        sSrcSQL = "SELECT * FROM " & sTable

        objSrcCmd.CommandText = sSrcSQL
        adpSrc.SelectCommand = objSrcCmd

        adpSrc.Fill(objSrcDataTable)
        rowCount = objSrcDataTable.Rows.Count

        Dim aStatus As New Status(rowCount)
        If frmMain.radDb.Checked Then
            objDr = objSrcCmd.executeReader
            Do While objDr.Read
                aStatus.incrementCount()
                ProcessRelatedDocs(objDr, sqlDestConnection, aStatus)

            Loop
            objDr.Close()
        Else
            objDr1 = objSrcCmd.executeReader
            Do While objDr1.Read
                aStatus.incrementCount()
                ProcessRelatedDocs(objDr1, sqlDestConnection, aStatus)
            Loop
            objDr1.Close()
        End If

        objDestCmd.Dispose()
        objSrcCmd.Dispose()


    End Sub

    ''' <summary>
    ''' Adds a related-document reference to the document named by the row's link key. The reference
    ''' can be a document number (prefixed with the year when present), a book/page pair, or both; a
    ''' row with none of these is skipped. When the resulting number matches a converted document's
    ''' key, the reference is stored as that DocID and its text fields are cleared.
    ''' </summary>
    Public Sub ProcessRelatedDocs(ByVal dataReader As Object, ByVal sqlDestconnection As SqlClient.SqlConnection, ByVal status As Status)
        Dim logs As New List(Of Domain.ConversionLog)
        Dim iDocID As Integer = 0
        Dim sDocLinkKey As String = String.Empty
        Dim iRelatedDocID As Integer = 0

        Dim relatedDocValidator As New RelatedDocsValidator
        Dim bNewValues As Boolean = False
        Dim sYear As String
        Dim sNum As String
        Dim sBook As String
        Dim sPage As String

        Dim vo As Domain.RelatedDocument

        Try
            sDocLinkKey = GlobalMethods.GetDataField(dataReader, relatedDocKeyField)
            status.UpdateStatus("Converting related documents for doc key " & sDocLinkKey, False)
            iDocID = GlobalMethods.GetKeyId(sqlDestconnection, sDocLinkKey)
            relatedDocValidator.setDocID(iDocID)


            sNum = GlobalMethods.GetDataField(dataReader, relatedDocNumField)
            sYear = GlobalMethods.GetDataField(dataReader, relatedDocYearField)

            ' Year and number are joined with no separator, so year "95" and number "00123" give
            ' "9500123". With no year, the number is used alone.
            If Not String.IsNullOrWhiteSpace(sYear) Then
                relatedDocValidator.setRelatedDocNumber(sYear & sNum, True, logs, Nothing)
                bNewValues = True
            ElseIf Not String.IsNullOrWhiteSpace(sNum) Then
                relatedDocValidator.setRelatedDocNumber(sNum, True, logs, Nothing)
                bNewValues = True
            End If

            sBook = GlobalMethods.GetDataField(dataReader, relatedBook1Field)
            sPage = GlobalMethods.GetDataField(dataReader, relatedPage1Field)


            ' Book and page are set together whenever either has a value, so a page with no book
            ' still stores an empty book.
            If Not String.IsNullOrWhiteSpace(sBook) Or Not String.IsNullOrWhiteSpace(sPage) Then
                relatedDocValidator.setRelatedBook(sBook)
                relatedDocValidator.setRelatedPage(sPage)
                bNewValues = True
            End If

            If bNewValues = True Then
                vo = relatedDocValidator.Validate()

                'Determine if the RelatedDoc value is actually a document number
                iRelatedDocID = GlobalMethods.GetKeyId(sqlDestconnection, vo.RelatedDocNumber)
                ' A positive ID means the text matched a ConversionKey. Number, book and page are
                ' then blanked, even when the row supplied a book and page.
                If iRelatedDocID > 0 Then
                    vo.RelatedDocID = iRelatedDocID
                    vo.RelatedDocNumber = String.Empty
                    vo.RelatedBook = String.Empty
                    vo.RelatedPage = String.Empty
                End If

                RelatedDocs.StoreRelatedDoc(vo)

            End If
        Catch e As Exception
            ' The failure is logged with DocNumber "Unknown" and the owning DocID; the link key is
            ' not recorded on this entry.
            Dim log As New ConversionStorage.Domain.ConversionLog()
            log.DocID = iDocID
            log.DocNumber = "Unknown"
            log.OriginalValue = String.Empty
            log.NewValue = String.Empty
            log.Exception = e.Message
            log.InnerException = String.Empty
            log.Comment = "Exception occurred writing related record"
            log.ConversionSection = GlobalMethods.ConversionSections.Related.ToString()
            log.Type = GlobalMethods.EventType.Exception.ToString()
            logs.Add(log)
        End Try

        If logs.Any Then
            'Store logs
            ConversionLogProvider.StoreConversionLogs(logs)
            logs.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Links source image files to converted documents and copies or moves them into the
    ''' destination image store. The store root is the resource_path option from the destination
    ''' Options table plus \Images\. The source root is frmMain.txtSrcImages, with a trailing
    ''' backslash ensured, and frmMain's radio buttons choose move, copy skipping existing files, or
    ''' copy overwriting them.
    ''' </summary>
    Public Sub ConvertImages(ByVal conSrc As Object, ByVal sqlDestConnection As SqlClient.SqlConnection)
        Dim objSrcCmd As Object
        Dim objSrcDataTable As New DataTable
        Dim objDestCmd As New SqlCommand

        Dim sSrcSQL As String = String.Empty
        Dim rowCount As Integer = 0

        Dim destPath As String
        Dim srcPath As String


        Dim sImageDept As String = frmMain.cboDeptImageList.Text()

        Dim copyMove As GlobalMethods.CopyOrMoveImage

        Dim logs As New List(Of ConversionStorage.Domain.ConversionLog)

        Dim adp
        If frmMain.radDb.Checked Then
            objSrcCmd = New OleDbCommand
            adp = New OleDbDataAdapter
        Else
            objSrcCmd = New OdbcCommand
            adp = New OdbcDataAdapter
        End If


        objSrcCmd.Connection = conSrc

        objDestCmd.Connection = sqlDestConnection

        GlobalMethods.mWarning = False


        srcPath = frmMain.txtSrcImages.Text & String.Empty
        ' The backslash is appended so that the folder and file names read later can be
        ' concatenated directly. An empty path stays empty, which makes source paths relative to
        ' the working directory.
        If Not String.IsNullOrEmpty(srcPath) AndAlso Not srcPath.EndsWith("\") Then
            srcPath &= "\"
        End If


        ' Move deletes the source files; CopySkip fails on an existing destination file;
        ' CopyOverwrite replaces it.
        If frmMain.radMove.Checked Then
            copyMove = GlobalMethods.CopyOrMoveImage.Move
        Else
            If frmMain.radCopySkip.Checked Then
                copyMove = GlobalMethods.CopyOrMoveImage.CopySkip
            Else
                copyMove = GlobalMethods.CopyOrMoveImage.CopyOverwrite
            End If
        End If


        ' retrieve the path to the doc image store
        sSrcSQL = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"

        objDestCmd.CommandText = sSrcSQL
        ' If resource_path is missing, ExecuteScalar returns Nothing and the concatenation yields
        ' just "\Images\".
        destPath = objDestCmd.ExecuteScalar & "\Images\"

        ' Pick the source image table for the selected department
        Select Case sImageDept
            Case MARRIAGE_DEPT
                ' Marriage License
                imagesTable = marriageImagesTable
            Case MARRIAGE_APP_DEPT
                imagesTable = marriageAppsImagesTable
            Case BIRTH_DEPT
                imagesTable = birthImagesTable
            Case DEATH_DEPT
                imagesTable = deathImagesTable

            Case Else
                imagesTable = imagesTable

        End Select


        ' Whichever table was chosen is read in full, so its columns must match the image field
        ' names configured above.
        Dim sTable As String = imagesTable
        sSrcSQL = "SELECT * FROM " & sTable

        objSrcCmd.CommandText = sSrcSQL
        adp.SelectCommand = objSrcCmd

        adp.Fill(objSrcDataTable)
        rowCount = objSrcDataTable.Rows.Count

        Dim objStatus As New Status(rowCount)
        Dim objDr As OleDbDataReader
        Dim objDr1 As OdbcDataReader

        If frmMain.radDb.Checked Then
            objDr = objSrcCmd.executeReader
            Do While objDr.Read
                objStatus.incrementCount()
                ' The doc number is read separately for the status text before ProcessImages reads
                ' the row again.
                objStatus.UpdateStatus("Converting Images for Doc " & GlobalMethods.GetDataField(objDr, sImageDocumentNumField), False)
                ProcessImages(objDr, sqlDestConnection, objDestCmd, srcPath, destPath, copyMove, logs)

            Loop
            objDr.Close()
        Else
            objDr1 = objSrcCmd.executeReader
            Do While objDr1.Read
                objStatus.incrementCount()
                objStatus.UpdateStatus("Converting Images for Doc " & GlobalMethods.GetDataField(objDr1, sImageDocumentNumField), False)

                ProcessImages(objDr1, sqlDestConnection, objDestCmd, srcPath, destPath, copyMove, logs)
            Loop
            objDr1.Close()
        End If

        If logs.Any Then
            'Store logs
            ConversionLogProvider.StoreConversionLogs(logs)
            logs.Clear()
        End If

        objSrcCmd.Dispose()
        objDestCmd.Dispose()


    End Sub

    ''' <summary>
    ''' Handles one image row. It resolves the DocID from the document-number column, splits the
    ''' file column into folder and file name, and reads the document's department and recording
    ''' date back from the destination to build a relative path of department\year\month\day. If the
    ''' source file exists, a multi-page TIFF is split into per-page files that are numbered after
    ''' the document's current page count; a single-page file is passed on as it is.
    ''' </summary>
    Public Sub ProcessImages(ByVal dataReader As Object, ByVal sqlDestConnection As SqlClient.SqlConnection, ByVal cmdDest As SqlCommand, ByVal srcPath As String, ByVal destPath As String, ByVal copyMoveType As GlobalMethods.CopyOrMoveImage, ByVal logsList As List(Of Domain.ConversionLog))

        ' This function creates the destination folder on the Image Hard Disk and then moves the tif files

        Dim sSQL As String = String.Empty
        Dim sRecDate As DateTime
        Dim sImageDocument As String
        Dim sImageFile As String
        Dim iDocID As Integer = 0
        Dim iDeptId As Integer
        Dim sDeptName As String

        Dim imageLog As New ConversionStorage.Domain.ConversionLog()

        Dim imageValidator As New ImagesValidator
        Dim imagesList As New List(Of ConversionStorage.Domain.Image)



        Try
            sImageDocument = String.Empty
            iDocID = 0
            If Not String.IsNullOrEmpty(sImageDocumentNumField) Then
                sImageDocument = GlobalMethods.GetDataField(dataReader, sImageDocumentNumField)
                ' GetKeyId matches the ConversionKey that ProcessDocumentRecords stored from
                ' sDocLinkKeyField.
                iDocID = GlobalMethods.GetKeyId(sqlDestConnection, sImageDocument)

                imageLog.DocID = iDocID
                imageLog.DocNumber = sImageDocument
                imageLog.ConversionSection = GlobalMethods.ConversionSections.Images.ToString()

                imageValidator.setDocID(iDocID)
            End If

            sImageFile = String.Empty
            Dim iImagePage As Integer = 0
            If Not String.IsNullOrEmpty(sImageFileField) Then

                sImageFile = GlobalMethods.GetDataField(dataReader, sImageFileField)

                sImageFile = Cleaner.cleanText(sImageFile, logsList, imageLog)
                If sImageFile.Contains("\") Then
                    ' Keeps only the text after the last backslash, so "BOOK1\0001.tif" gives
                    ' "0001.tif".
                    sImageFile = sImageFile.Substring(sImageFile.LastIndexOf("\") + 1, sImageFile.Length - (sImageFile.LastIndexOf("\") + 1))
                End If

                imageValidator.setFileName(sImageFile)
            End If


            Dim sImageLocation As String = String.Empty

            If Not String.IsNullOrEmpty(sImageFileField) Then
                sImageLocation = GlobalMethods.GetDataField(dataReader, sImageFileField)
                sImageLocation = Cleaner.cleanText(sImageLocation, logsList, imageLog)
                If sImageLocation.Contains("\") Then
                    ' The folder part runs up to and including the last backslash, so
                    ' "BOOK1\0001.tif" gives "BOOK1\". A location of just "\" is emptied, so the
                    ' file sits directly under the source root.
                    sImageLocation = sImageLocation.Substring(0, sImageLocation.LastIndexOf("\") + 1)
                    If sImageLocation.Length = 1 Then
                        sImageLocation = String.Empty
                    End If
                End If
            End If

            Dim sImagePath As String = srcPath & sImageLocation

            Dim sImagePage As String = String.Empty
            If Not String.IsNullOrEmpty(sImagePageField) Then
                sImagePage = GlobalMethods.GetDataField(dataReader, sImagePageField)
                ' The page number is taken only when a file column is also configured. Val turns
                ' non-numeric text into 0 instead of throwing, and any conversion error is
                ' ignored.
                If Not String.IsNullOrEmpty(sImageFileField) Then
                    Try
                        Dim imagePageNum As Integer = CInt(Val(sImagePage & ""))
                        imageValidator.setPageNumber(imagePageNum)

                    Catch ex As Exception

                    End Try
                Else

                End If
            End If

            ' Get Dept ID associated with Doc (This is based on the dest table info)
            sSQL = "SELECT DepartmentID FROM Documents WHERE DocID = " & iDocID

            ' The DocID is concatenated into the SQL. With DocID 0 no row matches, ExecuteScalar
            ' returns Nothing, and Val turns that into department 0.
            cmdDest.CommandText = sSQL
            iDeptId = CInt(Val(cmdDest.ExecuteScalar & ""))

            sDeptName = GlobalMethods.GetDeptName(sqlDestConnection, iDeptId)


            ' This reads back the recording date that ProcessDocumentRecords stored, so images are
            ' filed by recording date rather than by any date in the image table.
            sRecDate = GlobalMethods.GetRecordDate(sqlDestConnection, iDocID)

            ' The escaped backslashes in the format produce year, abbreviated month name and
            ' two-digit day as nested folders under the department name. MMM follows the current
            ' culture's month names.
            Dim docRelativePath As String = String.Concat(sDeptName, "\", Format(sRecDate, "yyyy\\MMM\\dd"))

            imageValidator.setRelativePath(docRelativePath)

            Dim validatedImage As Domain.Image = imageValidator.Validate

            If Not IsNothing(validatedImage) Then
                imagesList.Add(validatedImage)
            End If

            ' Nothing is moved or stored when the source file is missing. The validated Image is
            ' written only by SetAndMoveImages, after its file operation.
            If System.IO.File.Exists(sImagePath & sImageFile) Then

                'Check for split
                Dim bmpImage As Bitmap
                Dim frameCount As Integer

                ' The image is read through a stream over the file's bytes, so no file stays open and
                ' GDI+ gets no backslash path. The bitmap serves only to count the frames and is
                ' disposed at once, whichever branch follows.
                bmpImage = Bitmap.FromStream(New MemoryStream(System.IO.File.ReadAllBytes(sImagePath & sImageFile)))
                ' The frame count along the page dimension separates single-page from multi-page
                ' TIFFs.
                frameCount = bmpImage.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page)
                bmpImage.Dispose()

                If frameCount > 1 Then

                    Dim tiffutil As New TIFFUtility
                    ' Split pages continue numbering after the document's current page count, so a
                    ' document with 2 pages and a 3-frame TIFF gets pages 3, 4 and 5.
                    Dim srcFileValStart As Integer = GlobalMethods.GetDocPages(sqlDestConnection, iDocID) + 1

                    tiffutil.SplitMultiPageTiff(sImagePath & sImageFile, sImageDocument, srcFileValStart, sImagePath)


                    For srcFileVal As Integer = srcFileValStart To srcFileValStart + (frameCount - 1)
                        ' Split files are named as the doc number plus a four-digit page plus
                        ' .tif, so "12345" and page 3 give "123450003.tif". This must match the
                        ' names TIFFUtility.SplitMultiPageTiff writes into sImagePath.
                        Dim splitImageFile As String = sImageDocument & srcFileVal.ToString().PadLeft(4, "0"c) & ".tif"

                        Dim imageValidatorSplit As New ImagesValidator
                        imageValidatorSplit.setDocID(iDocID)
                        imageValidatorSplit.setFileName(splitImageFile)
                        imageValidatorSplit.setPageNumber(srcFileVal)


                        imageValidatorSplit.setRelativePath(docRelativePath)
                        Dim validatedImageSplit As Domain.Image = imageValidatorSplit.Validate

                        If Not IsNothing(validatedImageSplit) Then
                            SetAndMoveImages(validatedImageSplit, sImagePath, destPath & docRelativePath, sqlDestConnection, copyMoveType)
                        End If
                    Next

                    ' In Move mode the original multi-page file is deleted once every page has
                    ' been handled, whether or not each page's copy succeeded.
                    If copyMoveType = GlobalMethods.CopyOrMoveImage.Move Then
                        System.IO.File.Delete(sImagePath & sImageFile)
                    End If

                Else

                    ' Set images and move them to the final location
                    SetAndMoveImages(validatedImage, sImagePath, destPath & docRelativePath, sqlDestConnection, copyMoveType)

                End If
            End If

        Catch ex As Exception
            ConversionLogWriter.LogException(iDocID, sImageDocument, GlobalMethods.ConversionSections.Images, "Exception occurred while processing image", ex, GlobalMethods.EventType.Exception)
        End Try


    End Sub
    ''' <summary>
    ''' Places one image file under destPath and records it. The destination folder is created if it
    ''' is missing, and the file is moved, copied without overwrite, or copied with overwrite
    ''' according to copyMoveType. srcPath is a folder prefix that the image's FileName is appended
    ''' to, and the destination keeps the same FileName.
    ''' </summary>
    Public Sub SetAndMoveImages(ByVal image As Domain.Image, ByVal srcPath As String, ByVal destPath As String, ByVal sqlDestConnection As SqlConnection, ByVal copyMoveType As GlobalMethods.CopyOrMoveImage)
        Dim sImageFile As String = image.FileName
        Dim iDocID As Integer = image.DocID
        Dim iPageNumber As Integer = image.PageNumber
        Dim destFileName As String = image.FileName

        ' The folder is created before the existence check, so an empty folder appears even when
        ' the source file is missing.
        If Not System.IO.Directory.Exists(destPath) Then
            System.IO.Directory.CreateDirectory(destPath)
        End If

        If System.IO.File.Exists(srcPath & sImageFile) Then

            ' Move and CopySkip log "already exists" for any exception, including failures
            ' unrelated to an existing destination. The Image row is still written afterwards.
            If copyMoveType = GlobalMethods.CopyOrMoveImage.Move Then
                Try
                    System.IO.File.Move(srcPath + sImageFile, destPath & "\" & destFileName)
                Catch e As Exception
                    frmMain.WriteLogEntry(destFileName & " image file already exists")
                End Try
            ElseIf copyMoveType = GlobalMethods.CopyOrMoveImage.CopySkip Then
                Try
                    System.IO.File.Copy(srcPath + sImageFile, destPath & "\" & destFileName, False)
                Catch e As Exception
                    frmMain.WriteLogEntry(destFileName & " image file already exists")
                End Try
            Else
                ' Both overwrite branches copy with overwrite True. The existence check only
                ' decides whether a failure is caught and logged or passed up to the caller.
                If System.IO.File.Exists(destPath & "\" & destFileName) Then
                    Try
                        System.IO.File.Copy(srcPath + sImageFile, destPath & "\" & destFileName, True)

                    Catch e As Exception
                        frmMain.WriteLogEntry("Overwriting file " & destFileName)
                    End Try

                Else
                    System.IO.File.Copy(srcPath & sImageFile, destPath & "\" & destFileName, True)
                End If

            End If

            ' Storing is keyed on DocID and page number, so re-running a conversion copies the
            ' files again but adds no duplicate image rows.
            If GlobalMethods.ImageExists(sqlDestConnection, iDocID, iPageNumber) = False Then
                Images.StoreImage(image)
                GlobalMethods.UpdateDocPages(sqlDestConnection, iDocID, GlobalMethods.GetDocPages(sqlDestConnection, iDocID))
            End If


        End If

    End Sub

    ''' <summary>
    ''' Overload for a list of images whose source files are numbered in sequence. The Nth image's
    ''' source file is srcFileVal + N − 1, padded to eight digits with ".tif" added, so srcFileVal 5
    ''' gives 00000005.tif, 00000006.tif and so on. The destination uses each image's own FileName,
    ''' and the move, copy and store rules match the single-image overload.
    ''' </summary>
    Public Sub SetAndMoveImages(ByVal imagesList As List(Of Domain.Image), ByVal srcFileVal As Integer, ByVal srcPath As String, ByVal destPath As String, ByVal sqlDestConnection As SqlConnection, ByVal copyMoveType As GlobalMethods.CopyOrMoveImage)
        Dim iSrcFileNum As Integer = srcFileVal - 1
        For Each image As Domain.Image In imagesList
            iSrcFileNum += 1

            ' The counter advances before the existence check, so a missing file still uses up its
            ' number and later images keep their positions.
            Dim sImageFile As String = iSrcFileNum.ToString().PadLeft(8, "0"c) & ".tif"
            Dim iDocID As Integer = image.DocID
            Dim iPageNumber As Integer = image.PageNumber
            Dim destFileName As String = image.FileName

            If Not System.IO.Directory.Exists(destPath) Then
                System.IO.Directory.CreateDirectory(destPath)
            End If

            If System.IO.File.Exists(srcPath & sImageFile) Then

                If copyMoveType = GlobalMethods.CopyOrMoveImage.Move Then
                    Try
                        System.IO.File.Move(srcPath + sImageFile, destPath & "\" & destFileName)
                    Catch e As Exception
                        frmMain.WriteLogEntry(destFileName & " image file already exists")
                    End Try
                ElseIf copyMoveType = GlobalMethods.CopyOrMoveImage.CopySkip Then
                    Try
                        System.IO.File.Copy(srcPath + sImageFile, destPath & "\" & destFileName, False)
                    Catch e As Exception
                        frmMain.WriteLogEntry(destFileName & " image file already exists")
                    End Try
                Else
                    If System.IO.File.Exists(destPath & "\" & destFileName) Then
                        Try
                            System.IO.File.Copy(srcPath + sImageFile, destPath & "\" & destFileName, True)

                        Catch e As Exception
                            frmMain.WriteLogEntry("Overwriting file " & destFileName)
                        End Try

                    Else
                        System.IO.File.Copy(srcPath & sImageFile, destPath & "\" & destFileName, True)
                    End If


                End If

                ' An image is recorded only once per DocID and page, even when its file has been
                ' copied again.
                If GlobalMethods.ImageExists(sqlDestConnection, iDocID, iPageNumber) = False Then
                    Images.StoreImage(image)
                    GlobalMethods.UpdateDocPages(sqlDestConnection, iDocID, GlobalMethods.GetDocPages(sqlDestConnection, iDocID))
                End If

            End If
        Next
    End Sub


End Module
