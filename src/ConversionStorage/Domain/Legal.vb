Namespace Domain
    ''' <summary>
    ''' One row of the Legals table: a legal description of a document.
    ''' </summary>
    Public Class Legal
        Public Property ID As Integer
        Public Property DocID As Integer
        Public Property SubdivisionID As Integer
        ''' <summary>
        ''' The position of this legal among the document's legals, from 1.
        ''' </summary>
        Public Property LegalSort As Integer
        Public Property Block As String
        Public Property Lot As String
        Public Property Twp As String
        Public Property Range As String
        Public Property Section As String
        Public Property Custom1 As String
        ''' <summary>
        ''' The aliquot text, stored in the Legal column.
        ''' </summary>
        Public Property LegalText As String
        Public Property Notes As String
    End Class
End Namespace
