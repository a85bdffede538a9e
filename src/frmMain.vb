Imports System.Data.SqlClient
Imports System.ComponentModel
Imports DocumentConversion
Imports ConversionReview

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region

    ''' <summary>
    ''' Maps each marriage target field to a column of the MarriageRecords table. "Party" fields
    ''' take the Groom columns and "Party2" fields take the Bride columns. Any change to that
    ''' pairing must be made in both the party and the parent blocks.
    ''' </summary>
    Public Sub SetOLEMarriageVariables()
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
        ' This column is also mapped to marriageOfficientNameField further down. One source value
        ' therefore fills both the performed-by field and the officiant name.
        marriagePerformedByField = "CeremonyPerformedBy"
        marriageTypeField = "CeremonyType"
        marriageFiveDayWaiverField = ""
        marriageHadCouncelingField = ""
        marriageAreApplicantsRelatedField = ""
        marriageHowRelatedField = ""
        marriageDocReceivedFromField = ""
        marriageDocPagesField = ""
        marriageDocNotesField = ""
        marriageBrideTable = ""
        marriageGroomTable = ""
        marriagePartyFirstNameField = ""
        marriagePartyMiddleNameField = ""
        ' The source holds a single name column per party, so the whole name goes to the last-name
        ' field and the first and middle name fields get no column.
        marriagePartyLastNameField = "GroomName"
        marriagePartySuffixNameField = "GroomSuffix"
        marriagePartyAltFirstNameField = ""
        marriagePartyAltMiddleNameField = ""
        marriagePartyAltLastNameField = ""
        marriagePartySSNField = "GroomSSN"
        marriagePartyProofTypeIDField = ""
        marriagePartyProofDescriptionField = ""
        marriagePartyRaceIDField = "GroomRace"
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
        marriagePartyStreetField = "GroomAddress"
        marriagePartyCityField = "GroomCity"
        marriagePartyStateField = "GroomState"
        marriagePartyZipField = ""
        marriagePartyResidenceCountyField = "GroomCounty"
        marriagePartyCollegeField = "GroomCollegeYears"
        marriagePartyEducationField = "GroomEduYears"
        marriagePartyHasFelonyConvictionField = ""
        marriagePartyFelonyLocationField = ""
        marriagePartyCourtTypeField = ""
        marriagePartyPreviousPartnerField = ""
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
        marriageParty2FirstNameField = ""
        marriageParty2MiddleNameField = ""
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
        MarriageParty2CourtTypeField = ""
        marriageParty2PreviousPartnerField = ""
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
        ' Each parent's name and birthplace come as single full-name and POB columns. The separate
        ' first, middle and last name fields stay without a source here.
        marriagePartyMotherFullNameField = "GroomMotherName"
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
        marriageParty2MotherFullNameField = "BrideMotherName"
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
        ' Witness names come as one column each, so the first and last name fields get no column
        ' in this mapping.
        marriageWitness1NameField = "Witness1Name"
        marriageWitness1FirstNameField = ""
        marriageWitness1LastNameField = ""
        marriageWitness1AddressField = ""
        marriageWitness1CityField = "Witness1City"
        marriageWitness1CountyField = ""
        marriageWitness1StateField = "Witness1State"
        marriageWitness1ZipField = ""
        marriageWitness1PhoneField = ""
        marriageWitness2NameField = "Witness2Name"
        marriageWitness2FirstNameField = ""
        marriageWitness2LastNameField = ""
        marriageWitness2AddressField = ""
        marriageWitness2CityField = "Witness2City"
        marriageWitness2CountyField = ""
        marriageWitness2StateField = "Witness2State"
        marriageWitness2ZipField = ""
        marriageWitness2PhoneField = ""
        ' Officiant title and address come from PerformedBy* columns, but the name shares the
        ' CeremonyPerformedBy column with marriagePerformedByField.
        marriageOfficientNameField = "CeremonyPerformedBy"
        marriageOfficientFirstNameField = ""
        marriageOfficientLastNameField = ""
        marriageOfficientTitleField = "PerformedByTitle"
        marriageOfficientAddressField = "PerformedByAddress"
        marriageOfficientCityField = "PerformedByCity"
        marriageOfficientCountyField = ""
        marriageOfficientStateField = "PerformedByState"
        marriageOfficientZipField = "PerformedByZip"
        marriageOfficientCredentialsField = ""
        marriageOfficientPhoneField = ""
    End Sub

    ''' <summary>
    ''' Maps birth target fields to BirthRecords columns. Book, Page and Volume use the same column
    ''' names as the death and marriage tables.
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
    ''' Maps death target fields to DeathRecords columns. deathRecDateField is assigned twice in
    ''' this method, and the later assignment is the one that stands.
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
    ''' Every brand field is cleared here, including brandsTable and brandsSourceFolder. The same
    ''' set of fields is assigned by setODBCBrandVariables, so whichever of the two runs last fully
    ''' decides the brand mapping.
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
    ''' Clears the military discharge, titles and historical index table names along with the
    ''' historical index column names.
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
    ''' Each setter called here writes its own group of variables, and no two of them assign the
    ''' same one, so their order does not change the result. The marriage, birth, death and brand
    ''' setters overwrite the mapping for the fields they assign.
    ''' </summary>
    Public Sub SetODBCVariables()
        setODBCLookUpVariables()
        setODBCDocumentVariables()
        setODBCPartyVariables()
        setODBCLegalVariables()
        setODBCRelatedVariables()
        setODBCImageVariables()
        setODBCMarriageVariables()
        setODBCBirthVariables()
        setODBCDeathVariables()
        setODBCBrandVariables()
        setODBCOtherVariables()
    End Sub

    ''' <summary>
    ''' Only the instrument code and name columns get names here. Every table name in this group is
    ''' cleared.
    ''' </summary>
    Public Sub setODBCLookUpVariables()
        instrumentsTable = ""
        instrumentCodeField = "Code"
        instrumentNameField = "Description"
        subdivisionsTable = ""
        subdivNameField = ""
        subdivCodeField = ""
        subdivDescField = ""
        customersTable = ""
    End Sub

    ''' <summary>
    ''' Of the document columns, only feeField1 gets a column name here. The default record date is
    ''' kept as a string.
    ''' </summary>
    Public Sub setODBCDocumentVariables()
        documentsTable = ""
        docInstNameField = ""
        docInstCodeField = ""
        docBookField = ""
        docPageField = ""
        docVolField = ""
        ' Day and month are both 1, so this string parses to the same date whether the culture
        ' puts the month or the day first.
        defaultRecordDate = "1/1/1800"
        sDocNumberField = ""
        sBackupDocNumberField = ""
        recordDateField = ""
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
        returnDateField = ""
        assignmentField = ""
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
        ' The fee column is the only document column named for the text-file source.
        feeField1 = "Fee1"
        eRecordedField = ""
    End Sub

    ''' <summary>
    ''' Clears every party table and column name.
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
    ''' Clears every legal description table and column name.
    ''' </summary>
    Public Sub setODBCLegalVariables()
        legalSubDivTable = ""
        legalTownshipTable = ""
        legalDocKeyField = ""
        legalCityField = ""
        legalSubdivisionField = ""
        legalBlockField = ""
        legalLowLotField = ""
        legal1Field = ""
        legal2Field = ""
        legal3Field = ""
        legalPageField = ""
        legalAbstractNumberField = ""
        legalSurveyNameField = ""
        legalSortOrderField = ""
    End Sub

    ''' <summary>
    ''' Clears every related-document table and column name.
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
    ''' The image source folders are named per record type. Only deathImagesTable points at a data
    ''' file.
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
        birthSourceImageFolder = "Births"
        brandsSourceImageFolder = "Brands"
        ' Unlike the source folder names, this value ends in a path separator.
        brandsDestFolder = "MB\"
        ' This is the same file that setODBCDeathVariables uses for deathTable, so death image
        ' rows and death data rows are read from one file.
        deathImagesTable = "DeathData.TXT"
        deathSourceImageFolder = "Deaths"
        marriagesSourceImageFolder = "Marriages"
    End Sub

    ''' <summary>
    ''' This sets only part of the marriage mapping. Every field not listed here keeps its previous
    ''' value. If SetOLEMarriageVariables ran first, marriagePartySSNField stays "GroomSSN" and
    ''' marriageWitness1NameField stays "Witness1Name", both now read against MarriageData.TXT.
    ''' </summary>
    Public Sub setODBCMarriageVariables()
        marriageLicensesTable = "MarriageData.TXT"
        marriageDocBookField = ""
        marriageDocPageField = ""
        marriageDocVolField = ""
        ' In the text-file export, the license number is read from DocNumber and the ceremony type
        ' from DocType. The older database used the LicenseNumber and CeremonyType columns for
        ' these.
        marriageLicenseNumberField = "DocNumber"
        marriageAppDateField = ""
        marriageDateField = "MarriageDate"
        marriageStatusField = ""
        marriageRecordedDateField = "RecordDate"
        marriageRecordedByField = ""
        marriageRecordedByTitleField = ""
        ' The mail-to address is taken from the Return* columns of the export.
        marriageMailtoStreetField = "ReturnAddr1"
        marriageMailToCityField = "ReturnCity"
        marriageMailToStateField = "ReturnState"
        marriageMailToZipField = "ReturnZip"
        marriagePerformedByField = ""
        marriageTypeField = "DocType"
        marriageDocReceivedFromField = ""
        marriageDocNotesField = ""
        ' The export splits each party's name into first, middle and last columns. The older
        ' database used only a last-name column per party.
        marriagePartyFirstNameField = "Party1First"
        marriagePartyMiddleNameField = "Party1Middle"
        marriagePartyLastNameField = "Party1Last"
        marriageParty2FirstNameField = "Party2First"
        marriageParty2MiddleNameField = "Party2Middle"
        marriageParty2LastNameField = "Party2Last"
    End Sub

    ''' <summary>
    ''' Every birth field set by SetOLEBirthVariables is also assigned here, so nothing from that
    ''' mapping survives this call. Some fields are assigned twice in this method, and the later
    ''' assignment is the one that stands.
    ''' </summary>
    Public Sub setODBCBirthVariables()
        ' The file name contains a space. The square brackets keep it as one table identifier when
        ' it is put into SQL. The marriage, death and brand file names need no brackets because
        ' they have no spaces.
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
    ''' This sets only some of the death fields. deathImageFlgField, deathDisinterDateField,
    ''' deathYearsField, deathMonthsField, deathHrsField, deathMinsField, deathCityField and
    ''' deathPlaceField are not assigned here, so they keep any earlier values. After
    ''' SetOLEDeathVariables, for example, deathCityField still reads "CityOfDeath".
    ''' </summary>
    Public Sub setODBCDeathVariables()
        ' Book, Page and Volume keep the same column names as the older database mapping, so they
        ' read the same whether this setter or the older one ran last.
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
    ''' brandsIdField and brandsDocNumField both read DocNumber, so the brand id and the document
    ''' number always carry the same value.
    ''' </summary>
    Public Sub setODBCBrandVariables()
        brandsTable = "BrandData.TXT"
        brandsDocNumField = "DocNumber"
        brandsIdField = "DocNumber"
        brandsInstrumentTypeName = "DocType"
        ' This matches brandsSourceImageFolder set in setODBCImageVariables.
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
End Class
