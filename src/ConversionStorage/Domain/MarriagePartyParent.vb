Namespace Domain
    ''' <summary>
    ''' One row of the MarriagePartyParents table: the mother or father of a marriage party.
    ''' </summary>
    Public Class MarriagePartyParent
        Public Property ID As Integer
        Public Property PartyID As Integer
        ''' <summary>
        ''' "Mother" or "Father".
        ''' </summary>
        Public Property Type As String
        Public Property Name As String
        Public Property Birthplace As String
    End Class
End Namespace
