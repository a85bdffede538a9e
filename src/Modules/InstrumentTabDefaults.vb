Imports ConversionReview
Imports ConversionReview.ConvRev

Namespace Modules
''' <summary>
''' Boolean fields start False, so a new instance hides every tab until set.
''' </summary>
Public Class InstrumentTabDefaults
    Public ShowMain As Boolean
    Public ShowFees As Boolean
    Public ShowRelating As Boolean
    Public ShowLegals As Boolean
    Public ShowExtendedFields As Boolean
    Public ShowAssessorNumber As Boolean
    Public ShowCollaterals As Boolean
End Class
End Namespace
