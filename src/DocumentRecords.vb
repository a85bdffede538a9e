Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Deployment.Application
Imports ConversionStorage
Imports ConversionStorage.Domain

Partial Module modMain

    ''' <summary>
    ''' Reads every source document row ordered by document number and passes each row to
    ''' ProcessDocumentRecords with the instrument, state and customer maps of the destination,
    ''' until the rows run out or the cancel box is checked.
    ''' </summary>
    Public Sub ConvertDocuments(conSrc As Object, sqlDestConnection As SqlConnection)
        Dim dtSource As New DataTable
        Dim cmdDest As New SqlCommand
        Dim cmdCount As Object
        Dim cmdSource As Object
        Dim adapter As Object
        Dim drSource As OleDbDataReader
        Dim drDest As SqlDataReader
        Dim statusDocs As Status
        Dim iTotal As Integer = 0
        Dim nCode As Decimal
        Dim logs As New List(Of ConversionLog)
        Dim instMap As New Dictionary(Of Decimal, String)
        Dim customerMap As New List(Of Tuple(Of String, String, String, String))

        cmdSource = New OleDbCommand
        cmdCount = New OleDbCommand
        adapter = New OleDbDataAdapter
        cmdSource.Connection = conSrc
        cmdCount.Connection = conSrc
        cmdDest.Connection = sqlDestConnection
        cmdSource.CommandText = "SELECT * FROM " & documentsTable & " ORDER BY " & sDocNumberField

        If ApplicationDeployment.IsNetworkDeployed Or Not frmMain.chkDataTable.Checked Then
            cmdCount.CommandText = "SELECT COUNT(*) FROM " & documentsTable
            iTotal = Val(cmdCount.ExecuteScalar() & "")
        Else
            adapter.SelectCommand = cmdSource
            adapter.SelectCommand.CommandTimeout = 0
            adapter.Fill(dtSource)
            iTotal = dtSource.Rows.Count
        End If
        statusDocs = New Status(iTotal)

        cmdDest.CommandText = "SELECT Code FROM Instruments ORDER BY InstrumentID"
        drDest = cmdDest.ExecuteReader
        While drDest.Read
            Dim sCode As String = drDest("Code").ToString.Trim
            If Decimal.TryParse(sCode, nCode) AndAlso Not instMap.ContainsKey(nCode) Then instMap.Add(nCode, sCode)
        End While
        drDest.Close()

        Dim stateMap As List(Of Tuple(Of String, String)) = GetStateMap(sqlDestConnection)

        cmdDest.CommandText = "SELECT ExternalID, Name, City, SelectionName FROM Customers"
        drDest = cmdDest.ExecuteReader
        While drDest.Read
            customerMap.Add(Tuple.Create(drDest("ExternalID").ToString, drDest("Name").ToString, drDest("City").ToString, drDest("SelectionName").ToString))
        End While
        drDest.Close()

        drSource = cmdSource.executeReader
        Do While drSource.Read And Not frmMain.CheckBoxCancel.Checked
            statusDocs.incrementCount()
            ProcessDocumentRecords(drSource, sqlDestConnection, cmdDest, statusDocs, logs, instMap, stateMap, customerMap)
        Loop
        drSource.Close()
        cmdSource.Dispose()
        cmdCount.Dispose()
        cmdDest.Dispose()
    End Sub

    ''' <summary>
    ''' Inserts the Documents row with every field of doc on con. Returns the number of rows
    ''' inserted, 0 when the insert failed (the failure is logged).
    ''' </summary>
    Public Function InsertDocRecord(con As SqlConnection, doc As Document) As Integer
        Dim sNames() As String = DataController.Documents.Names
        Try
            Return DataController.ExecuteOn(con, "INSERT INTO Documents (" & String.Join(", ", sNames) & ") VALUES (@" & String.Join(", @", sNames) & ")",
                                       DataController.Documents.Values(doc))
        Catch ex As Exception
            WriteConversionLog(0, doc.DocNumber, String.Empty, String.Empty, ex.Message, If(ex.InnerException Is Nothing, String.Empty, ex.InnerException.ToString), "Exception occurred writing document record", ConversionSections.Documents.ToString, EventType.Exception.ToString)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Inserts the EventLog row that records the document as converted.
    ''' </summary>
    Public Sub InsertEventLogs(con As SqlConnection, docID As Integer, docNumber As String, eventType As Integer, userID As Integer)
        DataController.ExecuteOn(con, "INSERT INTO EventLog (DocID, DocNumber, EventType, UserID, EventDateTime) VALUES (@DocID, @DocNumber, @EventType, @UserID, @EventDateTime)",
                            "@DocID", docID, "@DocNumber", docNumber, "@EventType", eventType, "@UserID", userID, "@EventDateTime", Now)
    End Sub

    ''' <summary>
    ''' Inserts the ReceiptItems row and the Transactions row for the document's fee.
    ''' </summary>
    Public Sub InsertFees(con As SqlConnection, receiptID As Integer, docID As Integer, instrumentID As Integer, deptID As Integer, amount As Decimal)
        DataController.ExecuteOn(con, "INSERT INTO ReceiptItems (ReceiptID, DocID, InstrumentID, DepartmentID, Amount) VALUES (@ReceiptID, @DocID, @InstrumentID, @DepartmentID, @Amount)",
                            "@ReceiptID", receiptID, "@DocID", docID, "@InstrumentID", instrumentID, "@DepartmentID", deptID, "@Amount", amount)
        DataController.ExecuteOn(con, "INSERT INTO Transactions (ReceiptID, DocID, Amount, TransactionDateTime) VALUES (@ReceiptID, @DocID, @Amount, @TransactionDateTime)",
                            "@ReceiptID", receiptID, "@DocID", docID, "@Amount", amount, "@TransactionDateTime", Now)
    End Sub

    ''' <summary>
    ''' Sets the instrument and amount of the document's ReceiptItems rows on this receipt.
    ''' </summary>
    Public Sub UpdateConvertedReceiptItems(con As SqlConnection, docID As Integer, receiptID As Integer, instrumentID As Integer, amount As Decimal)
        DataController.ExecuteOn(con, "UPDATE ReceiptItems SET InstrumentID = @InstrumentID, Amount = @Amount WHERE DocID = @DocID AND ReceiptID = @ReceiptID",
                            "@InstrumentID", instrumentID, "@Amount", amount, "@DocID", docID, "@ReceiptID", receiptID)
    End Sub

    ''' <summary>
    ''' Sets the amount of the document's Transactions rows on this receipt.
    ''' </summary>
    Public Sub UpdateConvertedTransactions(con As SqlConnection, docID As Integer, receiptID As Integer, amount As Decimal)
        DataController.ExecuteOn(con, "UPDATE Transactions SET Amount = @Amount WHERE DocID = @DocID AND ReceiptID = @ReceiptID",
                            "@Amount", amount, "@DocID", docID, "@ReceiptID", receiptID)
    End Sub

End Module
