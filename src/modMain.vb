Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ConversionStorage

Imports System.Deployment.Application
Imports ConversionReview
Imports BeldaVia.Modules


Partial Module modMain
    Public Const USE_SOURCE_TEXT_FILE As Boolean = True
    ''' <summary>
    ''' Always the opposite of USE_SOURCE_TEXT_FILE, so exactly one of the two is True.
    ''' </summary>
    Public Const USE_SOURCE_DATABASE As Boolean = Not USE_SOURCE_TEXT_FILE

    Public Const DATE_FORMAT As String = ""
    Public Const DATE_FORMAT_TIME As String = ""

    Public Const LAND_DEPT_NAME As String = "RECORDER"
    Public Const MARRIAGE_DEPT_NAME As String = "MARRIAGE"
    Public Const MARRIAGE_APP_DEPT_NAME As String = "MARRIAGE APPLICATIONS"
    Public Const UCC_DEPT_NAME As String = "UCC"
    Public Const VITALS_DEPT_NAME As String = "VITALS"
    Public Const BIRTH_DEPT_NAME As String = "BIRTH"
    Public Const DEATH_DEPT_NAME As String = "DEATH"
    Public Const MILITART_DISCH_DEPT_NAME As String = "MILITARY DISCHARGE"
    Public Const BRANDS_DEPT_NAME As String = "BRANDS"
    Public Const DOCUMENT_DEFAULT_DEPT_NAME As String = "1"

    Public bImageFileSplitFailed As Boolean = False
    ''' <summary>
    ''' "01/01" reads the same month-first or day-first, so DateValue gives the same date under any
    ''' culture that uses this numeric layout.
    ''' </summary>
    Public DEFAULT_DATE As DateTime = DateValue("01/01/1800")
    ''' <summary>
    ''' Same date as DEFAULT_DATE; the time part is midnight.
    ''' </summary>
    Public DEFAULT_DATE_TIME As DateTime = DateValue("01/01/1800")

