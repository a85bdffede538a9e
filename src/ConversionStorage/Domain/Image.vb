Namespace Domain
    ''' <summary>
    ''' One row of the Images table: one page image of a document.
    ''' </summary>
    Public Class Image
        Public Property ID As Integer
        Public Property DocID As Integer
        Public Property PageNumber As Integer
        Public Property FileName As String
        Public Property RelativePath As String
    End Class
End Namespace
