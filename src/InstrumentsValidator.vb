Imports ConversionStorage.Domain

''' <summary>
''' Collects one instrument's name and code, then builds the record in Validate. The tab flags are
''' set by the caller and copied onto the record.
''' </summary>
Public Class InstrumentsValidator
    Public bShowMainTab As Boolean = False
    Public bShowAssessorTab As Boolean = False
    Public bShowRelatingTab As Boolean = False
    Public bShowLegalsTab As Boolean = False
    Public bShowExtendedTab As Boolean = False
    Public bShowFeeTab As Boolean = False
    Public bShowCollateralTab As Boolean = False

    Private sName As String = String.Empty
    Private sCode As String = String.Empty
    Private logTemplate As New ConversionLog With {.DocNumber = String.Empty, .ConversionSection = GlobalMethods.ConversionSections.Instruments.ToString}

    ''' <summary>
    ''' The name, at most 50 characters. A blank name is logged and leaves the instrument without
    ''' one, so Validate gives Nothing.
    ''' </summary>
    Public Sub setInstrumentName(ByVal InstrumentName As String, ByRef logs As List(Of ConversionLog))
        If String.IsNullOrWhiteSpace(InstrumentName) Then
            logErrorMessages("InstrumentName", "Invalid Entry", "Blank Name", "Instrument name is blank, the instrument will not be stored", InstrumentName, "", logs, logTemplate)
        Else
            sName = CheckStringForLengthError(InstrumentName, "InstrumentName", 50, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' The code, at most 30 characters; InstrumentName names the instrument in log entries. A
    ''' blank code is logged and not set.
    ''' </summary>
    Public Sub setCode(ByVal Code As String, ByVal InstrumentName As String, ByRef logs As List(Of ConversionLog))
        If String.IsNullOrWhiteSpace(Code) Then
            logErrorMessages("Code", "Invalid Entry", "Blank Code", "Instrument " & InstrumentName & " has no code", Code, "", logs, logTemplate)
        Else
            sCode = CheckStringForLengthError(Code, "Code of instrument " & InstrumentName, 30, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' The instrument with the tab flags, or Nothing when it has no name.
    ''' </summary>
    Public Function Validate() As Instrument
        If String.IsNullOrEmpty(sName) Then Return Nothing
        Return New Instrument With {
            .Name = sName,
            .Code = sCode,
            .ShowMainTab = bShowMainTab,
            .ShowAssessorTab = bShowAssessorTab,
            .ShowRelatingTab = bShowRelatingTab,
            .ShowLegalsTab = bShowLegalsTab,
            .ShowExtendedTab = bShowExtendedTab,
            .ShowFeeTab = bShowFeeTab,
            .ShowCollateralTab = bShowCollateralTab}
    End Function
End Class
