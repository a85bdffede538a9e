Imports ConversionStorage.Domain
''' <summary>
''' Collects one document's fields through setters that log bad input and skip it, then builds a
''' Document in Validate. Fields are never reset, so a reused instance carries earlier values into
''' the next Validate, and setNotes appends to notes already held.
''' </summary>
Public Class DocumentsValidator

    Private sDocNumber As String = String.Empty
    Private iDeptID As Integer = 0
    Private sDocDate As String = String.Empty
    Private dtDocDate As Nullable(Of DateTime) = Nothing
    Private sRecDate As String = String.Empty
    Private sRecTime As String = String.Empty
    Private sRecTimeSuffix As String = String.Empty
    Private dtRecordDateTime As DateTime
    Public iCustID As Integer = 0
    Private iReceiptID As Integer = 0
    Private sReceivedFrom As String = String.Empty
    Public sReturnTo As String = String.Empty
    Public sReturnAdd1 As String = String.Empty
    Private sReturnAdd2 As String = String.Empty
    Private sReturnCity As String = String.Empty
    Private sReturnState As String = String.Empty
    Private sReturnZip As String = String.Empty
    Private dtDateReturned As Nullable(Of DateTime) = Nothing
    Private iPages As Integer = 0
    Private dPaid As Nullable(Of Decimal) = Nothing
    Private sNotes As String = String.Empty
    Private dConsideration As Nullable(Of Decimal) = Nothing
    Private sUCCDesc As String = String.Empty
    Private sReleasedBy As String = String.Empty
    Private sFileNumber As String = String.Empty
    Private bExempt As Boolean = False
    Private bCharged As Boolean = False
    Private bERecorded As Boolean = False
    Private sTitleNumber As String = String.Empty
    ''' <summary>
    ''' This is set when the instance is created. setCreateDateTime and setLastModDateTime keep it
    ''' when they are given DateTime.MinValue.
    ''' </summary>
    Private dtCreateDateTime As DateTime = DateTime.Now
    ''' <summary>
    ''' CreatorID and LastModID stay 1 until their setters run.
    ''' </summary>
    Private iCreatorID As Integer = 1
    Private dtLastModDateTime As DateTime = DateTime.Now
    Private iLastModID As Integer = 1
    Private dtValidatedDate As Nullable(Of DateTime) = Nothing
    Private eVendorID As Integer = 0
    Private NewDeptID As Integer = 0
    Private dtExpirationDate As Nullable(Of DateTime) = Nothing
    Private dMortgageAmount As Nullable(Of Decimal) = Nothing
    Private sBook As String = String.Empty
    Private sPage As String = String.Empty
    Private sVolCert As String = String.Empty
    Private sInstName As String = String.Empty
    Private sInstCode As String = String.Empty
    Private iInst As Integer = 0
    Private sReturnToSelectionName As String = String.Empty
    Private sSource As String = String.Empty
    Private sReturnMethod As String = String.Empty

    Public Sub setDocNumber(ByVal DocNum As String)
        Dim maxLength As Integer = 20
        ' Doc numbers must be 1 to 20 characters. Anything else throws instead of being logged,
        ' which stops the caller. A Nothing argument fails on Length before the range check.
        If DocNum.Length < 1 Or DocNum.Length > maxLength Then Throw New ArgumentOutOfRangeException("DocNumber", "Docnumber must be between 1 and " & maxLength & " characters")
        sDocNumber = DocNum
    End Sub

    Public Sub setDepartmentID(ByVal DepartmentID As Integer)
        iDeptID = DepartmentID
    End Sub

    Public Sub setDocumentDate(ByVal DocumentDate As Nullable(Of Date), ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        If Not IsNothing(DocumentDate) Then
            ' 1/1/1753 is the earliest value SQL Server's datetime type holds. Dates on or after
            ' it are kept. Earlier dates leave the document date unset and add no log entry.
            If IsDate(DocumentDate) AndAlso DocumentDate >= DateValue("1/1/1753") Then
                dtDocDate = DocumentDate
            ElseIf IsDate(DocumentDate) AndAlso DocumentDate <= DateValue("1/1/1753") Then
            Else
                logErrorMessages("DocumentDate", "Invalid Date", "Invalid Date", "DocumentDate is an invalid format, document date will not be set", DocumentDate, "", logs, logTemplate)
            End If
        End If
    End Sub

    Public Sub setRecordingDateTime(ByVal dtRecDate As Date, defaultDate As Date, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        If Not IsNothing(dtRecDate) Then
            ' The recording date always ends up set. A date from 1/1/1753 on is kept. An earlier
            ' one becomes DEFAULT_DATE, not the caller's defaultDate, with no log entry. The
            ' remaining branches fall back to defaultDate and log it.
            If IsDate(dtRecDate) AndAlso dtRecDate >= DateValue("1/1/1753") Then
                dtRecordDateTime = dtRecDate
            ElseIf IsDate(dtRecDate) AndAlso dtRecDate <= DateValue("1/1/1753") Then
                dtRecordDateTime = DEFAULT_DATE
            Else
                dtRecordDateTime = defaultDate
                logErrorMessages("RecordingDateTime", "Invalid Date", "Invalid Date", "RecordingDateTime is an invalid date, using default date", dtRecDate, defaultDate, logs, logTemplate)
            End If
        Else
            dtRecordDateTime = defaultDate
            logErrorMessages("RecordingDateTime", "Invalid Date", "Blank Rec Date", "RecordingDateTime is not set using default date", "", defaultDate, logs, logTemplate)
        End If
    End Sub

    Public Sub setCustomerID(ByVal sCustCode As String, ByVal conDest As SqlClient.SqlConnection, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        ' An empty code leaves iCustID unchanged, which is 0 unless set earlier. The code is
        ' cleaned before the lookup, so the lookup sees the cleaned text.
        If Not String.IsNullOrEmpty(sCustCode) Then
            sCustCode = Cleaner.cleanText(sCustCode, logs, logTemplate)
            iCustID = GetCustomerIDByCode(conDest, sCustCode)
        End If
    End Sub

    Public Sub setReceiptID(ByVal ReceiptID As Integer)
        iReceiptID = ReceiptID
    End Sub

    Public Sub setReceivedFrom(ByVal ReceivedFrom As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sReceivedFrom = CheckStringForLengthError(ReceivedFrom, "ReceivedFrom", 50, logs, logTemplate)
    End Sub

    Public Sub setReturnTo(ByVal ReturnTo As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sReturnTo = CheckStringForLengthError(ReturnTo, "ReturnTo", 50, logs, logTemplate)
    End Sub

    Public Sub setReturnToSelectionName(ByVal ReturnToSelectionName As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sReturnToSelectionName = CheckStringForLengthError(ReturnToSelectionName, "ReturnToSelectionName", 50, logs, logTemplate)
    End Sub

    Public Sub setReturnAdd1(ByVal returnAdd1 As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sReturnAdd1 = CheckStringForLengthError(returnAdd1, "ReturnAdd1", 50, logs, logTemplate)
    End Sub

    Public Sub setReturnAdd2(ByVal returnAdd2 As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sReturnAdd2 = CheckStringForLengthError(returnAdd2, "ReturnAdd2", 50, logs, logTemplate)
    End Sub

    Public Sub setReturnCity(ByVal returnCity As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sReturnCity = CheckStringForLengthError(returnCity, "ReturnCity", 50, logs, logTemplate)
    End Sub

    Public Sub setReturnState(ByVal returnState As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        ' Trim runs before anything else, so the caller must pass a non-Nothing state.
        returnState = returnState.Trim
        ' Only exact upper-case full names are mapped, so "Ohio" passes through unchanged. ALBERTA
        ' alone is compared ignoring case. Both FLORDIA and FLORIDA map to FL.
        If returnState.Equals("MONTANA") Then
            returnState = "MT"
        ElseIf returnState.Equals("OHIO") Then
            returnState = "OH"
        ElseIf returnState.Equals("ILLINOIS") Then
            returnState = "IL"
        ElseIf returnState.Equals("ARIZONA") Then
            returnState = "AZ"
        ElseIf returnState.Equals("GEORGIA") Then
            returnState = "GA"
        ElseIf returnState.Equals("MICHIGAN") Then
            returnState = "MI"
        ElseIf returnState.Equals("IDAHO") Then
            returnState = "ID"
        ElseIf returnState.Equals("UTAH") Then
            returnState = "UT"
        ElseIf returnState.Equals("OREGON") Then
            returnState = "OR"
        ElseIf returnState.Equals("MINNESOTA") Then
            returnState = "MN"
        ElseIf returnState.Equals("WASHINGTON") Then
            returnState = "WA"
        ElseIf returnState.Equals("IOWA") Then
            returnState = "IA"
        ElseIf returnState.Equals("TEXAS") Then
            returnState = "TX"
        ElseIf returnState.Equals("DELAWARE") Then
            returnState = "DE"
        ElseIf returnState.Equals("PENNSYLVANIA") Then
            returnState = "PA"
        ElseIf returnState.Equals("COLORADO") Then
            returnState = "CO"
        ElseIf returnState.Equals("CALIFORNIA") Then
            returnState = "CA"
        ElseIf returnState.Equals("NEVADA") Then
            returnState = "NV"
        ElseIf returnState.Equals("FLORDIA") Or returnState.Equals("FLORIDA") Then
            returnState = "FL"
        ElseIf returnState.Equals("VIRGINIA") Then
            returnState = "VA"
        ElseIf returnState.Equals("ALASKA") Then
            returnState = "AK"
        ElseIf returnState.Equals("INDIANA") Then
            returnState = "IN"
        ElseIf returnState.Equals("LOUISIANA") Then
            returnState = "LA"
        ElseIf returnState.Equals("MISSOURI") Then
            returnState = "MO"
        ElseIf returnState.Equals("MARYLAND") Then
            returnState = "MD"
        ElseIf returnState.Equals("ARKANSAS") Then
            returnState = "AR"
        ElseIf returnState.Equals("ALBERTA", StringComparison.OrdinalIgnoreCase) Then
            returnState = "AB"
        End If
        ' Periods and commas are stripped after the mapping. For example, "N.Y." becomes "NY" and
        ' fits the 2-character limit.
        returnState = returnState.Replace(".", "")
        returnState = returnState.Replace(",", "")
        ' Unmapped names longer than two characters reach the length check as they stand.
        sReturnState = CheckStringForLengthError(returnState, "ReturnState", 2, logs, logTemplate)
    End Sub

    Public Sub setReturnZip(ByVal ReturnZip As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sReturnZip = CheckStringForLengthError(ReturnZip, "ReturnZip", 10, logs, logTemplate)
    End Sub

    Public Sub setDateReturned(ByVal DateReturned As Nullable(Of Date), ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        If Not IsNothing(DateReturned) Then
            If IsDate(DateReturned) AndAlso DateReturned >= DateValue("1/1/1753") Then
                dtDateReturned = DateReturned
            Else
                logErrorMessages("DateReturned", "Invalid Date", "Invalid Date", "DateReturned is an invalid format or prior to 1/1/1753, document date will not be set", DateReturned, "", logs, logTemplate)
            End If
        End If
    End Sub

    Public Sub setPages(ByVal iPgs As Integer, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        ' A page count of zero is accepted. A negative count is logged and the earlier value is
        ' kept.
        If IsNumeric(iPgs) Then
            If iPgs >= 0 Then
                iPages = iPgs
            Else
                logErrorMessages("Pages", "Invalid Entry", "Invalid Pages", "Pages must be > 0 value will not be set", iPgs.ToString, "", logs, logTemplate)
            End If
        Else
            logErrorMessages("Pages", "Invalid Entry", "Invalid Pages", "Pages must be must be a numeric value, the value will not be set", iPgs.ToString, "", logs, logTemplate)
        End If
    End Sub

    Public Sub setNotes(ByVal Notes As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        ' Blank or whitespace-only notes are ignored, and existing notes stay as they are.
        If Not String.IsNullOrWhiteSpace(Notes) Then
            ' The first note is stored alone. Each later note is appended after a line break, and
            ' the 4096-character limit applies to the combined text. For example, "A" then "B"
            ' gives "A" & NewLine & "B".
            If String.IsNullOrWhiteSpace(sNotes) Then
                Notes = Cleaner.cleanText(Notes, logs, logTemplate)
                sNotes = CheckStringForLengthError(Notes, "Notes", 4096, logs, logTemplate)
            Else
                Notes = Cleaner.cleanText(Notes, logs, logTemplate)
                sNotes = CheckStringForLengthError(sNotes & Environment.NewLine & Notes, "Notes", 4096, logs, logTemplate)
            End If
        End If
    End Sub

    Public Sub setConsideration(ByVal Consideration As Decimal, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        ' Zero is accepted. A negative amount is logged and dConsideration keeps its earlier
        ' value, Nothing if never set.
        If IsNumeric(Consideration) AndAlso Consideration >= 0 Then
            dConsideration = Consideration
        Else
            logErrorMessages("Consideration", "Invalid Entry", "Invalid Consideration", "Consideration must be must be numeric and > 0, the value will not be set", Consideration, "", logs, logTemplate)
        End If
    End Sub

    Public Sub setFilingFee(ByVal Paid As Decimal, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        ' As with Consideration, a zero fee is accepted and a negative fee is logged and skipped.
        If IsNumeric(Paid) AndAlso Paid >= 0 Then
            dPaid = Paid
        Else
            logErrorMessages("FilingFee", "Invalid Entry", "Invalid FilingFee", "FilingFee must be must be numeric and > 0, the value will not be set", Paid, "", logs, logTemplate)
        End If
    End Sub

    Public Sub setUCCDesc(ByVal UCCDesc As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sUCCDesc = CheckStringForLengthError(UCCDesc, "UCCDesc", 40, logs, logTemplate)
    End Sub

    Public Sub setReleasedBy(ByVal ReleasedBy As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sReleasedBy = CheckStringForLengthError(ReleasedBy, "ReleasedBy", 20, logs, logTemplate)
    End Sub

    Public Sub setFileNumber(ByVal FileNumber As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sFileNumber = CheckStringForLengthError(FileNumber, "FileNumber", 20, logs, logTemplate)
    End Sub

    Public Sub setExempt(ByVal Exempt As Boolean, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        bExempt = Exempt
    End Sub

    Public Sub setCharged(ByVal Charged As Boolean, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        bCharged = Charged
    End Sub
    Public Sub setTitleNumber(ByVal titleNumber As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sTitleNumber = CheckStringForLengthError(titleNumber, "TitleNumber", 10, logs, logTemplate)
    End Sub

    Public Sub setCreateDateTime(ByVal CreateDateTime As DateTime, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        ' DateTime.MinValue means no value was supplied. Nothing is logged, and the time captured
        ' at construction stays.
        If Not CreateDateTime.Equals(DateTime.MinValue) Then
            If IsDate(CreateDateTime) AndAlso CreateDateTime >= DateValue("1/1/1753") Then
                dtCreateDateTime = CreateDateTime
            Else
                logErrorMessages("CreateDateTime", "Invalid Date", "Invalid CreateDateTime", "CreateDateTime must be must be a valid date and > 1/1/1753, the value will not be set", CreateDateTime, "", logs, logTemplate)
            End If
        End If
    End Sub

    Public Sub setCreatorID(ByVal CreatorID As Integer)
        iCreatorID = CreatorID
    End Sub

    Public Sub setLastModDateTime(ByVal LastModDateTime As DateTime, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        ' DateTime.MinValue is treated as absent here too. dtLastModDateTime keeps its
        ' construction-time value.
        If Not LastModDateTime.Equals(DateTime.MinValue) Then
            If IsDate(LastModDateTime) AndAlso LastModDateTime >= DateValue("1/1/1753") Then
                dtLastModDateTime = LastModDateTime
            Else
                logErrorMessages("LastModDateTime", "Invalid Date", "Invalid LastModDateTime", "LastModDateTime must be must be a valid date and > 1/1/1753, the value will not be set", LastModDateTime, "", logs, logTemplate)
            End If
        End If
    End Sub

    Public Sub setLastModID(ByVal LastModID As Integer, ByVal value As String, ByVal con As SqlClient.SqlConnection, ByVal d As String, ByRef logs As List(Of ConversionLog))
        iLastModID = LastModID
    End Sub

    Public Sub setValidatedDate(ByVal ValidatedDate As Nullable(Of Date), ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        If Not IsNothing(ValidatedDate) Then
            ' Dates before 1/1/1753 are logged and the validated date stays Nothing.
            If IsDate(ValidatedDate) AndAlso ValidatedDate >= DateValue("1/1/1753") Then
                dtValidatedDate = ValidatedDate
            Else
                logErrorMessages("ValidatedDate", "Invalid Date", "Invalid ValidatedDate", "ValidatedDate must be must be a valid date and > 1/1/1753, the value will not be set", ValidatedDate, "", logs, logTemplate)
            End If
        End If
    End Sub

    Public Sub seteRecorded(ByVal value As Boolean, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        bERecorded = value
    End Sub

    Public Sub setReturnMethod(ByVal method As String, ByVal logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sReturnMethod = method
    End Sub

    Public Sub setSourceMethod(ByVal method As String, ByVal logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sSource = method
    End Sub

    Public Sub setExpirationDate(ByVal ExpirationDate As Nullable(Of Date), ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)

        If Not IsNothing(ExpirationDate) Then
            If IsDate(ExpirationDate) AndAlso ExpirationDate >= DateValue("1/1/1753") Then
                dtExpirationDate = ExpirationDate
            Else
                logErrorMessages("ExpirationDate", "Invalid Date", "Invalid ExpirationDate", "ExpirationDate must be must be a valid date and > 1/1/1753, the value will not be set", ExpirationDate, "", logs, logTemplate)
            End If
        End If
    End Sub

    Public Sub setMortgageAmount(ByVal MortgageAmount As Decimal, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        ' There is no sign check here, so negative mortgage amounts are stored.
        If IsNumeric(MortgageAmount) Then
            dMortgageAmount = MortgageAmount
        Else
            logErrorMessages("MortgageAmount", "Invalid Entry", "Invalid MortgageAmount", "MortgageAmount must be must be numeric, the value will not be set", MortgageAmount, "", logs, logTemplate)
        End If
    End Sub

    Public Sub setInstrumentName(con As SqlClient.SqlConnection, ByVal InstrumentName As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        ' setInstrumentName and setInstrumentCode both write iInst, so whichever runs last wins.
        ' An ID of 0 is still stored after being logged as unknown, and it reaches
        ' ValidateDocInstrument.
        sInstName = InstrumentName
        iInst = GetInstID(con, InstrumentName)
        If iInst = 0 Then
            logErrorMessages("InstName", "Invalid Entry", "Unknown Instrument", "The given instrument name could not be found in the instrument table", InstrumentName, "Unknown (ID: 0)", logs, logTemplate)
        End If
    End Sub

    Public Sub setInstrumentCode(con As SqlClient.SqlConnection, ByVal InstrumentCode As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sInstCode = InstrumentCode
        ' A code that is not found leaves iInst at 0, overwriting any ID found earlier by name.
        iInst = GetInstIDByCode(con, InstrumentCode)
        If iInst = 0 Then
            logErrorMessages("InstCode", "Invalid Entry", "Unknown Instrument", "The given instrument code could not be found in the instrument table", InstrumentCode, "Unknown (ID: 0)", logs, logTemplate)
        End If
    End Sub

    Public Sub setBook(ByVal Book As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sBook = CheckStringForLengthError(Book, "Book", 30, logs, logTemplate)
    End Sub

    Public Sub setPage(ByVal Page As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sPage = CheckStringForLengthError(Page, "Page", 10, logs, logTemplate)
    End Sub

    Public Sub setVolume(ByVal Vol As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sVolCert = CheckStringForLengthError(Vol, "Volume", 10, logs, logTemplate)
    End Sub

    Public Function Validate(ByRef logs As List(Of ConversionLog)) As Document
        ' Only the document number is required. Without it Validate returns Nothing, so callers
        ' must check for that before saving.
        If (Not String.IsNullOrEmpty(sDocNumber) AndAlso Not IsNothing(dtRecordDateTime)) Then
            Return New Document With {
                    .DocNumber = sDocNumber,
                    .DocumentDate = dtDocDate,
                     .RecordDateTime = dtRecordDateTime,
                     .DepartmentID = iDeptID,
                     .CustomerID = iCustID,
                     .ReceivedFrom = sReceivedFrom,
                     .ReturnTo = sReturnTo,
                     .ReturnAdd1 = sReturnAdd1,
                     .ReturnAdd2 = sReturnAdd2,
                     .ReturnCity = sReturnCity,
                     .ReturnState = sReturnState,
                     .ReturnZip = sReturnZip,
                     .DateReturned = dtDateReturned,
                     .Pages = iPages,
                     .Notes = sNotes,
                     .Consideration = dConsideration,
                     .UCCDesc = sUCCDesc,
                     .ReleasedBy = sReleasedBy,
                     .FileNumber = sFileNumber,
                     .TitleNumber = sTitleNumber,
                     .CreateDateTime = dtCreateDateTime,
                     .CreatorID = iCreatorID,
                     .LastModDateTime = dtLastModDateTime,
                     .LastModID = iLastModID,
                     .ValidatedDate = dtValidatedDate,
                     .Paid = dPaid,
                     .ExpirationDate = dtExpirationDate,
                     .MortgageAmount = dMortgageAmount,
                     .eRecorded = bERecorded,
                     .ReturnToSelectionName = sReturnToSelectionName,
                     .Source = sSource,
                     .ReturnMethod = sReturnMethod}
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' documentId is the ID of the document this instrument belongs to. The instrument ID may be 0 when the
    ''' lookup failed, and no check is made here.
    ''' </summary>
    Public Function ValidateDocInstrument(ByVal documentId As Integer) As DocumentInstrument
        Dim di As New DocumentInstrument
        di.DocumentId = documentId
        di.InstrumentId = iInst
        di.Book = sBook
        di.Page = sPage
        di.VolCert = sVolCert
        Return di
    End Function

End Class
