Namespace Domain
    ''' <summary>
    ''' One row of the ConversionKey table: links a converted document to its source key.
    ''' </summary>
    Public Class ConversionKey
        Public Property DocID As Integer
        ''' <summary>
        ''' The key of the document in the source system.
        ''' </summary>
        Public Property DocumentID As String
        Public Property Department As String
        Public Property AttachmentID As String
    End Class
End Namespace
