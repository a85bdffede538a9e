Imports System.Data.SqlClient
Imports ConversionStorage
Imports ConversionStorage.Domain

Partial Module modMain

    ''' <summary>
    ''' Converts one marriage license row: its document in the MARRIAGE department, its
    ''' MarriageLicenses row and conversion key, then its parties and witnesses. With radAddDocs
    ''' the license is added, otherwise the existing one (found by license number) is updated.
    ''' Problems, and an exception on the row, are logged; the row's logs are stored and the list
    ''' is cleared.
    ''' </summary>
    Public Sub ProcessMarriageLicense(reader As Object, con As SqlConnection, status As Status, logs As List(Of ConversionLog))
        ' A fresh validator is created for each row, so no document values carry over from the
        ' previous license.
        Dim validator As New DocumentsValidator
        ' The log template reads "Unknown" until the license number is read, so an exception
        ' before then is stored under that placeholder.
        Dim log As New ConversionLog With {.DocNumber = "Unknown", .ConversionSection = ConversionSections.Marriage.ToString}
        Dim iDocID As Integer = 0
        ' This stays Nothing unless a MarriageLicenses row is stored or updated below, and that
        ' decides at the end whether parties and witnesses are processed.
        Dim licenseId As Integer? = Nothing
        ' The mode is read once per row from the form's radio button, and the same string is
        ' passed on to the party code.
        Dim sAddType As String = MarriageDataMode()

        Try
            Dim sLicenseNumber As String = GetDataField(reader, marriageLicenseNumberField)
            ' A missing number throws straight to the Catch block, so nothing is written for the
            ' row except its exception log entry.
            If String.IsNullOrEmpty(sLicenseNumber) Then Throw New DataFormatException("Marriage license has no license number")
            ' DocNumber gets the raw source number before cleaning, and the conversion key stored
            ' later uses this raw value. The document, the status text and the update lookup use
            ' the cleaned number.
            log.DocNumber = sLicenseNumber
            sLicenseNumber = Cleaner.cleanText(sLicenseNumber, logs, log)
            status.UpdateStatus("Processing marriage license " & sLicenseNumber, False)

            ' The department is queried again for every row. A result of 0 means no Departments
            ' row matched, and that aborts the row through the Catch block.
            Dim iDeptID As Integer = GetMarriageDeptID(con)
            If iDeptID = 0 Then Throw New DataFormatException("Department " & MARRIAGE_DEPT_NAME & " was not found in Departments")

            validator.setDocNumber(sLicenseNumber)
            validator.setDepartmentID(iDeptID)
            Dim dtRecDate As Date? = GetDataFieldAsDate(reader, marriageRecordedDateField, logs, log)
            ' When the source has no recorded date, DEFAULT_DATE is passed instead. The license
            ' below keeps the original nullable value, so its RecordedDate stays Nothing in that
            ' case.
            validator.setRecordingDateTime(If(dtRecDate, DEFAULT_DATE), DEFAULT_DATE, logs, log)
            Dim dtMarriageDate As Date? = GetDataFieldAsDate(reader, marriageDateField, logs, log)
            ' The same nullable marriage date becomes both the document date and the license's
            ' MarriageDate.
            validator.setDocumentDate(dtMarriageDate, logs, log)
            validator.setReturnAdd1(GetDataField(reader, marriageMailtoStreetField), logs, log)
            validator.setReturnCity(GetDataField(reader, marriageMailToCityField), logs, log)
            validator.setReturnState(GetDataField(reader, marriageMailToStateField), logs, log)
            validator.setReturnZip(GetDataField(reader, marriageMailToZipField), logs, log)
            validator.setNotes(GetDataField(reader, marriageDocNotesField), logs, log)
            validator.setFilingFee(GetDataFieldAsDecimal(reader, feeField1, logs, log), logs, log)
            validator.setSourceMethod("PAPER", logs, log)
            Dim doc As Document = validator.Validate(logs)

            ' The license is built before the mode is chosen. DocID and, for updates, ID are
            ' filled in by whichever branch runs. Each text value goes through the length check,
            ' so for example a Page longer than 10 characters is logged and cut to fit.
            Dim license As New MarriageLicense With {
                .LicenseNumber = sLicenseNumber,
                .ApplicationDate = GetDataFieldAsDate(reader, marriageAppDateField, logs, log),
                .MarriageDate = dtMarriageDate,
                .RecordedDate = dtRecDate,
                .CeremonyType = CheckStringForLengthError(GetDataField(reader, marriageTypeField), "CeremonyType", 50, logs, log),
                .CeremonyCity = CheckStringForLengthError(GetDataField(reader, marriageCeremonyCityField), "CeremonyCity", 50, logs, log),
                .CeremonyCounty = CheckStringForLengthError(GetDataField(reader, marriageCeremonyCountyField), "CeremonyCounty", 50, logs, log),
                .PerformedBy = CheckStringForLengthError(GetDataField(reader, marriagePerformedByField), "PerformedBy", 100, logs, log),
                .Book = CheckStringForLengthError(GetDataField(reader, marriageDocBookField), "Book", 30, logs, log),
                .Page = CheckStringForLengthError(GetDataField(reader, marriageDocPageField), "Page", 10, logs, log)}

            ' This only matches the exact string returned by MarriageDataMode; any other value
            ' takes the insert branch.
            If sAddType = "Update Records" Then
                status.UpdateStatus("Updating existing marriage license " & sLicenseNumber, False)
                iDocID = GetDocID(con, sLicenseNumber, iDeptID)
                If iDocID > 0 Then
                    ' The existing document is read back so that UpdateExistingDocFields can
                    ' combine it with the newly validated values before the write.
                    Dim existingDoc As Document = DataController.Documents.GetDocument(sLicenseNumber, iDeptID)
                    DataController.Documents.UpdateDocument(UpdateExistingDocFields(existingDoc, doc))
                    license.DocID = iDocID
                    Dim existingLicense As MarriageLicense = DataController.MarriageLicenses.GetMarriageLicense(iDocID)
                    ' Update mode still inserts a license when the document exists but has no
                    ' MarriageLicenses row yet.
                    If existingLicense Is Nothing Then
                        licenseId = DataController.MarriageLicenses.StoreMarriageLicense(license)
                    Else
                        ' Copying the stored ID makes the update overwrite that row instead of
                        ' adding a second license to the document.
                        license.ID = existingLicense.ID
                        DataController.MarriageLicenses.UpdateMarriageLicense(license)
                        licenseId = license.ID
                    End If
                Else
                    ' Nothing is written in this case. licenseId stays Nothing and iDocID stays 0,
                    ' so parties are skipped and the row's logs keep DocID 0.
                    logs.Add(ConversionLogWriter.CreateLogEntry(log, "Unable to find existing marriage license document to update", Nothing, sLicenseNumber, String.Empty, EventType.Invalid_Entry))
                End If
            Else
                status.UpdateStatus("Inserting new marriage license " & sLicenseNumber, False)
                ' A positive result from the insert is taken as success. GetNewRecordID then reads
                ' the new Documents key on the same connection, so nothing else should insert into
                ' Documents between these two calls.
                If InsertDocRecord(con, doc) > 0 Then
                    iDocID = GetNewRecordID(con, "Documents")
                    ' The key maps the new DocID back to the source license number under the
                    ' MARRIAGE department, with an empty AttachmentID.
                    DataController.ConversionKeyProvider.StoreConversionKey(New ConversionKey With {.DocID = iDocID, .DocumentID = log.DocNumber, .Department = MARRIAGE_DEPT_NAME, .AttachmentID = String.Empty})
                    license.DocID = iDocID
                    licenseId = DataController.MarriageLicenses.StoreMarriageLicense(license)
                End If
            End If

            ' Parties are only written once a license ID exists to link them to.
            If licenseId.HasValue Then
                log.DocID = iDocID
                ' Entries logged earlier, for example by the validators, were created before the
                ' DocID was known, so each one is stamped now.
                For Each entry As ConversionLog In logs
                    entry.DocID = iDocID
                Next
                ' With no bride table configured, both parties come from fields of the license row
                ' itself. Otherwise they are read from separate tables.
                If String.IsNullOrEmpty(marriageBrideTable) Then
                    ProcessMarriagePartiesFromMainData(reader, con, iDocID, log.DocNumber, log, logs, licenseId, sAddType)
                Else
                    ProcessMarriagePartiesFromDBTable(reader, con, iDocID, log.DocNumber, logs, licenseId)
                End If
            End If

        Catch ex As Exception
            ' Work already written before the exception, such as an inserted document or key,
            ' stays in the database. The row's log entries are still stored below.
            logs.Add(ConversionLogWriter.CreateLogEntry(log, "Exception occurred converting marriage license", ex, String.Empty, String.Empty, EventType.Exception))
        End Try

        ' This runs whether or not the Try block succeeded. Entries still at DocID 0 take iDocID,
        ' which is itself 0 when no document was found or inserted.
        If logs.Any Then
            For Each entry As ConversionLog In logs
                If entry.DocID = 0 Then entry.DocID = iDocID
            Next
            DataController.ConversionLogProvider.StoreConversionLogs(logs)
            ' The caller's list is shared across rows, and clearing it here keeps the next row's
            ' logs separate.
            logs.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Stores party one of the main license row (the marriageParty* fields) as the bride, with her
    ''' parents; added or updated per dataMode. Problems go to logsList.
    ''' </summary>
    Public Sub processBridePartyOneData(dataReader As Object, sqlDestConnection As SqlConnection, iDocID As Integer, docNumToLog As String,
                                        logTemplate As ConversionLog, logsList As List(Of ConversionLog), licenseId As Integer?, dataMode As String)
        ' Passing False selects the marriageParty* fields for the bride.
        ProcessMainDataParty(dataReader, sqlDestConnection, logTemplate, logsList, licenseId, dataMode, MarriagePartiesValidator.Type.Bride, False)
    End Sub

    ''' <summary>
    ''' Stores party two of the main license row (the marriageParty2* fields) as the groom, with his
    ''' parents; added or updated per dataMode. Problems go to logsList.
    ''' </summary>
    Public Sub processGroomPartyTwoData(dataReader As Object, sqlDestConnection As SqlConnection, iDocID As Integer, docNumToLog As String,
                                        logTemplate As ConversionLog, logsList As List(Of ConversionLog), licenseId As Integer?, dataMode As String)
        ' Passing True selects the marriageParty2* fields for the groom.
        ProcessMainDataParty(dataReader, sqlDestConnection, logTemplate, logsList, licenseId, dataMode, MarriagePartiesValidator.Type.Groom, True)
    End Sub

    ''' <summary>
    ''' Stores one party from a bride or groom table row (party-one field names) and returns its
    ''' PartyID; 0 when the row has no name or fails. Row and total name the row in log entries.
    ''' </summary>
    Public Function ProcessMarriageParties(reader As Object, con As SqlConnection, row As Integer, total As Integer, logs As List(Of ConversionLog),
                                           licenseId As Integer?, type As MarriagePartiesValidator.Type) As Integer
        ' Each table row carries its own license number field, and its log template is built from
        ' that value.
        Dim log As New ConversionLog With {.DocNumber = GetDataField(reader, marriageLicenseNumberField), .ConversionSection = ConversionSections.Marriage.ToString}
        Try
            ' Table rows always use the party-one field names, whichever role is being stored.
            Dim party As MarriageParty = ReadMarriageParty(reader, con, logs, log, licenseId, type, False)
            ' The mode is read from the form again here. A party without a name falls through and
            ' 0 is returned.
            If party IsNot Nothing Then Return SaveMarriageParty(party, MarriageDataMode())
        Catch ex As Exception
            logs.Add(ConversionLogWriter.CreateLogEntry(log, String.Format("Exception occurred writing marriage party {0} of {1}", row, total), ex, String.Empty, String.Empty, EventType.Exception))
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Stores the parents (party-one parent fields) of a bride or groom table row for the party
    ''' with this ID; nothing when partyId is 0.
    ''' </summary>
    Public Sub ProcessMarriagePartiesParents(reader As Object, con As SqlConnection, row As Integer, total As Integer, logs As List(Of ConversionLog), partyId As Integer)
        ' A party ID of 0 comes from a nameless or failed party, so no parents are written for it.
        If partyId <= 0 Then Return
        Dim log As New ConversionLog With {.DocNumber = GetDataField(reader, marriageLicenseNumberField), .ConversionSection = ConversionSections.Marriage.ToString}
        Try
            ' False is passed here for the same reason: bride and groom tables both use the
            ' party-one parent fields.
            SaveMarriagePartyParents(reader, partyId, False, logs, log, MarriageDataMode())
        Catch ex As Exception
            logs.Add(ConversionLogWriter.CreateLogEntry(log, String.Format("Exception occurred writing parents of marriage party {0} of {1}", row, total), ex, String.Empty, String.Empty, EventType.Exception))
        End Try
    End Sub

    Private Function MarriageDataMode() As String
        ' Unless the Add option is checked, every path treats the run as an update.
        Return If(frmMain.radAddDocs.Checked, "Add Records", "Update Records")
    End Function

    Private Function GetMarriageDeptID(con As SqlConnection) As Integer
        Using cmd As New SqlCommand("SELECT DepartmentID FROM Departments WHERE Name = @Name", con)
            cmd.Parameters.AddWithValue("@Name", MARRIAGE_DEPT_NAME)
            ' With no matching row, ExecuteScalar gives Nothing. Nothing & "" is "", and Val("")
            ' is 0, the not-found value checked by the caller. A stored ID such as 12 comes back
            ' as "12" and Val gives 12.
            Return CInt(Val(cmd.ExecuteScalar & ""))
        End Using
    End Function

    Private Sub ProcessMainDataParty(reader As Object, con As SqlConnection, log As ConversionLog, logs As List(Of ConversionLog), licenseId As Integer?,
                                     dataMode As String, type As MarriagePartiesValidator.Type, bPartyTwo As Boolean)
        ' Each party has its own Try block, so a failure storing the bride still lets the groom be
        ' processed.
        Try
            Dim party As MarriageParty = ReadMarriageParty(reader, con, logs, log, licenseId, type, bPartyTwo)
            ' The party is saved first so its ID can link the parents. A party without a name
            ' stores neither itself nor its parents.
            If party IsNot Nothing Then SaveMarriagePartyParents(reader, SaveMarriageParty(party, dataMode), bPartyTwo, logs, log, dataMode)
        Catch ex As Exception
            logs.Add(ConversionLogWriter.CreateLogEntry(log, "Exception occurred writing marriage party " & type.ToString, ex, String.Empty, String.Empty, EventType.Exception))
        End Try
    End Sub

    ''' <summary>
    ''' The party from the marriageParty* fields, or the marriageParty2* fields when bPartyTwo;
    ''' Nothing without a name.
    ''' </summary>
    Private Function ReadMarriageParty(reader As Object, con As SqlConnection, logs As List(Of ConversionLog), log As ConversionLog, licenseId As Integer?,
                                       type As MarriagePartiesValidator.Type, bPartyTwo As Boolean) As MarriageParty
        ' A new validator is used for each party, so no values leak between bride and groom.
        Dim validator As New MarriagePartiesValidator
        validator.setLicenseID(licenseId)
        validator.setPartyType(type)
        validator.setFirstName(GetDataField(reader, If(bPartyTwo, marriageParty2FirstNameField, marriagePartyFirstNameField)), logs, log)
        validator.setMiddleName(GetDataField(reader, If(bPartyTwo, marriageParty2MiddleNameField, marriagePartyMiddleNameField)), logs, log)
        validator.setLastName(GetDataField(reader, If(bPartyTwo, marriageParty2LastNameField, marriagePartyLastNameField)), logs, log)
        validator.setSuffix(GetDataField(reader, If(bPartyTwo, marriageParty2SuffixNameField, marriagePartySuffixNameField)), logs, log)
        validator.setMaidenName(GetDataField(reader, If(bPartyTwo, marriageParty2MaidenNameField, marriagePartyMaidenNameField)), logs, log)
        validator.setSSN(GetDataField(reader, If(bPartyTwo, marriageParty2SSNField, marriagePartySSNField)), logs, log)
        validator.setDOB(GetDataFieldAsDate(reader, If(bPartyTwo, marriageParty2DOBField, marriagePartyDOBField), logs, log), logs, log)
        validator.setBirthplace(GetDataField(reader, If(bPartyTwo, marriageParty2BirthplaceField, marriagePartyBirthplaceField)), logs, log)
        validator.setMarriageCount(GetDataField(reader, If(bPartyTwo, marriageParty2MarriageCountField, marriagePartyMarriageCountField)), logs, log)
        validator.setDateEnded(GetDataFieldAsDate(reader, If(bPartyTwo, marriageParty2DateEndedField, marriagePartyDateEndedField), logs, log), logs, log)
        validator.setEndReason(GetDataField(reader, If(bPartyTwo, marriageParty2EndReasonIDField, marriagePartyEndReasonIDField)), logs, log)
        validator.setRace(GetDataField(reader, If(bPartyTwo, marriageParty2RaceIDField, marriagePartyRaceIDField)), logs, log)
        validator.setStreet(GetDataField(reader, If(bPartyTwo, marriageParty2StreetField, marriagePartyStreetField)), logs, log)
        validator.setCity(GetDataField(reader, If(bPartyTwo, marriageParty2CityField, marriagePartyCityField)), logs, log)
        ' The connection is needed here for the States table lookup that turns a full state name
        ' into its abbreviation.
        validator.setState(con, GetDataField(reader, If(bPartyTwo, marriageParty2StateField, marriagePartyStateField)), logs, log)
        validator.setCounty(GetDataField(reader, If(bPartyTwo, marriageParty2ResidenceCountyField, marriagePartyResidenceCountyField)), logs, log)
        validator.setCollege(GetDataField(reader, If(bPartyTwo, marriageParty2CollegeField, marriagePartyCollegeField)), logs, log)
        validator.setEducation(GetDataField(reader, If(bPartyTwo, marriageParty2EducationField, marriagePartyEducationField)), logs, log)
        ' Nothing is returned when both the first and the last name are blank.
        Return validator.Validate()
    End Function

    ''' <summary>
    ''' Adds the party, or in update mode writes it over the license's stored party of that type
    ''' when there is one; returns its PartyID.
    ''' </summary>
    Private Function SaveMarriageParty(party As MarriageParty, dataMode As String) As Integer
        ' In update mode, a party is matched by license ID and type. If none is stored yet, it
        ' falls through to an insert.
        If dataMode = "Update Records" Then
            Dim existingParty As MarriageParty = DataController.MarriageParties.GetMarriageParty(party.LicenseID, party.Type)
            If existingParty IsNot Nothing Then
                ' Reusing the stored ID makes the update overwrite that party's row.
                party.ID = existingParty.ID
                DataController.MarriageParties.UpdateMarriageParty(party)
                Return party.ID
            End If
        End If
        ' The store call's result is returned as the new party's ID.
        Return DataController.MarriageParties.StoreMarriageParty(party)
    End Function

    ''' <summary>
    ''' Adds the mother and father that have a name (party one's parent fields, or party two's when
    ''' bPartyTwo), or in update mode writes them over the party's stored ones.
    ''' </summary>
    Private Sub SaveMarriagePartyParents(reader As Object, partyId As Integer, bPartyTwo As Boolean, logs As List(Of ConversionLog), log As ConversionLog, dataMode As String)
        ' Each tuple holds the parent type label, the name field and the birthplace field. The
        ' label is also stored as the parent's Type and prefixes the logged field name, for
        ' example "MotherBirthplace".
        Dim parentFields As Tuple(Of String, String, String)() = If(bPartyTwo,
            {Tuple.Create("Mother", marriageParty2MotherFullNameField, marriageParty2MotherPOBField), Tuple.Create("Father", marriageParty2FatherFullNameField, marriageParty2FatherPOBField)},
            {Tuple.Create("Mother", marriagePartyMotherFullNameField, marriagePartyMotherPOBField), Tuple.Create("Father", marriagePartyFatherFullNameField, marriagePartyFatherPOBField)})
        For Each fields As Tuple(Of String, String, String) In parentFields
            Dim parent As New MarriagePartyParent With {
                .PartyID = partyId,
                .Type = fields.Item1,
                .Name = CheckStringForLengthError(GetDataField(reader, fields.Item2), fields.Item1 & "Name", 100, logs, log),
                .Birthplace = CheckStringForLengthError(GetDataField(reader, fields.Item3), fields.Item1 & "Birthplace", 100, logs, log)}
            ' A parent with a blank name is skipped after the length checks. In update mode this
            ' leaves any stored parent of that type unchanged.
            If String.IsNullOrEmpty(parent.Name) Then Continue For
            ' In add mode the lookup is skipped, so every named parent is inserted.
            Dim existingParent As MarriagePartyParent = If(dataMode = "Update Records", DataController.MarriagePartyParents.GetMarriagePartyParent(partyId, parent.Type), Nothing)
            If existingParent Is Nothing Then
                DataController.MarriagePartyParents.StoreMarriagePartyParent(parent)
            Else
                ' The stored ID is reused so the update replaces the existing parent row.
                parent.ID = existingParent.ID
                DataController.MarriagePartyParents.UpdateMarriagePartyParent(parent)
            End If
        Next
    End Sub

End Module