#Region "Main tables"
    'source tables for data to be transfered
    Public instrumentsTable As String = "[DOC_TYPE]"
    ''' <summary>
    ''' Points at the same source table as instrumentsTable.
    ''' </summary>
    Public instrumentsMappingTable As String = "[DOC_TYPE]"
    Public subdivisionsTable As String = "[SUBDIVIS]"
    Public customersTable As String = "[CUST]"
    Public documentsTable As String = "[DOC_TRAN]"
    Public grantorsTable As String = "[GRANTOR]"
    Public granteesTable As String = "[GRANTEE]"
    Public partiesTable As String = ""
    Public legalSubDivTable As String = "[SUBBROW]"
    Public legalTownshipTable As String = "[TOWNBROW]"
    Public legalRemarksTable As String = "[LEGAL]"
    Public legalPropertyTable As String = "[PROPERTY]"
    Public relatedDocsTable As String = "[ASSIGN]"
    Public relatedDocsTable2 As String = "[ASSIGNF]"
    ''' <summary>
    ''' Image rows are read from the same table as documents.
    ''' </summary>
    Public imagesTable As String = "[DOC_TRAN]"
    Public marriageImagesTable As String = ""
    Public marriageAppsImagesTable As String = ""
    Public birthImagesTable As String = ""
    Public deathImagesTable As String = ""
    Public marriageLicensesTable As String = ""
    Public marriageBrideTable As String = ""
    Public marriageGroomTable As String = ""
    ''' <summary>
    ''' The source connection of the running marriage conversion; the bride and groom tables are read through it.
    ''' </summary>
    Public marriageSourceConnection As Object
    Public birthTable As String = "BirthRecords"
    Public deathTable As String = "DeathRecords"
    Public brandsTable As String = ""
    Public militaryDischargeTable As String = ""
    Public titlesTable As String = ""
    Public historicalIndexTable As String = ""
#End Region

    Public instrumentIDField As Object = "DOC_TYPE"
    Public instrumentCodeField As Object = "DOC_NAME"
    Public instrumentNameField As Object = "DESCRIPT"
    Public subdivNameField As String = "SUBDIVNA"
    Public subdivCodeField As String = "SUBDIVCD"
    Public subdivDescField As String = ""
    ''' <summary>
    ''' The same date as DEFAULT_DATE, kept as text.
    ''' </summary>
    Public defaultRecordDate As String = "1/1/1800"
    Public sDocNumberField As String = "DOC_NUMB"
    Public sBackupDocNumberField As String = ""
    ''' <summary>
    ''' The link key is the same column as the document number.
    ''' </summary>
    Public sDocLinkKeyField As String = "DOC_NUMB"
    Public docIndexField As String = "DOC_INDEX"
    Public recordDateField As String = "REC_DATE"
    Public docInstNameField As String = ""
    Public docInstCodeField As String = "DOC_TYPE"
    Public docBookField As String = "DOC_BOOK"
    Public docPageField As String = "DOC_PAGE"
    Public docVolField As String = ""
    Public recordTimeField As String = "REC_TIME"
    Public recordTimeAorP As String = ""
    Public documentDateField As String = "DOC_DATE"
    Public pagesField As String = "PAGE_CNT"
    Public createByField As String = ""
    ''' <summary>
    ''' Same source column as returnDateField, so both get the same value.
    ''' </summary>
    Public createDateTimeField As String = "DATE_POST"
    Public modifiedDateTimeField As String = ""
    Public feeField1 As String = "DOC_FEE1"
    Public feeField2 As String = "DOC_FEE2"
    Public feeField3 As String = "DOC_FEE3"
    Public feeField4 As String = "DOC_FEE4"
    Public feeField5 As String = "DOC_FEE5"
    Public considerationField As String = ""
    Public mortgageAmountField As String = ""
    Public docCustomerIdField As Object = "CUST_NUMB"
    Public receiveFromField As String = ""
    Public returnToField As String = "DELIVER_TO"
    Public returnAdd1Field As String = "ADDRESS"
    Public returnAdd2Field As String = "ADDRESS2"
    Public returnAdd3Field As String = ""
    Public returnCityField As String = "CITY"
    ''' <summary>
    ''' Same source column as createDateTimeField.
    ''' </summary>
    Public returnDateField As String = "DATE_POST"
    Public docNotesField As String = "NOTES"
    Public docNote1Field As String = ""
    Public docNote2Field As String = ""
    Public docNote3Field As String = ""
    Public assignmentField As String = "ASSIGNMENT"
    Public fileNumberField As String = ""
    Public docTitleNumberField As String = ""
    Public releasedByField As String = ""
    Public expirationDateField As String = ""
    Public validatedDateField As String = ""
    Public voidField As String = ""
    Public eRecordedField As String = "ELECTRONIC"
    Public sPartyDocKeyField As String = "DOC_NUMB"
    ''' <summary>
    ''' The party type is read from a column with the same name as the document's instrument code
    ''' column.
    ''' </summary>
    Public sPartyTypeField As String = "DOC_TYPE"
    Public sPartyNameField As String = "INDX_LINE"
    Public sPartySortField As String = ""
    Public sGrantorType As String = ""
    ''' <summary>
    ''' Grantor and grantee names come from a column of the same name, each in its own table.
    ''' </summary>
    Public sGrantorNameField As String = "INDX_LINE"
    Public sGrantorAddress1Field As String = ""
    Public sGrantorAddress2Field As String = ""
    Public sGrantorAddress3Field As String = ""
    Public sGrantorCityField As String = ""
    Public sGrantorStateField As String = ""
    Public sGrantorZipField As String = ""
    Public sGranteeType As String = ""
    Public sGranteeNameField As String = "INDX_LINE"
    Public sGranteeAddress1Field As String = ""
    Public sGranteeAddress2Field As String = ""
    Public sGranteeAddress3Field As String = ""
    Public sGranteeCityField As String = ""
    Public sGranteeStateField As String = ""
    Public sGranteeZipField As String = ""
    Public legalDocKeyField As String = "DOC_NUMB"
    Public legalCityField As String = ""
    Public legalSubdivisionField As String = "SUBDIVCD"
    Public legalBlockField As String = "BLOCKNO"
    Public legalLowLotField As String = "LOTNOLOW"
    Public legalHighLotField As String = "LOTNOHIGH"
    Public legalLotSubField As String = "LOTSUB"
    Public legalSubDescField As String = "DESCRIPT"
    Public legalTownshipField As String = "TOWNSHIP"
    Public legalTownshipDirField As String = "TOWNSHPDIR"
    Public legalRangeField As String = "RANGE"
    Public legalRangeDirField As String = "RANGEDIR"
    Public legalSectionField As String = "SECTION"
    Public legalQuarterSectionField As String = "SECTDIV1"
    Public legalSixteenSectionField As String = "SECTDIV2"
    Public legalSixtyForthSectionField As String = "SECTDIV3"
    Public legalTractField As String = "TRACTNO"
    Public legalTownshipNotesField As String = "DESCRIPT"
    Public legal1Field As String = ""
    Public legal2Field As String = ""
    Public legal3Field As String = ""
    Public legalPageField As String = ""
    Public legalAbstractNumberField As String = ""
    Public legalSurveyNameField As String = ""
    Public legalSortOrderField As String = ""
    Public relatedDocKeyField As String = "DOC_NUMB"
    ''' <summary>
    ''' The related-document text is read from the same column name that holds party names.
    ''' </summary>
    Public relatedDataField As String = "INDX_LINE"
    Public relatedDocYearField As String = ""
    Public relatedDocNumField As String = ""
    Public relatedBook1Field As String = ""
    Public relatedPage1Field As String = ""
    Public relatedVolField As String = ""
    ''' <summary>
    ''' Module fields live for the whole process and are shared by every call, so counts carry over
    ''' between runs unless reset.
    ''' </summary>
    Private filesProcessed As Integer = 0
    Private totalFileCount As Integer = 0
    Public sImageDocumentNumField As String = "DOC_NUMB"
    Public sImageBookField As String = ""
    Public sImagePageField As String = ""
    Public sImagelocation1Field As String = ""
    Public sImageFileField As String = ""
    Public sImagePageNumberField As String = ""
    Public realPropertySourceImageFolder As String = "Real Property"
    Public birthSourceImageFolder As String = "Births Index"
    Public brandsSourceImageFolder As String = "Brands"
    Public brandsDestFolder As String = "MB\"
    Public deathSourceImageFolder As String = "Deaths Index"
    Public marriagesSourceImageFolder As String = "Marriages"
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
    Public marriageDocRecordDateField As String = ""
    Public marriageDocReturnToField As String = ""
    Public marriageDocReceivedFromField As String = ""
    Public marriageDocBookField As String = ""
    Public marriageDocPageField As String = ""
    Public marriageDocVolField As String = ""
    Public marriageDocPagesField As String = ""
    Public marriageDocNotesField As String = ""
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
    Public sHIListingNameFromField As String = ""
    Public sHIListingNameToField As String = ""
    Public sHIImagePathField As String = ""
    Public sHIFileNameField As String = ""
    Public sHIPageNumberField As String = ""
    Public sHIParentField As String = ""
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
    Public brandsDocNumField As String = ""
    Public brandsIdField As String = ""
    Public brandsInstrumentTypeName As String = ""
    Public brandsSourceFolder As String = ""
    Public brandsFileDateField As Object = ""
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
    ''' <summary>
    ''' These hold values between rows and between calls; they start empty or zero only once per
    ''' process.
    ''' </summary>
    Private sLastImageFile As Object = ""
    Private sLastDocNum As Object = ""
    Private sLastBusName As Object = ""
    Private iLastDocID As Integer = 0
    Private docRecCount As Integer = 0


    ''' <summary>
    ''' Copies every row of the source instrument-type table into the destination through
    ''' ProcessInstruments, in DOC_NAME order. The destination connection must already be open for
    ''' the option reads.
    ''' </summary>
    Public Sub ConvertInstruments(conSrc As Object, ByVal sqlDestConnection As SqlConnection)
        Dim sourceDT As New DataTable
        Dim cmdDest As New SqlCommand
        Dim cmdSource As Object
        Dim drSource As OleDbDataReader
        Dim da As Object

        cmdSource = New OleDbCommand
        da = New OleDbDataAdapter

        cmdSource.Connection = conSrc

        cmdDest.Connection = sqlDestConnection
        ' The table name comes in with its own square brackets, so a replacement value for
        ' instrumentsTable must bracket itself. The sort column is written out here and does not
        ' follow instrumentCodeField if that setting changes.
        Dim sql = "SELECT * FROM " & instrumentsTable & " ORDER BY DOC_NAME "
        cmdSource.CommandText = sql
        da.SelectCommand = cmdSource
        ' Fill runs the query only to count rows. The same command runs again below for the
        ' reader, so the source is read twice and the count can differ if the source changes in
        ' between. Fill leaves the connection in the state it found it, so ExecuteReader below
        ' needs conSrc to be open already.
        da.Fill(sourceDT)

        ' populate source table (to use for getting the total number of rows to be imported)
        Dim iTotNumOfInstruments As Integer = sourceDT.Rows.Count
        Dim statusInstruments As Status = New Status(iTotNumOfInstruments)

        ' The tab defaults are read once and the same object is passed for every instrument row.
        ' Option changes made during the run are not picked up.
        Dim tabDefaults As InstrumentTabDefaults = _getTabDefaults(cmdDest)

        ' When radDb is not checked, no rows are processed, even though the total was counted and
        ' the tab defaults were read.
        If frmMain.radDb.Checked Then
            ' cmdSource is late-bound, so this call is resolved at run time. The result has to be
            ' an OleDbDataReader, which means conSrc must be an OleDbConnection.
            drSource = cmdSource.executeReader
            ' "And" evaluates both sides, so Read has already taken the next row before the cancel
            ' box is checked. On cancel, that row is skipped, and rows processed earlier stay
            ' written.
            While drSource.Read() And Not frmMain.CheckBoxCancel.Checked
                ' The count moves before the row is processed, so it includes the row currently in
                ' progress.
                statusInstruments.incrementCount()
                ProcessInstruments(drSource, sqlDestConnection, statusInstruments, tabDefaults)
            End While
            drSource.Close()
        End If
        ' Disposing the commands does not close either connection; both connections stay with the
        ' caller.
        cmdDest.Dispose()
        cmdSource.Dispose()
    End Sub

    ''' <summary>
    ''' Reuses the caller's command, so its CommandText is overwritten and left set to the last
    ''' query run here. The command's connection must already be open, because ExecuteScalar does
    ''' not open it.
    ''' </summary>
    Private Function _getTabDefaults(cmdDest As SqlCommand) As InstrumentTabDefaults
        Dim sql As String
        Dim optionValue As String
        Dim showDefault As Boolean
        Dim tabDefaults As New InstrumentTabDefaults

        'main tab
        sql = "SELECT OptionValue FROM Options WHERE OptionKey = 'default_main_tab'"
        cmdDest.CommandText = sql
        ' ExecuteScalar returns Nothing when no Options row has this key, and DBNull when its
        ' OptionValue is NULL; Convert.ToString turns both into an empty string, which leaves the
        ' flag False.
        optionValue = Convert.ToString(cmdDest.ExecuteScalar)
        ' The match is case-insensitive and accepts only "yes" or "true"; any other text,
        ' including an empty value, gives False.
        showDefault = String.Equals(optionValue, "yes", StringComparison.OrdinalIgnoreCase) OrElse _
            optionValue.Equals("true", StringComparison.OrdinalIgnoreCase)
        tabDefaults.ShowMain = showDefault

        'fees tab
        sql = "SELECT OptionValue FROM Options WHERE OptionKey = 'default_fees_tab'"
        cmdDest.CommandText = sql
        ' Each tab takes the same "yes"/"true" test as the main tab.
        showDefault = IsShownOption(Convert.ToString(cmdDest.ExecuteScalar))
        tabDefaults.ShowFees = showDefault

        'relating tab
        sql = "SELECT OptionValue FROM Options WHERE OptionKey = 'default_relating_tab'"
        cmdDest.CommandText = sql
        showDefault = IsShownOption(Convert.ToString(cmdDest.ExecuteScalar))
        tabDefaults.ShowRelating = showDefault

        'legals tab
        sql = "SELECT OptionValue FROM Options WHERE OptionKey = 'default_legals_tab'"
        cmdDest.CommandText = sql
        showDefault = IsShownOption(Convert.ToString(cmdDest.ExecuteScalar))
        tabDefaults.ShowLegals = showDefault

        'extended tab
        sql = "SELECT OptionValue FROM Options WHERE OptionKey = 'default_ext_tab'"
        cmdDest.CommandText = sql
        showDefault = IsShownOption(Convert.ToString(cmdDest.ExecuteScalar))
        tabDefaults.ShowExtendedFields = showDefault

        'assessor tab
        sql = "SELECT OptionValue FROM Options WHERE OptionKey = 'default_assessor_tab'"
        cmdDest.CommandText = sql
        showDefault = IsShownOption(Convert.ToString(cmdDest.ExecuteScalar))
        tabDefaults.ShowAssessorNumber = showDefault

        'collateral tab
        sql = "SELECT OptionValue FROM Options WHERE OptionKey = 'default_collateral_tab'"
        cmdDest.CommandText = sql
        showDefault = IsShownOption(Convert.ToString(cmdDest.ExecuteScalar))
        tabDefaults.ShowCollaterals = showDefault

        Return tabDefaults
    End Function

    ''' <summary>
    ''' True when an option text reads "yes" or "true", ignoring case.
    ''' </summary>
    Private Function IsShownOption(optionValue As String) As Boolean
        Return String.Equals(optionValue, "yes", StringComparison.OrdinalIgnoreCase) OrElse optionValue.Equals("true", StringComparison.OrdinalIgnoreCase)
    End Function


End Module
