Imports System.Data.SqlClient
Imports System.Globalization
Imports ConversionStorage.Domain

''' <summary>
''' Helpers shared by the conversion routines and validators: reading source fields, parsing and
''' cleaning values, writing ConversionLog entries and looking up keys in the destination database.
''' </summary>
Partial Public Module GlobalMethods

    ''' <summary>
    ''' The conversion area a log entry belongs to; its name is written into ConversionSection.
    ''' </summary>
    Public Enum ConversionSections
        Instruments
        Subdivisions
        Customers
        Documents
        Legals
        Related
        Parties
        Marriage
    End Enum

    ''' <summary>
    ''' The kind of problem a log entry records; its name is written into the Type column.
    ''' </summary>
    Public Enum EventType
        Exception
        Invalid_HighLot
        Data_Correction
        Invalid_Time
        Invalid_Date
        Invalid_Entry
        Invalid_Length
    End Enum

    ''' <summary>
    ''' A destination connection the log viewer may reuse. Nothing sets it, so it stays Nothing.
    ''' </summary>
    Public SharedConnection As SqlConnection

    ''' <summary>
    ''' Source date layouts tried before the culture's own parsing, e.g. "1/5/2001", "1/5/01",
    ''' "20010105" and "1/5/2001 14:15 PM".
    ''' </summary>
    Private ReadOnly sDateFormats As String() = {"M/d/yyyy", "M/d/yy", "yyyyMMdd", "M/d/yyyy H:mm", "M/d/yyyy H:mm:ss",
        "M/d/yyyy H:mm tt", "M/d/yyyy H:mm:ss tt", "M/d/yy H:mm tt", "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss"}

    ''' <summary>
    ''' The field's value as trimmed text. The field name is matched ignoring case; an empty name,
    ''' a column the reader does not have and DBNull all give String.Empty.
    ''' </summary>
    Public Function GetDataField(reader As Object, field As Object) As String
        Dim sField As String = If(field Is Nothing, String.Empty, field.ToString)
        If String.IsNullOrEmpty(sField) Then Return String.Empty
        For i As Integer = 0 To reader.FieldCount - 1
            If String.Equals(reader.GetName(i), sField, StringComparison.OrdinalIgnoreCase) Then
                Dim oValue As Object = reader.GetValue(i)
                If oValue Is Nothing OrElse IsDBNull(oValue) Then Return String.Empty
                Return oValue.ToString.Trim
            End If
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' The field as a Decimal; 0 when blank, and 0 with an Invalid_Entry entry when unreadable.
    ''' </summary>
    Public Function GetDataFieldAsDecimal(reader As Object, field As String, logs As List(Of ConversionLog), log As ConversionLog) As Decimal
        Dim nValue As Decimal? = ParseDecimal(GetDataField(reader, field), field, logs, log)
        Return If(nValue.HasValue, nValue.Value, 0D)
    End Function

    ''' <summary>
    ''' The field as an Integer; 0 when blank, and 0 with an Invalid_Entry entry when unreadable.
    ''' </summary>
    Public Function GetDataFieldAsInteger(reader As Object, field As String, logs As List(Of ConversionLog), log As ConversionLog) As Integer
        Dim sValue As String = GetDataField(reader, field)
        Dim iValue As Integer = 0
        If String.IsNullOrEmpty(sValue) Then Return 0
        If Integer.TryParse(sValue, NumberStyles.Any, CultureInfo.CurrentCulture, iValue) Then Return iValue
        logs.Add(ConversionLogWriter.CreateLogEntry(log, field & " is not a whole number", Nothing, sValue, "0", EventType.Invalid_Entry))
        Return 0
    End Function

    ''' <summary>
    ''' The field as a date and time; Date.MinValue when blank, and Date.MinValue with an
    ''' Invalid_Date entry when unreadable. A format, when given, must match exactly.
    ''' </summary>
    Public Function GetDataFieldAsDateTime(reader As Object, field As String, logs As List(Of ConversionLog), log As ConversionLog, Optional format As String = "") As Date
        Dim dtValue As Date? = ParseDateTime(GetDataField(reader, field), field, logs, log, format)
        Return If(dtValue.HasValue, dtValue.Value, Date.MinValue)
    End Function

    ''' <summary>
    ''' The field as a date; Nothing when blank, and Nothing with an Invalid_Date entry when
    ''' unreadable.
    ''' </summary>
    Public Function GetDataFieldAsDate(reader As Object, field As String, logs As List(Of ConversionLog), log As ConversionLog) As Date?
        Return ParseDateTime(GetDataField(reader, field), field, logs, log, String.Empty)
    End Function

    ''' <summary>
    ''' Reads a number such as "12", "1,250.50" or "$7". Blank text gives Nothing; unreadable text
    ''' gives Nothing and an Invalid_Entry entry.
    ''' </summary>
    Public Function ParseDecimal(text As String, field As String, logs As List(Of ConversionLog), log As ConversionLog) As Decimal?
        Dim nValue As Decimal = 0D
        If String.IsNullOrWhiteSpace(text) Then Return Nothing
        If Decimal.TryParse(text, NumberStyles.Any, CultureInfo.CurrentCulture, nValue) OrElse
            Decimal.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, nValue) Then Return nValue
        logs.Add(ConversionLogWriter.CreateLogEntry(log, field & " is not a number", Nothing, text, String.Empty, EventType.Invalid_Entry))
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads a date and time. With a format the text must match it exactly; without one the
    ''' source layouts (M/d/yyyy, M/d/yy, yyyyMMdd, with or without a time) and then the culture's
    ''' own parsing are tried. Blank text gives Nothing; unreadable text gives Nothing and an
    ''' Invalid_Date entry.
    ''' </summary>
    Public Function ParseDateTime(text As String, field As String, logs As List(Of ConversionLog), log As ConversionLog, format As String) As Date?
        Dim dtValue As Date
        If String.IsNullOrWhiteSpace(text) Then Return Nothing
        If TryReadDate(text, format, dtValue) Then Return dtValue
        logs.Add(ConversionLogWriter.CreateLogEntry(log, field & " is not a valid date", Nothing, text, String.Empty, EventType.Invalid_Date))
        Return Nothing
    End Function

    Private Function TryReadDate(text As String, format As String, ByRef dtValue As Date) As Boolean
        If Not String.IsNullOrEmpty(format) Then
            Return Date.TryParseExact(text.Trim, format, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, dtValue)
        End If
        Return Date.TryParseExact(text.Trim, sDateFormats, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, dtValue) OrElse
            Date.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, dtValue)
    End Function

    ''' <summary>
    ''' Turns a source date (M/d/yyyy, M/d/yy, yyyyMMdd, with or without a time) into M/d/yyyy
    ''' text, e.g. "20010105" gives "1/5/2001". Blank text and empty dates such as "  /  /" give
    ''' ""; unreadable text gives "" and an Invalid_Date entry naming the label.
    ''' </summary>
    Public Function fixDates(text As String, label As String, log As ConversionLog, logs As List(Of ConversionLog)) As String
        Dim dtValue As Date
        If text Is Nothing OrElse text.Replace("/", "").Replace("-", "").Trim.Trim("0"c) = String.Empty Then Return String.Empty
        If TryReadDate(text, String.Empty, dtValue) Then Return dtValue.ToString("M/d/yyyy", CultureInfo.InvariantCulture)
        logs.Add(ConversionLogWriter.CreateLogEntry(log, label & " is not a valid date", Nothing, text, String.Empty, EventType.Invalid_Date))
        Return String.Empty
    End Function

    ''' <summary>
    ''' Normalises a typed date: "1/5/01", "010501" and "01052001" all give "01/05/2001". Text that
    ''' is no date comes back unchanged.
    ''' </summary>
    Public Function AutoFormatDate(text As String) As String
        Dim dtValue As Date
        Dim aFormats As String() = {"M/d/yy", "M/d/yyyy", "MMddyy", "MMddyyyy", "M-d-yy", "M-d-yyyy"}
        If String.IsNullOrWhiteSpace(text) Then Return text
        If Date.TryParseExact(text.Trim, aFormats, CultureInfo.InvariantCulture, DateTimeStyles.None, dtValue) Then
            Return dtValue.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
        End If
        Return text
    End Function

    ''' <summary>
    ''' Text cleaning for source values.
    ''' </summary>
    Public Class Cleaner
        ''' <summary>
        ''' Drops control and non-printing characters and trims. When more than surrounding blanks
        ''' changed, a Data_Correction entry holds the old and new text. Nothing gives "".
        ''' </summary>
        Public Shared Function cleanText(text As String, logs As List(Of ConversionLog), log As ConversionLog) As String
            If text Is Nothing Then Return String.Empty
            Dim sClean As String = New String(text.Where(Function(c) Not Char.IsControl(c) AndAlso Not IsNonPrinting(c)).ToArray).Trim
            If sClean <> text.Trim Then
                logs.Add(ConversionLogWriter.CreateLogEntry(log, "Control or non-printing characters removed", Nothing, text, sClean, EventType.Data_Correction))
            End If
            Return sClean
        End Function

        Private Shared Function IsNonPrinting(c As Char) As Boolean
            Select Case Char.GetUnicodeCategory(c)
                Case UnicodeCategory.Format, UnicodeCategory.PrivateUse, UnicodeCategory.Surrogate, UnicodeCategory.OtherNotAssigned
                    Return True
            End Select
            Return False
        End Function
    End Class

    ''' <summary>
    ''' The value ("" for Nothing). When longer than maxLength it is logged as Invalid_Length and
    ''' returned cut to maxLength characters.
    ''' </summary>
    Public Function CheckStringForLengthError(value As String, fieldName As String, maxLength As Integer, logs As List(Of ConversionLog), log As ConversionLog) As String
        Dim sValue As String = If(value, String.Empty)
        If sValue.Length <= maxLength Then Return sValue
        Dim sCut As String = sValue.Substring(0, maxLength)
        logs.Add(ConversionLogWriter.CreateLogEntry(log, String.Format("{0} is longer than {1} characters and was cut", fieldName, maxLength), Nothing, sValue, sCut, EventType.Invalid_Length))
        Return sCut
    End Function

    ''' <summary>
    ''' Adds one entry built from the template: shortText as the exception text, "field: message"
    ''' as the comment, and type with blanks as underscores ("Invalid Date" gives Invalid_Date).
    ''' </summary>
    Public Sub logErrorMessages(fieldName As String, type As String, shortText As String, message As String, originalValue As Object, newValue As Object, logs As List(Of ConversionLog), log As ConversionLog)
        Dim entry As ConversionLog = ConversionLogWriter.CreateLogEntry(log, fieldName & ": " & message, Nothing,
            If(originalValue Is Nothing, String.Empty, originalValue.ToString), If(newValue Is Nothing, String.Empty, newValue.ToString), EventType.Invalid_Entry)
        entry.Exception = shortText
        entry.Type = If(type, String.Empty).Replace(" ", "_")
        logs.Add(entry)
    End Sub

    ''' <summary>
    ''' Stores one ConversionLog row at once.
    ''' </summary>
    Public Sub WriteConversionLog(docID As Integer, docNumber As String, originalValue As String, newValue As String, exception As String, innerException As String, comment As String, section As String, type As String)
        Dim entry As New ConversionLog With {
            .DocID = docID,
            .DocNumber = If(docNumber, String.Empty),
            .OriginalValue = If(originalValue, String.Empty),
            .NewValue = If(newValue, String.Empty),
            .Exception = If(exception, String.Empty),
            .InnerException = If(innerException, String.Empty),
            .Comment = If(comment, String.Empty),
            .ConversionSection = section,
            .Type = type}
        ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(New List(Of ConversionLog) From {entry})
    End Sub

    ''' <summary>
    ''' Doubles single quotes for text put into SQL; Nothing gives "".
    ''' </summary>
    Public Function SqlSafe(text As String) As String
        Return If(text, String.Empty).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Runs a query with name/value parameter pairs and gives its first value as an Integer, 0 when
    ''' there is no row or the value is NULL.
    ''' </summary>
    Private Function GetScalarInteger(con As SqlConnection, sSql As String, ParamArray aParams As Object()) As Integer
        Using cmd As SqlCommand = ConversionStorage.DataController.NewCommand(con, sSql, aParams)
            Dim oResult As Object = cmd.ExecuteScalar()
            If oResult Is Nothing OrElse IsDBNull(oResult) Then Return 0
            Return Convert.ToInt32(oResult)
        End Using
    End Function

    ''' <summary>
    ''' The DocID of the document with this number (in this department when deptID is not 0); 0
    ''' when there is none.
    ''' </summary>
    Public Function GetDocID(con As SqlConnection, docNumber As String, Optional deptID As Integer = 0) As Integer
        If String.IsNullOrEmpty(docNumber) Then Return 0
        If deptID = 0 Then
            Return GetScalarInteger(con, "SELECT TOP 1 DocID FROM Documents WHERE DocNumber = @DocNumber ORDER BY DocID", "@DocNumber", docNumber)
        End If
        Return GetScalarInteger(con, "SELECT TOP 1 DocID FROM Documents WHERE DocNumber = @DocNumber AND DepartmentID = @DeptID ORDER BY DocID",
            "@DocNumber", docNumber, "@DeptID", deptID)
    End Function

    ''' <summary>
    ''' The DocID that ConversionKey holds for this source key; 0 when there is none.
    ''' </summary>
    Public Function GetKeyId(con As SqlConnection, docNumber As String) As Integer
        If String.IsNullOrEmpty(docNumber) Then Return 0
        Return GetScalarInteger(con, "SELECT TOP 1 DocID FROM ConversionKey WHERE DocumentID = @DocumentID ORDER BY DocID", "@DocumentID", docNumber)
    End Function

    ''' <summary>
    ''' The table's current identity value, i.e. the ID of the row inserted last.
    ''' </summary>
    Public Function GetNewRecordID(con As SqlConnection, table As String) As Integer
        Return GetScalarInteger(con, "SELECT IDENT_CURRENT('" & table & "')")
    End Function

    ''' <summary>
    ''' The highest LegalSort of the document's legals; 0 when it has none.
    ''' </summary>
    Public Function getLegalSort(con As SqlConnection, docID As Integer) As Integer
        Return GetScalarInteger(con, "SELECT MAX(LegalSort) FROM Legals WHERE DocID = @DocID", "@DocID", docID)
    End Function

    ''' <summary>
    ''' The SubdivisionID with this code; 0 when there is none.
    ''' </summary>
    Public Function GetSubIDByCode(con As SqlConnection, code As String) As Integer
        Return GetScalarInteger(con, "SELECT TOP 1 SubdivisionID FROM Subdivisions WHERE Code = @Code ORDER BY SubdivisionID", "@Code", If(code, String.Empty))
    End Function

    ''' <summary>
    ''' The InstrumentID with this name; 0 when there is none.
    ''' </summary>
    Public Function GetInstID(con As SqlConnection, name As String) As Integer
        Return GetScalarInteger(con, "SELECT TOP 1 InstrumentID FROM Instruments WHERE Name = @Name ORDER BY InstrumentID", "@Name", If(name, String.Empty))
    End Function

    ''' <summary>
    ''' The InstrumentID with this code; 0 when there is none.
    ''' </summary>
    Public Function GetInstIDByCode(con As SqlConnection, code As String) As Integer
        Return GetScalarInteger(con, "SELECT TOP 1 InstrumentID FROM Instruments WHERE Code = @Code ORDER BY InstrumentID", "@Code", If(code, String.Empty))
    End Function

    ''' <summary>
    ''' The CustomerID whose ExternalID (the source customer number) is this code; 0 when there is
    ''' none.
    ''' </summary>
    Public Function GetCustomerIDByCode(con As SqlConnection, code As String) As Integer
        Return GetScalarInteger(con, "SELECT TOP 1 CustomerID FROM Customers WHERE ExternalID = @ExternalID ORDER BY CustomerID", "@ExternalID", If(code, String.Empty))
    End Function

    ''' <summary>
    ''' The DocInstrumentID of the document's instrument row; 0 when there is none.
    ''' </summary>
    Public Function GetDocInstrumentID(con As SqlConnection, docID As Integer) As Integer
        Return GetScalarInteger(con, "SELECT TOP 1 DocInstrumentID FROM DocInstruments WHERE DocumentID = @DocID ORDER BY DocInstrumentID", "@DocID", docID)
    End Function

    ''' <summary>
    ''' The number of receipts stored.
    ''' </summary>
    Public Function GetReceiptCount(con As SqlConnection) As Integer
        Return GetScalarInteger(con, "SELECT COUNT(*) FROM Receipts")
    End Function

    ''' <summary>
    ''' The number of page images already stored for the document.
    ''' </summary>
    Public Function GetDocPages(con As SqlConnection, docID As Integer) As Integer
        Return GetScalarInteger(con, "SELECT COUNT(*) FROM Images WHERE DocID = @DocID", "@DocID", docID)
    End Function

    ''' <summary>
    ''' Every state as (full name, abbreviation), e.g. ("MONTANA", "MT").
    ''' </summary>
    Public Function GetStateMap(con As SqlConnection) As List(Of Tuple(Of String, String))
        Dim stateMap As New List(Of Tuple(Of String, String))
        Using cmd As New SqlCommand("SELECT Name, Abbreviation FROM States", con)
            Using reader As SqlDataReader = cmd.ExecuteReader()
                While reader.Read()
                    stateMap.Add(New Tuple(Of String, String)(reader("Name").ToString, reader("Abbreviation").ToString))
                End While
            End Using
        End Using
        Return stateMap
    End Function

    ''' <summary>
    ''' The abbreviation of a full state name (e.g. "MONTANA" gives "MT", ignoring case) as the
    ''' destination's States hold it; other text comes back trimmed as it is.
    ''' </summary>
    Public Function AbbreviateState(con As SqlConnection, state As String) As String
        Dim sState As String = If(state, String.Empty).Trim
        If sState.Length <= 2 Then Return sState
        Dim match As Tuple(Of String, String) = GetStateMap(con).FirstOrDefault(Function(st) st.Item1.Equals(sState, StringComparison.OrdinalIgnoreCase))
        Return If(match Is Nothing, sState, match.Item2)
    End Function

    ''' <summary>
    ''' Copies each value the new document has onto the existing one and returns it. DocID,
    ''' ReceiptID, CreateDateTime and CreatorID stay the existing record's; see CopyFilledValues.
    ''' </summary>
    Public Function UpdateExistingDocFields(existing As Document, doc As Document) As Document
        Return CopyFilledValues(existing, doc, "DocID", "ReceiptID", "CreateDateTime", "CreatorID")
    End Function

    ''' <summary>
    ''' Copies each value the new instrument row has onto the existing one and returns it; ID and
    ''' DocumentId stay the existing record's.
    ''' </summary>
    Public Function UpdateExistingDocInstrumentFields(existing As DocumentInstrument, docInst As DocumentInstrument) As DocumentInstrument
        Return CopyFilledValues(existing, docInst, "ID", "DocumentId")
    End Function

    ''' <summary>
    ''' Copies each value the new witness has onto the existing one and returns it; ID, LicenseID
    ''' and Type stay the existing record's.
    ''' </summary>
    Public Function UpdateExistingMarriageWitnessFields(existing As MarriageWitness, witness As MarriageWitness) As MarriageWitness
        Return CopyFilledValues(existing, witness, "ID", "LicenseID", "Type")
    End Function

    ''' <summary>
    ''' Sets every property of existing, except the named keys, that the record holds a value for:
    ''' strings that are not empty, numbers that are not 0, dates that are not Date.MinValue,
    ''' nullable values that are set, and Booleans as they are. Without an existing record the new
    ''' record is returned.
    ''' </summary>
    Private Function CopyFilledValues(Of T As Class)(existing As T, record As T, ParamArray aKeys As String()) As T
        If existing Is Nothing Then Return record
        If record Is Nothing Then Return existing
        For Each prop In GetType(T).GetProperties()
            If aKeys.Contains(prop.Name) OrElse Not prop.CanWrite Then Continue For
            Dim oValue As Object = prop.GetValue(record, Nothing)
            If oValue Is Nothing Then Continue For
            If TypeOf oValue Is String AndAlso CStr(oValue) = String.Empty Then Continue For
            If TypeOf oValue Is Date AndAlso CDate(oValue) = Date.MinValue Then Continue For
            If (TypeOf oValue Is Integer OrElse TypeOf oValue Is Decimal) AndAlso Convert.ToDecimal(oValue) = 0D Then Continue For
            prop.SetValue(existing, oValue, Nothing)
        Next
        Return existing
    End Function

End Module
