Namespace Domain
    ''' <summary>
    ''' One row of the MarriageWitnesses table: a witness or the officiant of a license.
    ''' </summary>
    Public Class MarriageWitness
        Public Property ID As Integer
        Public Property LicenseID As Integer?
        ''' <summary>
        ''' MarriageWitnessesValidator.Type as a number: 0 witness, 1 officiant.
        ''' </summary>
        Public Property Type As Integer
        Public Property Name As String
        Public Property Street As String
        Public Property City As String
        Public Property State As String
        Public Property Zip As String
        Public Property Title As String
    End Class
End Namespace
