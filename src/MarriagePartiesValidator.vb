Imports System.Data.SqlClient
Imports ConversionStorage.Domain

''' <summary>
''' Collects one bride or groom of a marriage license through setters that log bad input (text
''' too long for its MarriageParties column is cut, a bad date or count is left unset), then builds
''' the record in Validate.
''' </summary>
Public Class MarriagePartiesValidator
    Private iLicenseID As Integer? = Nothing
    Private ePartyType As Type = Type.Bride
    Private sFirstName As String = String.Empty
    Private sMiddleName As String = String.Empty
    Private sLastName As String = String.Empty
    Private sSuffix As String = String.Empty
    Private sMaidenName As String = String.Empty
    Private sSSN As String = String.Empty
    Private dtDOB As Date? = Nothing
    Private sBirthplace As String = String.Empty
    Private iMarriageCount As Integer? = Nothing
    Private dtDateEnded As Date? = Nothing
    Private sEndReason As String = String.Empty
    Private sRace As String = String.Empty
    Private sStreet As String = String.Empty
    Private sCity As String = String.Empty
    Private sState As String = String.Empty
    Private sCounty As String = String.Empty
    Private sCollege As String = String.Empty
    Private sEducation As String = String.Empty

    ''' <summary>
    ''' The party's role on the license; stored as its number in MarriageParties.Type.
    ''' </summary>
    Public Enum Type
        Bride
        Groom
    End Enum

    ''' <summary>
    ''' The MarriageLicenses row the party belongs to.
    ''' </summary>
    Public Sub setLicenseID(ByVal licenseId As Integer?)
        iLicenseID = licenseId
    End Sub

    ''' <summary>
    ''' Bride or groom.
    ''' </summary>
    Public Sub setPartyType(ByVal partyType As Type)
        ePartyType = partyType
    End Sub

    ''' <summary>
    ''' First name, up to 50 characters.
    ''' </summary>
    Public Sub setFirstName(ByVal FirstName As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sFirstName = CheckStringForLengthError(FirstName, "FirstName", 50, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Middle name, up to 50 characters.
    ''' </summary>
    Public Sub setMiddleName(ByVal MiddleName As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sMiddleName = CheckStringForLengthError(MiddleName, "MiddleName", 50, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Last name, or the whole name where the source has one name column, up to 100 characters.
    ''' </summary>
    Public Sub setLastName(ByVal LastName As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sLastName = CheckStringForLengthError(LastName, "LastName", 100, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Name suffix such as JR, up to 10 characters.
    ''' </summary>
    Public Sub setSuffix(ByVal Suffix As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sSuffix = CheckStringForLengthError(Suffix, "Suffix", 10, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Maiden name, up to 50 characters.
    ''' </summary>
    Public Sub setMaidenName(ByVal MaidenName As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sMaidenName = CheckStringForLengthError(MaidenName, "MaidenName", 50, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Social security number, up to 11 characters.
    ''' </summary>
    Public Sub setSSN(ByVal SSN As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sSSN = CheckStringForLengthError(SSN, "SSN", 11, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Date of birth; a date before 1/1/1753 is logged and left unset.
    ''' </summary>
    Public Sub setDOB(ByVal DOB As Date?, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        dtDOB = CheckDate(DOB, "DOB", logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Place of birth, up to 100 characters.
    ''' </summary>
    Public Sub setBirthplace(ByVal Birthplace As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sBirthplace = CheckStringForLengthError(Birthplace, "Birthplace", 100, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Number of the party's marriages as source text; blank leaves it unset, text that is no whole
    ''' number is logged and left unset.
    ''' </summary>
    Public Sub setMarriageCount(ByVal MarriageCount As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        Dim iCount As Integer
        If String.IsNullOrWhiteSpace(MarriageCount) Then Return
        If Integer.TryParse(MarriageCount.Trim, iCount) Then
            iMarriageCount = iCount
        Else
            logs.Add(ConversionLogWriter.CreateLogEntry(logTemplate, "MarriageCount is not a whole number, the value will not be set", Nothing, MarriageCount, String.Empty, EventType.Invalid_Entry))
        End If
    End Sub

    ''' <summary>
    ''' Date the previous marriage ended; a date before 1/1/1753 is logged and left unset.
    ''' </summary>
    Public Sub setDateEnded(ByVal DateEnded As Date?, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        dtDateEnded = CheckDate(DateEnded, "DateEnded", logs, logTemplate)
    End Sub

    ''' <summary>
    ''' How the previous marriage ended, up to 50 characters.
    ''' </summary>
    Public Sub setEndReason(ByVal EndReason As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sEndReason = CheckStringForLengthError(EndReason, "EndReason", 50, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Race, up to 50 characters.
    ''' </summary>
    Public Sub setRace(ByVal Race As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sRace = CheckStringForLengthError(Race, "Race", 50, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Street address, up to 100 characters.
    ''' </summary>
    Public Sub setStreet(ByVal Street As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sStreet = CheckStringForLengthError(Street, "Street", 100, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' City, up to 50 characters.
    ''' </summary>
    Public Sub setCity(ByVal City As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sCity = CheckStringForLengthError(City, "City", 50, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' The state; a full name found in the States table (ignoring case) becomes its abbreviation.
    ''' Up to 2 characters.
    ''' </summary>
    Public Sub setState(con As SqlConnection, ByVal State As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sState = CheckStringForLengthError(AbbreviateState(con, State), "State", 2, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' County of residence, up to 50 characters.
    ''' </summary>
    Public Sub setCounty(ByVal County As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sCounty = CheckStringForLengthError(County, "County", 50, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Years of college, up to 20 characters.
    ''' </summary>
    Public Sub setCollege(ByVal College As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sCollege = CheckStringForLengthError(College, "College", 20, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Years of education, up to 20 characters.
    ''' </summary>
    Public Sub setEducation(ByVal Education As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sEducation = CheckStringForLengthError(Education, "Education", 20, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' The party record; Nothing when neither a first nor a last name was given.
    ''' </summary>
    Public Function Validate() As MarriageParty
        If String.IsNullOrWhiteSpace(sFirstName) AndAlso String.IsNullOrWhiteSpace(sLastName) Then Return Nothing
        Return New MarriageParty With {
            .LicenseID = iLicenseID,
            .Type = CInt(ePartyType),
            .FirstName = sFirstName,
            .MiddleName = sMiddleName,
            .LastName = sLastName,
            .Suffix = sSuffix,
            .MaidenName = sMaidenName,
            .SSN = sSSN,
            .DOB = dtDOB,
            .Birthplace = sBirthplace,
            .MarriageCount = iMarriageCount,
            .DateEnded = dtDateEnded,
            .EndReason = sEndReason,
            .Race = sRace,
            .Street = sStreet,
            .City = sCity,
            .State = sState,
            .County = sCounty,
            .College = sCollege,
            .Education = sEducation}
    End Function

    Private Function CheckDate(value As Date?, fieldName As String, logs As List(Of ConversionLog), logTemplate As ConversionLog) As Date?
        If value.HasValue AndAlso value.Value < DateValue("1/1/1753") Then
            logs.Add(ConversionLogWriter.CreateLogEntry(logTemplate, fieldName & " is before 1/1/1753, the value will not be set", Nothing, value.Value.ToString, String.Empty, EventType.Invalid_Date))
            Return Nothing
        End If
        Return value
    End Function

End Class
