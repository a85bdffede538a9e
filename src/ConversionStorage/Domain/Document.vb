Namespace Domain
    ''' <summary>
    ''' One row of the Documents table.
    ''' </summary>
    Public Class Document
        ''' <summary>
        ''' Not in the column list: UpdateDocument uses it only to find the row, and GetDocument
        ''' fills it from the DocID column of the same name.
        ''' </summary>
        Public Property DocID As Integer
        ''' <summary>
        ''' Every property from here down must keep the name of its column in COLUMNS, because
        ''' Values looks each one up by reflection, and a renamed property makes that lookup fail.
        ''' </summary>
        Public Property DocNumber As String
        Public Property DepartmentID As Integer
        Public Property CustomerID As Integer
        Public Property ReceiptID As Integer
        ''' <summary>
        ''' A NULL in this column stays Nothing when read, and Nothing is written back as NULL.
        ''' </summary>
        Public Property DocumentDate As Date?
        ''' <summary>
        ''' ReadRow skips NULL fields, so a NULL here reads as the default Date.
        ''' </summary>
        Public Property RecordDateTime As Date
        Public Property ReceivedFrom As String
        Public Property ReturnTo As String
        Public Property ReturnAdd1 As String
        Public Property ReturnAdd2 As String
        Public Property ReturnCity As String
        Public Property ReturnState As String
        Public Property ReturnZip As String
        Public Property DateReturned As Date?
        Public Property Pages As Integer
        Public Property Notes As String
        Public Property Consideration As Decimal?
        Public Property UCCDesc As String
        Public Property ReleasedBy As String
        Public Property FileNumber As String
        Public Property TitleNumber As String
        Public Property CreateDateTime As Date
        Public Property CreatorID As Integer
        Public Property LastModDateTime As Date
        Public Property LastModID As Integer
        Public Property ValidatedDate As Date?
        Public Property Paid As Decimal?
        Public Property ExpirationDate As Date?
        Public Property MortgageAmount As Decimal?
        Public Property eRecorded As Boolean
        Public Property ReturnToSelectionName As String
        ''' <summary>
        ''' How the document came in: PAPER or ELECTRONIC.
        ''' </summary>
        Public Property Source As String
        Public Property ReturnMethod As String
    End Class
End Namespace
