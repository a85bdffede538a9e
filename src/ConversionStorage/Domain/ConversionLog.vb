Namespace Domain
    ''' <summary>
    ''' One row of the ConversionLog table: a problem found while converting a source record.
    ''' </summary>
    Public Class ConversionLog
        Public Property ID As Integer
        Public Property DocID As Integer
        Public Property DocNumber As String
        Public Property ConversionSection As String
        Public Property OriginalValue As String
        Public Property NewValue As String
        Public Property Exception As String
        Public Property InnerException As String
        Public Property Comment As String
        ''' <summary>
        ''' The EventType name, such as Invalid_Date.
        ''' </summary>
        Public Property Type As String
    End Class
End Namespace
