Namespace Domain
    ''' <summary>
    ''' One row of the Receipts table.
    ''' </summary>
    Public Class Receipt
        Public Property ReceiptID As Integer
        Public Property ReceiptNumber As String
        Public Property ReceiptDateTime As Date
        Public Property CreateDateTime As Date
        Public Property Amount As Decimal
    End Class
End Namespace
