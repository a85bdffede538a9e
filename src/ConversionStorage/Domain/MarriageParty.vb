Namespace Domain
    ''' <summary>
    ''' One row of the MarriageParties table: the bride or the groom of a license.
    ''' </summary>
    Public Class MarriageParty
        Public Property ID As Integer
        Public Property LicenseID As Integer?
        ''' <summary>
        ''' MarriagePartiesValidator.Type as a number: 0 bride, 1 groom.
        ''' </summary>
        Public Property Type As Integer
        Public Property FirstName As String
        Public Property MiddleName As String
        Public Property LastName As String
        Public Property Suffix As String
        Public Property MaidenName As String
        Public Property SSN As String
        Public Property DOB As Date?
        Public Property Birthplace As String
        Public Property MarriageCount As Integer?
        Public Property DateEnded As Date?
        Public Property EndReason As String
        Public Property Race As String
        Public Property Street As String
        Public Property City As String
        Public Property State As String
        Public Property County As String
        Public Property College As String
        Public Property Education As String
    End Class
End Namespace
