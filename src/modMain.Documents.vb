Imports ConversionStorage
Imports ConversionStorage.Domain
Imports ConversionReview
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports ConversionStorage.DataController
Imports Microsoft.VisualBasic.FileIO
Imports System.Reflection


Partial Module modMain

    Public Sub ProcessDocumentRecords(ByVal dataReader As Object, ByVal sqlDestConnection As SqlConnection, ByVal cmdDest As SqlCommand, status As Status, ByVal logsList As List(Of ConversionLog), instMap As Dictionary(Of Decimal, String), stateMap As List(Of Tuple(Of String, String)), customerMap As List(Of Tuple(Of String, String, String, String)))
        Dim validator As New DocumentsValidator
        Dim docID As Integer
        ' The log starts as "Unknown" so that an exception thrown before the document number is
        ' read still produces a usable entry.
        Dim log As New ConversionLog With {.DocNumber = "Unknown", .ConversionSection = ConversionSections.Documents.ToString}
        Dim InstCode As String = String.Empty
        Dim instIDLookup As String = String.Empty
        Dim nInstID As Integer = 0
        Dim sAddType As String = String.Empty

        ' The add or update mode is taken from the form, and the resulting text is compared at the
        ' create-date step and at the add/update branch.
        If frmMain.radAddDocs.Checked Then
            sAddType = "Add Records"
        Else
            sAddType = "Update Records"
        End If

        Try

            '****************************************************************************************************
            '   MapType doc_number
            '****************************************************************************************************
            Dim sDocNumber As String = "Unknown"
            If Not String.IsNullOrEmpty(sDocNumberField) Then
                sDocNumber = GetDataField(dataReader, sDocNumberField)
                If String.IsNullOrEmpty(sDocNumber) Then sDocNumber = GetDataField(dataReader, sBackupDocNumberField)
                If String.IsNullOrEmpty(sDocNumber) Then sDocNumber = "Unknown"
                ' The log keeps the number as read, before cleaning, so log entries match the
                ' source row.
                log.DocNumber = sDocNumber
                sDocNumber = Cleaner.cleanText(sDocNumber, logsList, log)
                validator.setDocNumber(sDocNumber)
            End If

            status.UpdateStatus("Processing doc " & sDocNumber, False)
            ' Throwing here sends the row to the outer Catch, which writes one exception log, and
            ' nothing is inserted or updated.
            If sDocNumber.Contains(" ") Then Throw New DataFormatException("Document Number has spaces in it so we know we need to fix them")

            '****************************************************************************************************
            '   MapType doc_inst_code
            '****************************************************************************************************
            Dim nDocInstCode As Decimal = GetDataFieldAsDecimal(dataReader, docInstCodeField, logsList, log)
            instIDLookup = ""
            Try
                ' The Dictionary indexer throws on a missing code. The Catch then inserts a
                ' placeholder instrument and adds the code to instMap, so later rows with the same
                ' code find it here and do not insert again.
                instIDLookup = instMap(nDocInstCode)
            Catch ex As Exception
                Dim instValidator As New InstrumentsValidator
                instValidator.setInstrumentName(String.Format("Unknown Instrument: {0}", nDocInstCode.ToString), logsList)
                instValidator.setCode(String.Format("UNKNOWN-{0}", nDocInstCode.ToString), String.Format("Unknown Instrument: {0}", nDocInstCode.ToString), logsList)
                Dim newInstrument As Instrument = instValidator.Validate()
                InsertInstrument(newInstrument)
                instMap.Add(nDocInstCode, newInstrument.Code)
                instIDLookup = newInstrument.Code
                logsList.Add(ConversionLogWriter.CreateLogEntry(log, "Instrument code not found, new instrument has been inserted into instruments table.", ex, newInstrument.Name, CStr(nDocInstCode), EventType.Data_Correction))
            End Try

            ' With an empty lookup, the instrument falls back to "CONVERSION" by name. InstCode is
            ' set only in this case, so the logs written at failure carry it only then.
            If String.IsNullOrWhiteSpace(instIDLookup) Then
                InstCode = "CONVERSION"
                validator.setInstrumentName(sqlDestConnection, InstCode, logsList, log)
                nInstID = GetInstIDByCode(sqlDestConnection, InstCode)
            Else
                validator.setInstrumentCode(sqlDestConnection, instIDLookup, logsList, log)
                nInstID = GetInstIDByCode(sqlDestConnection, instIDLookup)
            End If

            '****************************************************************************************************
            '   MapType doc_dept_code
            '****************************************************************************************************
            Dim nDeptCode As Integer = 1

            Dim sDocType As String = GetDataField(dataReader, docIndexField)
            If String.IsNullOrEmpty(sDocType) Then sDocType = "F"
            ' The department is always 1. The same value is used for the GetDocID lookup and for
            ' fees.
            validator.setDepartmentID(nDeptCode)

            '****************************************************************************************************
            '   MapType recorded_datetime
            '****************************************************************************************************
            Dim dtRecDate As Date = GetDataFieldAsDateTime(dataReader, recordDateField, logsList, log, "")
            Dim nRecTime As Decimal = GetDataFieldAsDecimal(dataReader, recordTimeField, logsList, log)
            ' The time is combined only when the date field returned a value other than
            ' Date.MinValue.
            If dtRecDate <> Date.MinValue Then
                Dim sRecDate As String = fixDates(GetDataField(dataReader, recordDateField), "Rec Date", log, logsList)
                ' Zero or negative times keep the date alone.
                If nRecTime <> 0 And nRecTime > 0 Then
                    Dim sFullRecDate As String = ""
                    Try
                        Dim nTime As Integer = Convert.ToInt32(ParseDecimal(CStr(nRecTime), "RecTime", logsList, log).Value)
                        ' Only values from 100 to 2399 are treated as HHMM times. Values from 1 to
                        ' 99, such as 30 for 00:30, are logged as Invalid_Time, and the date alone
                        ' is parsed.
                        If nTime > 99 And nTime < 2400 Then
                            Dim sTime As String = nTime.ToString
                            If Not sTime.Equals("0") Then
                                ' This pads three-digit times to four digits so the Substring
                                ' calls below always find an hour and minutes. For example, 930
                                ' becomes "0930".
                                If sTime.Length < 4 Then sTime = "0" & sTime
                                ' This is a text comparison of the padded four-digit string, not a
                                ' numeric one. Hours 06 to 11 get AM, and every other hour gets
                                ' PM, including 01 to 05 and 12 to 23. For example, 930 becomes
                                ' "0930" and then "09:30 AM", while 1415 becomes "14:15 PM".
                                If sTime > "06" And sTime < "12" Then
                                    sTime = sTime.Substring(0, 2) & ":" & sTime.Substring(2, 2) & " AM"
                                Else
                                    sTime = sTime.Substring(0, 2) & ":" & sTime.Substring(2, 2) & " PM"
                                End If
                                sFullRecDate = sRecDate & " " & sTime
                            Else
                                sFullRecDate = sRecDate
                            End If
                            dtRecDate = ParseDateTime(sFullRecDate, "RecDate", logsList, log, "").Value
                        Else
                            logsList.Add(ConversionLogWriter.CreateLogEntry(log, "Invalid Rec Time", Nothing, sRecDate, nTime.ToString, EventType.Invalid_Time))
                            dtRecDate = ParseDateTime(sRecDate, "Rec Date", logsList, log, "").Value
                        End If
                    Catch ex As Exception
                        logsList.Add(ConversionLogWriter.CreateLogEntry(log, "Invalid Rec DateTime", ex, String.Empty, sFullRecDate, EventType.Invalid_Date))
                    End Try
                Else
                    dtRecDate = ParseDateTime(sRecDate, "RecDate", logsList, log, "").Value
                End If
            End If
            validator.setRecordingDateTime(dtRecDate, DEFAULT_DATE, logsList, log)

            Dim sDocDate As String = fixDates(GetDataField(dataReader, documentDateField), "Doc Date", log, logsList)
            validator.setDocumentDate(ParseDateTime(sDocDate, "Doc Date", logsList, log, ""), logsList, log)
            validator.setReceivedFrom(GetDataField(dataReader, receiveFromField), logsList, log)
            validator.setDateReturned(GetDataFieldAsDate(dataReader, returnDateField, logsList, log), logsList, log)
            validator.setReturnTo(GetDataField(dataReader, returnToField), logsList, log)

            '****************************************************************************************************
            '   MapType return_address
            '****************************************************************************************************
            Dim sReturnAdd1 As String = GetDataField(dataReader, returnAdd1Field)
            ' Leading and trailing commas are removed first, then whitespace.
            sReturnAdd1 = sReturnAdd1.Trim(","c).Trim
            validator.setReturnAdd1(sReturnAdd1, logsList, log)

            Dim sReturnAdd2 As String = GetDataField(dataReader, returnAdd2Field)
            sReturnAdd2 = sReturnAdd2.Trim(","c).Trim
            validator.setReturnAdd2(sReturnAdd2, logsList, log)

            Dim sReturnCity As String = GetDataField(dataReader, returnCityField)
            sReturnCity = Cleaner.cleanText(sReturnCity, logsList, log)
            ' Runs of spaces are collapsed to one before the exact-text replacements below, so
            ' those replacements can match.
            sReturnCity = Regex.Replace(sReturnCity, " {2,}", " ")
            If Not String.IsNullOrEmpty(sReturnCity) Then
                sReturnCity = sReturnCity.Replace("  ", " ").Replace("=", "")
                ' These replacements insert the comma that the split below relies on to separate
                ' city from state. The replacements are case-sensitive, so entries in mixed case
                ' only match text with that exact casing.
                sReturnCity = sReturnCity.Replace("THOMPSON FALLS MT", "THOMPSON FALLS, MT")
                sReturnCity = sReturnCity.Replace("PLAINS MT", "PLAINS, MT")
                sReturnCity = sReturnCity.Replace("GLENDALE CA", "GLENDALE, CA")
                sReturnCity = sReturnCity.Replace("MONROE LA", "MONROE, LA")
                sReturnCity = sReturnCity.Replace("COEUR D'ALENE ID", "COEUR D'ALENE, ID")
                sReturnCity = sReturnCity.Replace("Rockford Bay, Coeur d' Alene,", "COEUR D'ALENE, ID")
                sReturnCity = sReturnCity.Replace("MELBOURNE FL", "MELBOURNE, FL")
                sReturnCity = sReturnCity.Replace("TROUT CREEK MT", "TROUT CREEK, MT")
                sReturnCity = sReturnCity.Replace("PALM HARBOR FL", "PALM HARBOR, FL")
                sReturnCity = sReturnCity.Replace("PALM, HARBOR FL", "PALM HARBOR, FL")
                sReturnCity = sReturnCity.Replace("ALEXANDRIA VA", "ALEXANDRIA, VA")
                sReturnCity = sReturnCity.Replace("IDAHO, FALLS", "IDAHO FALLS")
                sReturnCity = sReturnCity.Replace("DUCTH HARBOR AK", "DUCTH HARBOR, AK")
                sReturnCity = sReturnCity.Replace("OMAHA NE", "OMAHA, NE")
                sReturnCity = sReturnCity.Replace("O,AHA NE", "OMAHA, NE")
                sReturnCity = sReturnCity.Replace("TALLAHASSEE FL", "TALLAHASSEE, FL")
                sReturnCity = sReturnCity.Replace("MESQUITE NV", "MESQUITE, NV")
                sReturnCity = sReturnCity.Replace("OLIVE BRANCH MS", "OLIVE BRANCH, MS")
                sReturnCity = sReturnCity.Replace("HUNTINGTON, BEACH, CA", "HUNTINGTON BEACH, CA 92647")
                sReturnCity = sReturnCity.Replace("BRIDGEPORT, WISE COUNTY, TX 76426", "BRIDGEPORT, TX 76426")
                sReturnCity = sReturnCity.Replace("WESTLAKE, VILLAGE CA 91362", "WESTLAKE VILLAGE, CA 91362")

                ' Without a comma, the whole text becomes the city, and no state or zip is set.
                If Not sReturnCity.Contains(",") Then
                    validator.setReturnCity(sReturnCity, logsList, log)
                Else
                    ' The city is the text before the first comma, and everything after it is
                    ' treated as state plus zip. For example, "OMAHA, NE 68102" gives "OMAHA" and
                    ' "NE 68102".
                    Dim sCity As String = sReturnCity.Substring(0, sReturnCity.IndexOf(",")).Trim
                    validator.setReturnCity(sCity, logsList, log)
                    Dim sStateZip As String = sReturnCity.Substring(sReturnCity.IndexOf(",") + 1).Trim
                    ' Full state names are replaced before splitting at the first space, because a
                    ' two-word name would otherwise be cut in half. For example, "NEW YORK 10001"
                    ' becomes "NY 10001", giving state "NY" and zip "10001". String.Replace is
                    ' case-sensitive, so "West Virginia" matches only that exact casing.
                    If sStateZip.Contains(" ") Then
                        sStateZip = sStateZip.Replace("NEW MEXICO", "NM")
                        sStateZip = sStateZip.Replace("NEW HAMPSHIRE", "NH")
                        sStateZip = sStateZip.Replace("NEW YORK", "NY")
                        sStateZip = sStateZip.Replace("NORTH DAKOTA", "ND")
                        sStateZip = sStateZip.Replace("RHODE ISLAND", "RI")
                        sStateZip = sStateZip.Replace("NORTH CAROLINA", "NC")
                        sStateZip = sStateZip.Replace("West Virginia", "WV")
                        Dim sState As String = sStateZip.Substring(0, sStateZip.IndexOf(" ")).Replace(".", "").Replace(",", "").Trim
                        ' This is an exact match on Item1 that is replaced by Item2. A state with
                        ' no match is passed on unchanged.
                        Dim matchedState As Tuple(Of String, String) = stateMap.FirstOrDefault(Function(st) st.Item1 = sState)
                        If matchedState IsNot Nothing Then sState = matchedState.Item2
                        Dim sZip As String = sStateZip.Substring(sStateZip.IndexOf(" ") + 1).Trim
                        validator.setReturnState(sState, logsList, log)
                        ' A hyphen is removed, so "59873-1234" becomes "598731234". Text from "("
                        ' onward is dropped only when "(" is not the first character.
                        sZip = sZip.Replace("-", "")
                        sZip = sZip.Replace("Canada", "")
                        sZip = sZip.Replace("CANADA", "")
                        Dim nParen As Integer = sZip.IndexOf("("c)
                        If nParen > 0 Then sZip = sZip.Substring(0, sZip.IndexOf("("c))
                        validator.setReturnZip(sZip, logsList, log)
                    Else
                        If sStateZip.Length = 2 Then
                            validator.setReturnState(sStateZip, logsList, log)
                        ElseIf stateMap.Any(Function(st) sStateZip.StartsWith(st.Item2)) Then
                            validator.setReturnState(sStateZip.Substring(0, 2), logsList, log)
                            validator.setReturnZip(sStateZip.Substring(2), logsList, log)
                        ElseIf IsNumeric(sStateZip) OrElse sStateZip.Contains("-") Then
                            validator.setReturnZip(sStateZip, logsList, log)
                        Else
                            validator.setReturnState(sStateZip, logsList, log)
                        End If
                    End If
                End If
            End If

            Dim nPages As Decimal = GetDataFieldAsDecimal(dataReader, pagesField, logsList, log)
            ' Convert.ToInt32 rounds to the nearest integer with ties to even, so 2.5 gives 2. A
            ' value beyond the Integer range throws, and the row is skipped by the outer Catch.
            validator.setPages(Convert.ToInt32(nPages), logsList, log)

            '****************************************************************************************************
            '   MapType fee_amount
            '****************************************************************************************************
            Dim nFeeA As Decimal = GetDataFieldAsDecimal(dataReader, feeField1, logsList, log)
            Dim nFeeB As Decimal = GetDataFieldAsDecimal(dataReader, feeField2, logsList, log)
            Dim nFeeC As Decimal = GetDataFieldAsDecimal(dataReader, feeField3, logsList, log)
            Dim nFeeD As Decimal = GetDataFieldAsDecimal(dataReader, feeField4, logsList, log)
            Dim nFeeE As Decimal = GetDataFieldAsDecimal(dataReader, feeField5, logsList, log)
            ' The five fee fields are summed into a single filing fee. For example, 7 + 3 + 0 + 0
            ' + 0 gives 10.
            Dim nTotalFee As Decimal = nFeeA + nFeeB + nFeeC + nFeeD + nFeeE
            validator.setFilingFee(nTotalFee, logsList, log)

            '****************************************************************************************************
            '   MapType datetime_copied_inserted
            '****************************************************************************************************
            If sAddType = "Add Records" Then validator.setCreateDateTime(GetDataFieldAsDateTime(dataReader, createDateTimeField, logsList, log), logsList, log)

            '****************************************************************************************************
            '   MapType doc_to_doc_inst
            '****************************************************************************************************
            Dim sDocBook As String = GetDataField(dataReader, docBookField)
            ' The Decimal is converted to text. A page of 0 is blanked so that book and page are
            ' set only when at least one of them has a value.
            Dim sDocPage As String = GetDataFieldAsDecimal(dataReader, docPageField, logsList, log)
            If sDocPage = "0" Then sDocPage = ""
            If Not String.IsNullOrEmpty(sDocBook) Or Not String.IsNullOrEmpty(sDocPage) Then
                validator.setBook(sDocBook, logsList, log)
                validator.setPage(sDocPage, logsList, log)
            End If
            validator.setNotes(GetDataField(dataReader, docNotesField), logsList, log)
            validator.setNotes(GetDataField(dataReader, assignmentField), logsList, log)
            validator.setNotes(String.Format("Tax ID: {0}", GetDataField(dataReader, "ntax_id")), logsList, log)

            '****************************************************************************************************
            '   MapType vendor_customer_id, vendee_customer_id, grantor/grantee, doc_customers_to_doc_party_types
            '****************************************************************************************************
            validator.setCustomerID(GetDataField(dataReader, docCustomerIdField), sqlDestConnection, logsList, log)

            Dim sCustomerID As String = GetDataField(dataReader, docCustomerIdField)

            ' The customer map is searched only for numeric ids. SingleOrDefault throws if two map
            ' entries share the same Item1, and the outer Catch then logs the exception and skips
            ' the whole row.
            Dim matchedCustomer As Tuple(Of String, String, String, String) = If(IsNumeric(sCustomerID),
                customerMap.Where(Function(c) c.Item1 = sCustomerID).SingleOrDefault,
                Nothing)

            If matchedCustomer IsNot Nothing Then
                If String.IsNullOrWhiteSpace(matchedCustomer.Item4) = False Then validator.setReturnToSelectionName(matchedCustomer.Item4, logsList, log)
            End If

            '****************************************************************************************************
            '   MapType senderstate_source_method, eRecorded, eRecord_docs, source_method, esource_method, paper_source_method
            '****************************************************************************************************
            Dim sERecordedBy As String = GetDataField(dataReader, eRecordedField)
            ' The presence of the eRecorded field decides the source method, the eRecorded flag
            ' and the extra note.
            If Not String.IsNullOrEmpty(sERecordedBy) Then
                validator.setNotes("eRecorded By: " & sERecordedBy, logsList, log)
                validator.setSourceMethod("ELECTRONIC", logsList, log)
            Else
                validator.setSourceMethod("PAPER", logsList, log)
            End If
            validator.seteRecorded(Not String.IsNullOrEmpty(sERecordedBy), logsList, log)

            Dim doc = validator.Validate(logsList)
            Dim nReceiptPayment As Decimal = doc.Paid.Value

            If sAddType = "Update Records" Then
                '****************************************************************************************************
                '  UPDATE RECORDS
                '****************************************************************************************************
                status.UpdateStatus("Updating existing doc " & sDocNumber, False)

                ' The existing document is found by its cleaned number and department 1. If it is
                ' not found, only a log entry is written.
                docID = GetDocID(sqlDestConnection, sDocNumber, nDeptCode)
                If docID > 0 Then
                    Dim existingDocInstID As Integer = GetDocInstrumentID(sqlDestConnection, docID)

                    Dim existingDoc = ConversionStorage.DataController.Documents.GetDocument(sDocNumber, nDeptCode)
                    existingDoc = GlobalMethods.UpdateExistingDocFields(existingDoc, doc)
                    ConversionStorage.DataController.Documents.UpdateDocument(existingDoc)

                    Dim docInst = validator.ValidateDocInstrument(docID)
                    ' In update mode, book and page are re-read as raw field text, so the "0" page
                    ' rule above does not apply here.
                    docInst.Book = GetDataField(dataReader, docBookField)
                    docInst.Page = GetDataField(dataReader, docPageField)
                    docInst.VolCert = GetDataField(dataReader, docVolField)

                    Dim existingDocInstrument = ConversionStorage.DataController.DocumentInstruments.GetDocInstrument(existingDocInstID)
                    existingDocInstrument = UpdateExistingDocInstrumentFields(existingDocInstrument, docInst)
                    ConversionStorage.DataController.DocumentInstruments.UpdateDocumentInstrument(existingDocInstrument)

                    ' Receipt items and transactions are changed only for a positive payment,
                    ' using the existing document's ReceiptID.
                    If nReceiptPayment > 0 Then
                        UpdateConvertedReceiptItems(sqlDestConnection, docID, existingDoc.ReceiptID, docInst.InstrumentId, nReceiptPayment)
                        UpdateConvertedTransactions(sqlDestConnection, docID, existingDoc.ReceiptID, nReceiptPayment)
                    End If

                Else
                    WriteConversionLog(0, log.DocNumber, InstCode, instIDLookup, "Unable to find existing docId", "No DocID found", "Unable to find document docId to do update", ConversionSections.Documents.ToString, EventType.Invalid_Entry.ToString)
                End If


            Else
                '****************************************************************************************************
                '  INSERT RECORDS
                '****************************************************************************************************

                status.UpdateStatus("Inserting new doc " & sDocNumber, False)
                Dim receiptId As Integer = 0
                Dim strReceiptNumber As String = String.Empty

                If nReceiptPayment > 0 Then
                    ' The receipt number comes from the current receipt count plus one, padded to
                    ' six digits. For example, 41 existing receipts give "CO000042".
                    Dim newReceiptCount As Integer = GetReceiptCount(sqlDestConnection) + 1
                    strReceiptNumber = "CO" & newReceiptCount.ToString.PadLeft(6, "0"c)

                    Dim receiptRecord = New ConversionStorage.Domain.Receipt() With {.ReceiptNumber = strReceiptNumber, .ReceiptDateTime = doc.RecordDateTime, .CreateDateTime = Now(), .Amount = nReceiptPayment}
                    ConversionStorage.DataController.receipt.StoreReceipt(receiptRecord)

                    ' The new id is read right after the store and must be set on doc before
                    ' InsertDocRecord, so that the document is linked to this receipt.
                    receiptId = GetNewRecordID(sqlDestConnection, "Receipts")
                    doc.ReceiptID = receiptId
                End If

                ' When the insert returns 0 or less, no conversion key, instrument, event log or
                ' fees are written, and the logs below are stamped with docID 0.
                If InsertDocRecord(sqlDestConnection, doc) > 0 Then
                    docID = GetNewRecordID(sqlDestConnection, "Documents")
                    Dim conversionKey = New ConversionKey() With {.DocID = docID, .DocumentID = GetDataField(dataReader, sDocLinkKeyField), .Department = String.Empty, .AttachmentID = String.Empty}
                    ConversionKeyProvider.StoreConversionKey(conversionKey)

                    Dim docInst = validator.ValidateDocInstrument(docID)
                    ConversionStorage.DataController.DocumentInstruments.StoreDocumentInstrument(docInst)

                    InsertEventLogs(sqlDestConnection, docID, log.DocNumber, 1, 0)
                    ' Fees are written only when a receipt was created above.
                    If nReceiptPayment > 0 Then InsertFees(sqlDestConnection, receiptId, docID, docInst.InstrumentId, nDeptCode, nReceiptPayment)

                End If

            End If

            ' Logs are stamped with this row's docID, which is 0 if no document was found or
            ' inserted. They are cleared after storing so that the next row starts with an empty
            ' list.
            If logsList.Any Then
                For Each entry In logsList
                    entry.DocID = docID
                Next
                ConversionLogProvider.StoreConversionLogs(logsList)
                logsList.Clear()
            End If

        Catch ex As Exception
            ' This failure log always carries docID 0 and includes the inner exception text when
            ' there is one.
            WriteConversionLog(0, log.DocNumber, InstCode, instIDLookup, ex.Message, If(ex.InnerException Is Nothing, String.Empty, ex.InnerException.ToString), "Exception occurred creating document record", ConversionSections.Documents.ToString, EventType.Exception.ToString)
            ConversionLogProvider.StoreConversionLogs(logsList)
            logsList.Clear()
        End Try

    End Sub

End Module
