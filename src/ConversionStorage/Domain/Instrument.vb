Namespace Domain
    ''' <summary>
    ''' One row of the Instruments table with the tabs its documents show by default.
    ''' </summary>
    Public Class Instrument
        Public Property ID As Integer
        Public Property Name As String
        Public Property Code As String
        Public Property ShowMainTab As Boolean
        Public Property ShowAssessorTab As Boolean
        Public Property ShowRelatingTab As Boolean
        Public Property ShowLegalsTab As Boolean
        Public Property ShowExtendedTab As Boolean
        Public Property ShowFeeTab As Boolean
        Public Property ShowCollateralTab As Boolean
    End Class
End Namespace
