Imports System.Data.SqlClient
Imports ConversionStorage.Domain

''' <summary>
''' Stores and reads the destination records. CreateConnectionString points every store at the
''' destination database; each call opens and closes its own connection.
''' </summary>
Partial Public Class DataController

    ''' <summary>
    ''' The connection string that CreateConnectionString built.
    ''' </summary>
    Public Shared Property ConnectionString As String = String.Empty

    ''' <summary>
    ''' Builds the Windows-authentication connection string for the destination server and database.
    ''' </summary>
    Public Shared Sub CreateConnectionString(server As String, database As String)
        ConnectionString = Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", database), "[server]", server)
    End Sub

    ''' <summary>
    ''' Opens a new connection to the destination database.
    ''' </summary>
    Public Shared Function OpenConnection() As SqlConnection
        Dim con As New SqlConnection(ConnectionString)
        con.Open()
        Return con
    End Function

    ''' <summary>
    ''' Runs one statement with its parameters, given as name and value pairs; Nothing is stored
    ''' as NULL. Returns the number of rows changed.
    ''' </summary>
    Public Shared Function Execute(sql As String, ParamArray values() As Object) As Integer
        Using con As SqlConnection = OpenConnection()
            Return ExecuteOn(con, sql, values)
        End Using
    End Function

    ''' <summary>
    ''' Runs one statement with its parameters on the given open connection. Returns the number of
    ''' rows changed.
    ''' </summary>
    Public Shared Function ExecuteOn(con As SqlConnection, sql As String, ParamArray values() As Object) As Integer
        Using cmd As SqlCommand = NewCommand(con, sql, values)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Reads the rows of one query with its parameters into a table.
    ''' </summary>
    Public Shared Function Query(sql As String, ParamArray values() As Object) As DataTable
        Dim dtResult As New DataTable
        Using con As SqlConnection = OpenConnection(), cmd As SqlCommand = NewCommand(con, sql, values)
            Using reader As SqlDataReader = cmd.ExecuteReader()
                dtResult.Load(reader)
            End Using
        End Using
        Return dtResult
    End Function

    ''' <summary>
    ''' A command on con with its parameters given as name and value pairs; Nothing is sent as NULL.
    ''' </summary>
    Public Shared Function NewCommand(con As SqlConnection, sql As String, ParamArray values() As Object) As SqlCommand
        Dim cmd As New SqlCommand(sql, con)
        For i As Integer = 0 To values.Length - 2 Step 2
            cmd.Parameters.AddWithValue(CStr(values(i)), If(values(i + 1), DBNull.Value))
        Next
        Return cmd
    End Function

    Private Shared Function Field(row As DataRow, name As String) As Object
        Return If(IsDBNull(row(name)), Nothing, row(name))
    End Function

    ''' <summary>
    ''' The first row of the table matching the condition (ordered by its key) as a T: each column
    ''' goes into the property of the same name, the key also into ID where T has one. Nothing when
    ''' there is none.
    ''' </summary>
    Private Shared Function ReadRow(Of T As {Class, New})(table As String, key As String, condition As String, ParamArray values() As Object) As T
        Dim dtRows As DataTable = Query(String.Format("SELECT TOP 1 * FROM {0} WHERE {1} ORDER BY [{2}]", table, condition, key), values)
        If dtRows.Rows.Count = 0 Then Return Nothing
        Dim item As New T
        Dim idProp As Reflection.PropertyInfo = GetType(T).GetProperty("ID")
        If idProp IsNot Nothing Then idProp.SetValue(item, CInt(dtRows.Rows(0)(key)))
        For Each column As DataColumn In dtRows.Columns
            Dim prop As Reflection.PropertyInfo = GetType(T).GetProperty(column.ColumnName)
            Dim value As Object = Field(dtRows.Rows(0), column.ColumnName)
            If prop IsNot Nothing AndAlso prop.Name <> "ID" AndAlso value IsNot Nothing Then
                prop.SetValue(item, CTypeDynamic(value, If(Nullable.GetUnderlyingType(prop.PropertyType), prop.PropertyType)))
            End If
        Next
        Return item
    End Function

    ''' <summary>
    ''' Instruments table.
    ''' </summary>
    Public Class Instruments
        ''' <summary>
        ''' Inserts one instrument; Nothing (a record that failed validation) stores nothing.
        ''' </summary>
        Public Shared Sub StoreInstrument(instrument As Instrument)
            If instrument Is Nothing Then Return
            Execute("INSERT INTO Instruments (Name, Code, ShowMainTab, ShowAssessorTab, ShowRelatingTab, ShowLegalsTab, ShowExtendedTab, ShowFeeTab, ShowCollateralTab) VALUES (@Name, @Code, @Main, @Assessor, @Relating, @Legals, @Extended, @Fee, @Collateral)",
                    "@Name", instrument.Name, "@Code", instrument.Code, "@Main", instrument.ShowMainTab, "@Assessor", instrument.ShowAssessorTab,
                    "@Relating", instrument.ShowRelatingTab, "@Legals", instrument.ShowLegalsTab, "@Extended", instrument.ShowExtendedTab,
                    "@Fee", instrument.ShowFeeTab, "@Collateral", instrument.ShowCollateralTab)
        End Sub
    End Class

    ''' <summary>
    ''' Subdivisions table.
    ''' </summary>
    Public Class Subdivisions
        ''' <summary>
        ''' Inserts one subdivision; Nothing stores nothing.
        ''' </summary>
        Public Shared Sub StoreSubdivision(subdivision As Subdivision)
            If subdivision Is Nothing Then Return
            Execute("INSERT INTO Subdivisions (Name, Code) VALUES (@Name, @Code)", "@Name", subdivision.Name, "@Code", subdivision.Code)
        End Sub
    End Class

    ''' <summary>
    ''' Customers table.
    ''' </summary>
    Public Class Customers
        ''' <summary>
        ''' Inserts one customer; Nothing stores nothing.
        ''' </summary>
        Public Shared Sub StoreCustomer(customer As Customer)
            If customer Is Nothing Then Return
            Execute("INSERT INTO Customers (Name, Address1, Address2, City, State, Zip, Phone, Fax, Email, Credit, Debit, PrintReturnLabels, ExternalID, Contact, Notes, EmailReceipts, SelectionName) " &
                    "VALUES (@Name, @Address1, @Address2, @City, @State, @Zip, @Phone, @Fax, @Email, @Credit, @Debit, @PrintReturnLabels, @ExternalID, @Contact, @Notes, @EmailReceipts, @SelectionName)",
                    "@Name", customer.CustName, "@Address1", customer.CustAddress1, "@Address2", customer.CustAddress2, "@City", customer.CustCity,
                    "@State", customer.CustState, "@Zip", customer.CustZip, "@Phone", customer.CustPhone, "@Fax", customer.CustFax, "@Email", customer.CustEmail,
                    "@Credit", customer.CustCredit, "@Debit", customer.CustDebit, "@PrintReturnLabels", customer.CustPrintReturnLabels,
                    "@ExternalID", customer.ExternalID, "@Contact", customer.Contact, "@Notes", customer.Notes, "@EmailReceipts", customer.EmailReceipts,
                    "@SelectionName", customer.SelectionName)
        End Sub
    End Class

    ''' <summary>
    ''' Receipts table.
    ''' </summary>
    Public Class receipt
        ''' <summary>
        ''' Inserts one receipt.
        ''' </summary>
        Public Shared Sub StoreReceipt(newReceipt As Domain.Receipt)
            Execute("INSERT INTO Receipts (ReceiptNumber, ReceiptDateTime, CreateDateTime, Amount) VALUES (@ReceiptNumber, @ReceiptDateTime, @CreateDateTime, @Amount)",
                    "@ReceiptNumber", newReceipt.ReceiptNumber, "@ReceiptDateTime", newReceipt.ReceiptDateTime, "@CreateDateTime", newReceipt.CreateDateTime, "@Amount", newReceipt.Amount)
        End Sub
    End Class

    ''' <summary>
    ''' ConversionKey table.
    ''' </summary>
    Public Class ConversionKeyProvider
        ''' <summary>
        ''' Inserts one conversion key.
        ''' </summary>
        Public Shared Sub StoreConversionKey(key As ConversionKey)
            Execute("INSERT INTO ConversionKey (DocID, DocumentID, Department, AttachmentID) VALUES (@DocID, @DocumentID, @Department, @AttachmentID)",
                    "@DocID", key.DocID, "@DocumentID", key.DocumentID, "@Department", key.Department, "@AttachmentID", key.AttachmentID)
        End Sub
    End Class

    ''' <summary>
    ''' ConversionLog table.
    ''' </summary>
    Public Class ConversionLogProvider
        ''' <summary>
        ''' Inserts every entry of the list.
        ''' </summary>
        Public Shared Sub StoreConversionLogs(logs As List(Of ConversionLog))
            For Each entry As ConversionLog In logs
                Execute("INSERT INTO ConversionLog (DocID, DocNumber, ConversionSection, OriginalValue, NewValue, Exception, InnerException, Comment, Type, LogDateTime) " &
                        "VALUES (@DocID, @DocNumber, @ConversionSection, @OriginalValue, @NewValue, @Exception, @InnerException, @Comment, @Type, @LogDateTime)",
                        "@DocID", entry.DocID, "@DocNumber", entry.DocNumber, "@ConversionSection", entry.ConversionSection, "@OriginalValue", entry.OriginalValue,
                        "@NewValue", entry.NewValue, "@Exception", entry.Exception, "@InnerException", entry.InnerException, "@Comment", entry.Comment,
                        "@Type", entry.Type, "@LogDateTime", Now)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Legals table.
    ''' </summary>
    Public Class legals
        ''' <summary>
        ''' Inserts one legal.
        ''' </summary>
        Public Shared Sub StoreLegal(legal As Legal)
            Execute("INSERT INTO Legals (DocID, SubdivisionID, LegalSort, Block, Lot, Twp, Range, Section, Custom1, Legal, Notes) VALUES (@DocID, @SubdivisionID, @LegalSort, @Block, @Lot, @Twp, @Range, @Section, @Custom1, @Legal, @Notes)",
                    "@DocID", legal.DocID, "@SubdivisionID", legal.SubdivisionID, "@LegalSort", legal.LegalSort, "@Block", legal.Block, "@Lot", legal.Lot,
                    "@Twp", legal.Twp, "@Range", legal.Range, "@Section", legal.Section, "@Custom1", legal.Custom1, "@Legal", legal.LegalText, "@Notes", legal.Notes)
        End Sub
    End Class

    ''' <summary>
    ''' Documents table.
    ''' </summary>
    Public Class Documents
        Private Const COLUMNS As String = "DocNumber, DepartmentID, CustomerID, ReceiptID, DocumentDate, RecordDateTime, ReceivedFrom, ReturnTo, ReturnAdd1, ReturnAdd2, ReturnCity, ReturnState, ReturnZip, DateReturned, Pages, Notes, Consideration, UCCDesc, ReleasedBy, FileNumber, TitleNumber, CreateDateTime, CreatorID, LastModDateTime, LastModID, ValidatedDate, Paid, ExpirationDate, MortgageAmount, eRecorded, ReturnToSelectionName, Source, ReturnMethod"

        ''' <summary>
        ''' The column names of a Documents row, in the order Values gives them.
        ''' </summary>
        Public Shared ReadOnly Property Names As String()
            Get
                Return COLUMNS.Split(","c).Select(Function(s) s.Trim).ToArray
            End Get
        End Property

        ''' <summary>
        ''' Each column name as a parameter name followed by the document's value for it.
        ''' </summary>
        Public Shared Function Values(doc As Document) As Object()
            Dim lstValues As New List(Of Object)
            For Each sName As String In Names
                lstValues.Add("@" & sName)
                lstValues.Add(GetType(Document).GetProperty(sName).GetValue(doc))
            Next
            Return lstValues.ToArray
        End Function

        ''' <summary>
        ''' The document with this number in this department, Nothing when there is none.
        ''' </summary>
        Public Shared Function GetDocument(docNumber As String, deptID As Integer) As Document
            Return ReadRow(Of Document)("Documents", "DocID", "DocNumber = @DocNumber AND DepartmentID = @DepartmentID", "@DocNumber", docNumber, "@DepartmentID", deptID)
        End Function

        ''' <summary>
        ''' Writes every field of the document to its row.
        ''' </summary>
        Public Shared Sub UpdateDocument(doc As Document)
            Dim sSet As String = String.Join(", ", Names.Select(Function(s) s & " = @" & s))
            Dim lstValues As New List(Of Object)(Values(doc))
            lstValues.AddRange({"@DocID", doc.DocID})
            Execute("UPDATE Documents SET " & sSet & " WHERE DocID = @DocID", lstValues.ToArray)
        End Sub
    End Class

    ''' <summary>
    ''' DocInstruments table.
    ''' </summary>
    Public Class DocumentInstruments
        ''' <summary>
        ''' The DocInstruments row with this ID, Nothing when there is none.
        ''' </summary>
        Public Shared Function GetDocInstrument(id As Integer) As DocumentInstrument
            Dim dtRows As DataTable = Query("SELECT * FROM DocInstruments WHERE DocInstrumentID = @ID", "@ID", id)
            If dtRows.Rows.Count = 0 Then Return Nothing
            Dim row As DataRow = dtRows.Rows(0)
            Return New DocumentInstrument With {.ID = CInt(row("DocInstrumentID")), .DocumentId = CInt(row("DocumentID")), .InstrumentId = CInt(row("InstrumentID")),
                .Book = CStr(If(Field(row, "Book"), String.Empty)), .Page = CStr(If(Field(row, "Page"), String.Empty)), .VolCert = CStr(If(Field(row, "VolCert"), String.Empty))}
        End Function

        ''' <summary>
        ''' Writes the instrument, book, page and volume of the row.
        ''' </summary>
        Public Shared Sub UpdateDocumentInstrument(docInst As DocumentInstrument)
            Execute("UPDATE DocInstruments SET DocumentID = @DocumentID, InstrumentID = @InstrumentID, Book = @Book, Page = @Page, VolCert = @VolCert WHERE DocInstrumentID = @ID",
                    "@DocumentID", docInst.DocumentId, "@InstrumentID", docInst.InstrumentId, "@Book", docInst.Book, "@Page", docInst.Page, "@VolCert", docInst.VolCert, "@ID", docInst.ID)
        End Sub

        ''' <summary>
        ''' Inserts one document instrument.
        ''' </summary>
        Public Shared Sub StoreDocumentInstrument(docInst As DocumentInstrument)
            Execute("INSERT INTO DocInstruments (DocumentID, InstrumentID, Book, Page, VolCert) VALUES (@DocumentID, @InstrumentID, @Book, @Page, @VolCert)",
                    "@DocumentID", docInst.DocumentId, "@InstrumentID", docInst.InstrumentId, "@Book", docInst.Book, "@Page", docInst.Page, "@VolCert", docInst.VolCert)
        End Sub
    End Class

    ''' <summary>
    ''' RelatedDocs table.
    ''' </summary>
    Public Class relatedDocs
        ''' <summary>
        ''' The stored link with exactly these values, Nothing when there is none.
        ''' </summary>
        Public Shared Function GetRelatedDoc(docID As Integer, relDocID As Integer, relDocNumber As String, book As String, page As String) As RelatedDocument
            Dim dtRows As DataTable = Query("SELECT * FROM RelatedDocs WHERE DocID = @DocID AND RelatedDocID = @RelatedDocID AND ISNULL(RelatedDocNumber, '') = @RelatedDocNumber AND ISNULL(RelatedBook, '') = @RelatedBook AND ISNULL(RelatedPage, '') = @RelatedPage",
                                            "@DocID", docID, "@RelatedDocID", relDocID, "@RelatedDocNumber", If(relDocNumber, String.Empty), "@RelatedBook", If(book, String.Empty), "@RelatedPage", If(page, String.Empty))
            If dtRows.Rows.Count = 0 Then Return Nothing
            Dim row As DataRow = dtRows.Rows(0)
            Return New RelatedDocument With {.ID = CInt(row("RelatedDocsID")), .DocID = CInt(row("DocID")), .RelatedDocID = CInt(row("RelatedDocID")),
                .RelatedDocNumber = CStr(If(Field(row, "RelatedDocNumber"), String.Empty)), .RelatedBook = CStr(If(Field(row, "RelatedBook"), String.Empty)), .RelatedPage = CStr(If(Field(row, "RelatedPage"), String.Empty))}
        End Function

        ''' <summary>
        ''' Inserts one link.
        ''' </summary>
        Public Shared Sub StoreRelatedDoc(doc As RelatedDocument)
            Execute("INSERT INTO RelatedDocs (DocID, RelatedDocID, RelatedDocNumber, RelatedBook, RelatedPage) VALUES (@DocID, @RelatedDocID, @RelatedDocNumber, @RelatedBook, @RelatedPage)",
                    "@DocID", doc.DocID, "@RelatedDocID", doc.RelatedDocID, "@RelatedDocNumber", doc.RelatedDocNumber, "@RelatedBook", doc.RelatedBook, "@RelatedPage", doc.RelatedPage)
        End Sub
    End Class

End Class
