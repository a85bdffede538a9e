Namespace Domain
    ''' <summary>
    ''' One row of the MarriageLicenses table: the license data of a marriage document.
    ''' </summary>
    Public Class MarriageLicense
        Public Property ID As Integer
        Public Property DocID As Integer
        Public Property LicenseNumber As String
        Public Property ApplicationDate As Date?
        Public Property MarriageDate As Date?
        Public Property RecordedDate As Date?
        Public Property CeremonyType As String
        Public Property CeremonyCity As String
        Public Property CeremonyCounty As String
        Public Property PerformedBy As String
        Public Property Book As String
        Public Property Page As String
    End Class
End Namespace
