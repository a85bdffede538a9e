Namespace Domain
    ''' <summary>
    ''' One row of the Subdivisions table.
    ''' </summary>
    Public Class Subdivision
        Public Property ID As Integer
        Public Property Name As String
        Public Property Code As String
    End Class
End Namespace
