Namespace Domain
    ''' <summary>
    ''' One row of the Customers table.
    ''' </summary>
    Public Class Customer
        ''' <summary>
        ''' StoreCustomer leaves this key out of its INSERT, so a value set here is not stored.
        ''' </summary>
        Public Property CustomerID As Integer
        ''' <summary>
        ''' Goes into the Name column; each Cust-prefixed property is stored in the column without
        ''' the prefix, and Nothing is sent as NULL.
        ''' </summary>
        Public Property CustName As String
        Public Property CustAddress1 As String
        Public Property CustAddress2 As String
        Public Property CustCity As String
        Public Property CustState As String
        Public Property CustZip As String
        Public Property CustPhone As String
        Public Property CustFax As String
        Public Property CustEmail As String
        ''' <summary>
        ''' A Boolean can't be Nothing, so an unset flag is stored as False, never NULL.
        ''' </summary>
        Public Property CustCredit As Boolean
        Public Property CustDebit As Boolean
        Public Property CustPrintReturnLabels As Boolean
        ''' <summary>
        ''' The customer number of the source system.
        ''' </summary>
        Public Property ExternalID As String
        Public Property Contact As String
        Public Property Notes As String
        Public Property EmailReceipts As Boolean
        Public Property SelectionName As String
    End Class
End Namespace
