Namespace Domain
    ''' <summary>
    ''' One row of the RelatedDocs table: a reference from a document to another one, by its ID
    ''' when it was converted, else by number, book and page.
    ''' </summary>
    Public Class RelatedDocument
        Public Property ID As Integer
        Public Property DocID As Integer?
        Public Property RelatedDocID As Integer
        Public Property RelatedDocNumber As String
        Public Property RelatedBook As String
        Public Property RelatedPage As String
    End Class
End Namespace
