Imports ConversionStorage
Imports ConversionStorage.Domain

Public Class DocumentConversionTests
    ''' <summary>
    ''' Pipe-separated names of the 24 source columns; Row must produce its values in exactly this
    ''' order.
    ''' </summary>
    Private Const HEADER As String = "DOC_NUMB|DOC_TYPE|DOC_INDEX|REC_DATE|REC_TIME|DOC_DATE|PAGE_CNT|DOC_FEE1|DOC_FEE2|DOC_FEE3|DOC_FEE4|DOC_FEE5|CUST_NUMB|DELIVER_TO|ADDRESS|ADDRESS2|CITY|DATE_POST|NOTES|ASSIGNMENT|ELECTRONIC|DOC_BOOK|DOC_PAGE|ntax_id"

    ''' <summary>
    ''' Builds one source line in which only the arguments vary. REC_DATE is always 1/5/2001,
    ''' DOC_FEE3 to DOC_FEE5 are 0, 0 and NULL, and ADDRESS ",PO BOX 1," carries the surrounding
    ''' commas the first test expects stripped.
    ''' </summary>
    Private Shared Function Row(sDocNumber As String, sType As String, sRecTime As String, sFee1 As String, sFee2 As String, sCustomer As String, sCity As String, sBook As String, sPage As String) As String
        Return String.Join("|", {sDocNumber, sType, "F", "1/5/2001", sRecTime, "1/4/2001", "2", sFee1, sFee2, "0", "0", "NULL", sCustomer, "JOHN DOE", ",PO BOX 1,", "SUITE 2", sCity, "1/6/2001", "N1", "NULL", "NULL", sBook, sPage, "T-1"})
    End Function

    ''' <summary>
    ''' Loads the destination's instrument codes and customer tuples, then passes each line through
    ''' ProcessDocumentRecords one row at a time. It returns the instrument map, which the
    ''' conversion can add to, together with the in-memory log list.
    ''' </summary>
    Private Shared Function Convert(db As TestDatabase, ParamArray lines() As String) As Tuple(Of Dictionary(Of Decimal, String), List(Of ConversionLog))
        Dim instMap As New Dictionary(Of Decimal, String)
        Dim nCode As Decimal
        For Each drInst As DataRow In db.Rows("SELECT Code FROM Instruments")
            ' Codes that don't parse as a decimal are left out, so only numeric codes go into the
            ' map.
            If Decimal.TryParse(drInst("Code").ToString, nCode) Then instMap.Add(nCode, drInst("Code").ToString)
        Next
        Dim customerMap As List(Of Tuple(Of String, String, String, String)) = db.Rows("SELECT ExternalID, Name, City, SelectionName FROM Customers").Cast(Of DataRow).Select(Function(r) Tuple.Create(r(0).ToString, r(1).ToString, r(2).ToString, r(3).ToString)).ToList
        Dim logs As New List(Of ConversionLog)
        Dim status As New Status(lines.Length)
        ' One destination command serves every row, so each call reuses it on the same connection.
        Using drSource As DataTableReader = TestDatabase.Source(HEADER, lines), cmdDest As New SqlCommand With {.Connection = db.Connection}
            While drSource.Read
                status.incrementCount()
                BeldaVia.modMain.ProcessDocumentRecords(drSource, db.Connection, cmdDest, status, logs, instMap, GlobalMethods.GetStateMap(db.Connection), customerMap)
            End While
        End Using
        Return Tuple.Create(instMap, logs)
    End Function

    Private Shared Function Doc(db As TestDatabase, sDocNumber As String) As DataRow
        ' Takes the first document with that number, joined to its instrument and conversion-key
        ' rows. If either linked row is missing the result is empty, the (0) index fails, and so
        ' does the test.
        Return db.Rows("SELECT d.*, i.InstrumentID AS InstID, i.Book, i.Page, k.DocumentID AS KeyID FROM Documents d JOIN DocInstruments i ON i.DocumentID = d.DocID JOIN ConversionKey k ON k.DocID = d.DocID WHERE d.DocNumber = '" & sDocNumber & "'")(0)
    End Function

    ''' <summary>Add mode: documents with instrument, key, event log, receipt and fees, return address split, placeholder instrument, record time, rejected number.</summary>
    <Fact>
    Public Sub AddModeConvertsEachRow()
        Using db As New TestDatabase
            ' The conversion mode is chosen through the radio buttons on the shared form before
            ' converting.
            TestDatabase.Form.radAddDocs.Checked = True
            DataController.Instruments.StoreInstrument(New Instrument With {.Name = "DEED", .Code = "10"})
            DataController.Customers.StoreCustomer(New Customer With {.CustName = "ACME", .ExternalID = "77", .SelectionName = "ACME TITLE"})
            ' The four rows are: a known type with fees 7 and 3 and time 930; unknown type 99 with
            ' time 45 and no fees; type 99 again with only a fee of 5; and a number containing a
            ' control character.
            Dim result = Convert(db, Row("2001-1", "10", "930", "7", "3", "77", "OMAHA NE 68102", "12", "34"),
                                 Row("2001-2", "99", "45", "0", "0", "NULL", "LEXINGTON, KENTUCKY 40507-1234", "NULL", "0"),
                                 Row("2001-3", "99", "NULL", "5", "NULL", "NULL", "MISSOULA", "NULL", "NULL"),
                                 Row("2001 4" & ChrW(1), "10", "NULL", "5", "NULL", "NULL", "MISSOULA", "NULL", "NULL"))

            ' Only three documents are stored; the fourth row, with ChrW(1) in its number, is
            ' logged instead (see the last two asserts).
            Assert.Equal(3, CInt(db.Scalar("SELECT COUNT(*) FROM Documents")))
            Dim iUnknown As Integer = GlobalMethods.GetInstIDByCode(db.Connection, "UNKNOWN-99")
            Assert.Equal(1, CInt(db.Scalar("SELECT COUNT(*) FROM Instruments WHERE Name = 'Unknown Instrument: 99' AND Code = 'UNKNOWN-99'")))
            ' Type 99 yields exactly one placeholder instrument, shared by rows two and three, and
            ' the returned map now resolves 99D to its code.
            Assert.Equal("UNKNOWN-99", result.Item1(99D))
            ' Nothing goes to the in-memory list; all the logging checked below is in the
            ' ConversionLog table.
            Assert.Empty(result.Item2)

            Dim dr1 As DataRow = Doc(db, "2001-1")
            Assert.Equal({"OMAHA", "NE", "68102", "PO BOX 1"}, {dr1("ReturnCity"), dr1("ReturnState"), dr1("ReturnZip"), dr1("ReturnAdd1")})
            ' REC_TIME 930 is read as 9:30. In the second row, 45 leaves midnight and writes an
            ' Invalid_Time log entry.
            Assert.Equal(New Date(2001, 1, 5, 9, 30, 0), CDate(dr1("RecordDateTime")))
            Assert.Equal(GlobalMethods.GetCustomerIDByCode(db.Connection, "77"), CInt(dr1("CustomerID")))
            Assert.Equal("ACME TITLE", dr1("ReturnToSelectionName"))
            Assert.Equal({GlobalMethods.GetInstIDByCode(db.Connection, "10"), "12", "34", "2001-1"}, {CInt(dr1("InstID")), dr1("Book"), dr1("Page"), dr1("KeyID")})
            ' Fees 7 + 3 = 10 go on one receipt, numbered CO000001. The fee-less second row gets
            ' ReceiptID 0 and no items, so the third row's receipt is CO000002.
            Assert.Equal("CO000001", db.Scalar("SELECT ReceiptNumber FROM Receipts WHERE Amount = 10 AND ReceiptID = " & dr1("ReceiptID").ToString))
            Assert.Equal(10D, CDec(db.Scalar("SELECT Amount FROM ReceiptItems WHERE InstrumentID = " & dr1("InstID").ToString & " AND DepartmentID = 1 AND DocID = " & dr1("DocID").ToString & " AND ReceiptID = " & dr1("ReceiptID").ToString)))
            Assert.Equal(10D, CDec(db.Scalar("SELECT Amount FROM Transactions WHERE DocID = " & dr1("DocID").ToString & " AND ReceiptID = " & dr1("ReceiptID").ToString)))

            Dim dr2 As DataRow = Doc(db, "2001-2")
            ' "LEXINGTON, KENTUCKY 40507-1234" becomes city LEXINGTON, state KY and ZIP 405071234,
            ' with the hyphen dropped.
            Assert.Equal({"LEXINGTON", "KY", "405071234", iUnknown.ToString, "0"}, {dr2("ReturnCity"), dr2("ReturnState"), dr2("ReturnZip"), dr2("InstID").ToString, dr2("ReceiptID").ToString})
            Assert.Equal(New Date(2001, 1, 5), CDate(dr2("RecordDateTime")))
            Assert.Equal(0, CInt(db.Scalar("SELECT COUNT(*) FROM ReceiptItems WHERE DocID = " & dr2("DocID").ToString)))
            Assert.Equal(1, CInt(db.Scalar("SELECT COUNT(*) FROM ConversionLog WHERE Type = 'Invalid_Time' AND DocNumber = '2001-2'")))
            Assert.Equal(1, CInt(db.Scalar("SELECT COUNT(*) FROM ConversionLog WHERE Type = 'Data_Correction' AND OriginalValue = 'Unknown Instrument: 99' AND DocID = " & dr2("DocID").ToString)))

            Dim dr3 As DataRow = Doc(db, "2001-3")
            ' A city with no state leaves ReturnState empty.
            Assert.Equal({"MISSOULA", "", iUnknown.ToString}, {dr3("ReturnCity"), dr3("ReturnState").ToString, dr3("InstID").ToString})
            Assert.Equal("CO000002", db.Scalar("SELECT ReceiptNumber FROM Receipts WHERE Amount = 5 AND ReceiptID = " & dr3("ReceiptID").ToString))
            ' The third row has DOC_FEE2 NULL and a single transaction for its fee of 5.
            Assert.Equal(1, CInt(db.Scalar("SELECT COUNT(*) FROM Transactions WHERE DocID = " & dr3("DocID").ToString)))

            ' Each of the three stored documents has exactly one type-1 event whose DocID and
            ' number both match.
            Assert.Equal(3, CInt(db.Scalar("SELECT COUNT(*) FROM EventLog e JOIN Documents d ON d.DocID = e.DocID AND d.DocNumber = e.DocNumber WHERE e.EventType = 1")))
            ' Two receipts in total, because the fee-less second row creates none.
            Assert.Equal(2, CInt(db.Scalar("SELECT COUNT(*) FROM Receipts")))
            Assert.Equal(1, CInt(db.Scalar("SELECT COUNT(*) FROM ConversionLog WHERE Type = 'Exception' AND DocNumber LIKE '2001 4%'")))
            Assert.Equal(1, CInt(db.Scalar("SELECT COUNT(*) FROM ConversionLog WHERE Type = 'Data_Correction' AND DocNumber LIKE '2001 4%'")))
        End Using
    End Sub

    ''' <summary>Update mode: the existing document, its instrument row and fee rows are changed in place; an unknown number is logged.</summary>
    <Fact>
    Public Sub UpdateModeChangesExistingDocument()
        Using db As New TestDatabase
            Try
                ' The first Convert adds 2002-1 in add mode, and the second changes it in update
                ' mode.
                TestDatabase.Form.radAddDocs.Checked = True
                DataController.Instruments.StoreInstrument(New Instrument With {.Name = "DEED", .Code = "10"})
                DataController.Instruments.StoreInstrument(New Instrument With {.Name = "MORTGAGE", .Code = "20"})
                Convert(db, Row("2002-1", "10", "930", "7", "3", "NULL", "OMAHA NE 68102", "12", "34"))
                TestDatabase.Form.radUpdateDocs.Checked = True
                ' 2002-9 was never added, so update mode can only log it as an invalid entry.
                Convert(db, Row("2002-1", "20", "930", "8", "4", "NULL", "DENVER, CO 80202", "15", "40"),
                        Row("2002-9", "20", "930", "8", "4", "NULL", "DENVER, CO 80202", "15", "40"))

                Dim iMortgage As Integer = GlobalMethods.GetInstIDByCode(db.Connection, "20")
                Dim dr As DataRow = Doc(db, "2002-1")
                ' Paid becomes 8 + 4 = 12, replacing the earlier 7 + 3 = 10, and the new city
                ' string is split the same way as in add mode.
                Assert.Equal({"DENVER", "CO", "80202", "12.00"}, {dr("ReturnCity"), dr("ReturnState"), dr("ReturnZip"), CDec(dr("Paid")).ToString("0.00")})
                Assert.Equal({iMortgage.ToString, "15", "40"}, {dr("InstID").ToString, dr("Book"), dr("Page")})
                ' Each table still holds exactly one row, so the update rewrote rows in place
                ' instead of adding receipts, items, transactions, events or keys.
                For Each sTable As String In {"Documents", "DocInstruments", "Receipts", "ReceiptItems", "Transactions", "EventLog", "ConversionKey"}
                    Assert.Equal(1, CInt(db.Scalar("SELECT COUNT(*) FROM " & sTable)))
                Next
                Assert.Equal(12D, CDec(db.Scalar("SELECT Amount FROM ReceiptItems WHERE InstrumentID = " & iMortgage & " AND DocID = " & dr("DocID").ToString & " AND ReceiptID = " & dr("ReceiptID").ToString)))
                Assert.Equal(12D, CDec(db.Scalar("SELECT Amount FROM Transactions WHERE DocID = " & dr("DocID").ToString & " AND ReceiptID = " & dr("ReceiptID").ToString)))
                Assert.Equal(1, CInt(db.Scalar("SELECT COUNT(*) FROM ConversionLog WHERE Type = 'Invalid_Entry' AND DocNumber = '2002-9' AND Comment = 'Unable to find document docId to do update'")))
            Finally
                ' Puts the shared form back into add mode even when an assert fails, so later
                ' tests start from the default.
                TestDatabase.Form.radAddDocs.Checked = True
            End Try
        End Using
    End Sub
End Class
