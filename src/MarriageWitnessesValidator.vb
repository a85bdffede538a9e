Imports System.Data.SqlClient
Imports ConversionStorage.Domain

''' <summary>
''' Collects one witness or officiant of a marriage license through setters that log text too
''' long for its MarriageWitnesses column and cut it, then builds the record in Validate.
''' </summary>
Public Class MarriageWitnessesValidator
    Private iLicenseID As Integer? = Nothing
    Private eWitnessType As Type = Type.Witness
    Private sFullName As String = String.Empty
    Private sStreet As String = String.Empty
    Private sCity As String = String.Empty
    Private sState As String = String.Empty
    Private sZip As String = String.Empty
    Private sTitle As String = String.Empty

    ''' <summary>
    ''' The role of the person on the license; stored as its number in MarriageWitnesses.Type.
    ''' </summary>
    Public Enum Type
        Witness
        Officient
    End Enum

    ''' <summary>
    ''' The MarriageLicenses row the witness belongs to.
    ''' </summary>
    Public Sub setLicenseID(ByVal licenseId As Integer?)
        iLicenseID = licenseId
    End Sub

    ''' <summary>
    ''' Witness or officiant.
    ''' </summary>
    Public Sub setWitnessType(ByVal witnessType As Type)
        eWitnessType = witnessType
    End Sub

    ''' <summary>
    ''' The whole name, up to 100 characters.
    ''' </summary>
    Public Sub setFullName(ByVal FullName As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sFullName = CheckStringForLengthError(FullName, "WitnessName", 100, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Street address, up to 100 characters.
    ''' </summary>
    Public Sub setStreet(ByVal Street As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sStreet = CheckStringForLengthError(Street, "WitnessStreet", 100, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' City, up to 50 characters.
    ''' </summary>
    Public Sub setCity(ByVal City As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sCity = CheckStringForLengthError(City, "WitnessCity", 50, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' The state; a full name found in the States table (ignoring case) becomes its abbreviation.
    ''' Up to 2 characters.
    ''' </summary>
    Public Sub setState(con As SqlConnection, ByVal State As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sState = CheckStringForLengthError(AbbreviateState(con, State), "WitnessState", 2, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Zip code, up to 10 characters.
    ''' </summary>
    Public Sub setZip(ByVal Zip As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sZip = CheckStringForLengthError(Zip, "WitnessZip", 10, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' The officiant's title, up to 50 characters.
    ''' </summary>
    Public Sub setTitle(ByVal Title As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sTitle = CheckStringForLengthError(Title, "WitnessTitle", 50, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' The witness record; Nothing when no name was given.
    ''' </summary>
    Public Function Validate() As MarriageWitness
        If String.IsNullOrWhiteSpace(sFullName) Then Return Nothing
        Return New MarriageWitness With {
            .LicenseID = iLicenseID,
            .Type = CInt(eWitnessType),
            .Name = sFullName,
            .Street = sStreet,
            .City = sCity,
            .State = sState,
            .Zip = sZip,
            .Title = sTitle}
    End Function

End Class
