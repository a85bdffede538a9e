Imports ConversionStorage.Domain

''' <summary>
''' Collects one reference from a document to another, then builds the record in Validate.
''' </summary>
Public Class RelatedDocsValidator
    Private iDocID As Integer = 0
    Private sRelatedDocNumber As String = String.Empty
    Private sRelatedBook As String = String.Empty
    Private sRelatedPage As String = String.Empty

    ''' <summary>
    ''' The referring document; required.
    ''' </summary>
    Public Sub setDocID(ByVal DocID As Integer)
        iDocID = DocID
    End Sub

    ''' <summary>
    ''' The referenced document number, at most 20 characters. A blank number is logged as
    ''' Invalid_Entry when required.
    ''' </summary>
    Public Sub setRelatedDocNumber(ByVal RelatedDocNumber As String, ByVal required As Boolean, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        If String.IsNullOrWhiteSpace(RelatedDocNumber) Then
            If required Then logErrorMessages("RelatedDocNumber", "Invalid Entry", "Blank Related Doc Number", "Related document number is blank", RelatedDocNumber, "", logs, logTemplate)
        Else
            sRelatedDocNumber = CheckStringForLengthError(RelatedDocNumber, "RelatedDocNumber", 20, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' The referenced book, at most 30 characters.
    ''' </summary>
    Public Sub setRelatedBook(ByVal RelatedBook As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sRelatedBook = CheckStringForLengthError(RelatedBook, "RelatedBook", 30, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' The referenced page, at most 10 characters.
    ''' </summary>
    Public Sub setRelatedPage(ByVal RelatedPage As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sRelatedPage = CheckStringForLengthError(RelatedPage, "RelatedPage", 10, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' The reference, RelatedDocID 0 until the caller resolves it, or Nothing when no document was
    ''' set.
    ''' </summary>
    Public Function Validate() As RelatedDocument
        If iDocID <= 0 Then Return Nothing
        Return New RelatedDocument With {
            .DocID = iDocID,
            .RelatedDocID = 0,
            .RelatedDocNumber = sRelatedDocNumber,
            .RelatedBook = sRelatedBook,
            .RelatedPage = sRelatedPage}
    End Function
End Class
