Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Deployment.Application
Imports ConversionReview
Imports ConversionStorage
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain
Imports DocuPro_Security_Utility

Partial Module modMain

    ''' <summary>
    ''' Reads every subdivision legal row ordered by document number and passes each row to
    ''' ProcessSubDivLegalRecords until the rows run out or the cancel box is checked.
    ''' </summary>
    Public Sub ConvertSubDivisionLegals(conSrc As Object, sqlDestConnection As SqlConnection)
        Dim srcDB As New DataTable
        Dim txnMain As New SqlCommand
        Dim sqlCount As Object
        Dim sqlSource As Object
        Dim adapter As Object
        Dim selectTable As String = String.Empty
        Dim thisData As OleDbDataReader
        Dim thisStatus As Status
        Dim strSQL As String
        Dim maxRecords As Integer = 0

        sqlSource = New OleDbCommand
        sqlCount = New OleDbCommand
        adapter = New OleDbDataAdapter
        selectTable = legalSubDivTable
        sqlSource.Connection = conSrc
        sqlCount.Connection = conSrc

        txnMain.Connection = sqlDestConnection
        strSQL = "SELECT * FROM " & selectTable & " ORDER BY DOC_NUMB"
        sqlSource.CommandText = strSQL

        ' The DataTable fill serves only to count rows; the reader below queries the table again.
        ' CommandTimeout 0 removes the time limit for that fill.
        If ApplicationDeployment.IsNetworkDeployed Or Not frmMain.chkDataTable.Checked Then
            sqlCount.CommandText = "SELECT COUNT(*) FROM " & selectTable
            ' Appending "" turns a null count into an empty string, which Val reads as 0.
            maxRecords = Val(sqlCount.ExecuteScalar() & "")
        Else
            adapter.SelectCommand = sqlSource
            adapter.SelectCommand.CommandTimeout = 0
            adapter.Fill(srcDB)
            maxRecords = srcDB.Rows.Count
        End If
        thisStatus = New Status(maxRecords)

        thisData = sqlSource.executeReader
        ' And evaluates both sides, so Read runs before the cancel box is checked; on cancel, one
        ' more row is read but not processed.
        Do While thisData.Read And Not frmMain.CheckBoxCancel.Checked
            thisStatus.incrementCount()
            ProcessSubDivLegalRecords(thisData, sqlDestConnection, thisStatus)
        Loop
        thisData.Close()
        sqlSource.Dispose()
        txnMain.Dispose()

    End Sub

    ''' <summary>
    ''' Expands one source row's lot range into one stored legal per lot for the matching document.
    ''' </summary>
    Public Sub ProcessSubDivLegalRecords(dataReader As Object, sqlDestConnection As SqlConnection, status As Status)
        Dim docID As Integer = 0
        Dim docNumber As String = String.Empty
        Dim thisLogHdr As New ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Legals.ToString}
        Dim thisLogDetail As New List(Of ConversionLog)

        Dim thisLogWriter As New ConversionLogWriter(GlobalMethods.ConversionSections.Documents)

        'Get the docID for the legals
        Try
            docNumber = GlobalMethods.GetDataField(dataReader, legalDocKeyField)
            status.UpdateStatus("Converting Subdiv Legal for doc# " & docNumber, False)
            docID = GlobalMethods.GetDocID(sqlDestConnection, docNumber)

            ' When no converted document matches, nothing is stored or logged here for this row.
            If docID > 0 Then
                thisLogHdr.DocNumber = docNumber
                thisLogHdr.DocID = docID

                Dim lowLot As Integer = 0
                Dim highLot As Integer = 0

                Dim lowLotDecimal As Decimal = GlobalMethods.GetDataFieldAsDecimal(dataReader, legalLowLotField, thisLogDetail, thisLogHdr)
                If lowLotDecimal = Decimal.Zero Then
                    lowLot = 0
                Else
                    lowLot = Convert.ToInt32(lowLotDecimal)
                End If

                Dim highLotDecimal As Decimal = GlobalMethods.GetDataFieldAsDecimal(dataReader, legalHighLotField, thisLogDetail, thisLogHdr)
                ' A zero high lot means a single lot, so the range collapses to the low lot. For
                ' example, low 5 and high 0 gives lot 5 only.
                If highLotDecimal = Decimal.Zero Then
                    highLot = lowLot
                Else
                    highLot = Convert.ToInt32(highLotDecimal)
                    ' Convert.ToInt32 rounds, so a fractional high lot such as 0.4 becomes 0 and
                    ' is also treated as absent.
                    If highLot = 0 Then highLot = lowLot
                End If

                If highLot < lowLot Then
                    thisLogDetail.Add(ConversionLogWriter.CreateLogEntry(thisLogHdr, "High Lot less than Low Lot using only Low Lot", Nothing, "Low: " & lowLot, "High: " & highLot,
                            GlobalMethods.EventType.Invalid_HighLot))
                    highLot = lowLot
                End If

                ' Each lot in the range becomes its own legal. For example, low 3 and high 7 gives
                ' five legals. When both lots are 0, this still runs once and stores a legal with
                ' no lot.
                For lot As Integer = lowLot To highLot
                    Dim thisValidate As New LegalsValidator
                    thisValidate.setDocID(docID)
                    thisValidate.setSubdivisionID(GlobalMethods.GetSubIDByCode(sqlDestConnection, GlobalMethods.GetDataField(dataReader, legalSubdivisionField)))
                    thisValidate.setBlock(GlobalMethods.GetDataField(dataReader, legalBlockField), thisLogDetail, thisLogHdr)

                    If lot > 0 Then
                        thisValidate.setLot(lot.ToString, thisLogDetail, thisLogHdr)
                    End If
                    Dim lotSub As String = GlobalMethods.GetDataField(dataReader, legalLotSubField)
                    If Not String.IsNullOrWhiteSpace(lotSub) Then
                        thisValidate.setNotes("LotSub: " & lotSub)
                    End If
                    thisValidate.setNotes(GlobalMethods.GetDataField(dataReader, legalSubDescField))

                    ' This is read inside the loop, so each expanded lot asks for the current
                    ' highest sort for the document and adds 1.
                    Dim legalSort = GlobalMethods.getLegalSort(sqlDestConnection, docID)
                    thisValidate.setLegalSort(legalSort + 1)

                    'Store the values
                    Dim thisLegal = thisValidate.Validate()
                    legals.StoreLegal(thisLegal)
                Next
            End If

        Catch ex As Exception
            ' This catches errors per row, so one bad record does not stop the run.
            ConversionLogWriter.LogException(docID,
                                             docNumber,
                                             GlobalMethods.ConversionSections.Legals,
                                             "Exception occurred while writing legal record",
                                             ex,
                                             GlobalMethods.EventType.Exception)
        End Try
        ' This runs after the Try, so detail entries gathered before an exception are still
        ' stored.
        If thisLogDetail.Any Then
            ConversionLogProvider.StoreConversionLogs(thisLogDetail)
            thisLogDetail.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Same flow as ConvertSubDivisionLegals, but it uses the township table and
    ''' ProcessTownshipLegalRecords.
    ''' </summary>
    Public Sub ConvertTownshipLegals(conSrc As Object, sqlDestConnection As SqlConnection)
        Dim srcDB As New DataTable
        Dim txnMain As New SqlCommand
        Dim sqlCount As Object
        Dim sqlSource As Object
        Dim adapter As Object
        Dim selectTable As String = String.Empty
        Dim thisData As OleDbDataReader
        Dim thisStatus As Status
        Dim strSQL As String
        Dim maxRecords As Integer = 0

        sqlSource = New OleDbCommand
        sqlCount = New OleDbCommand
        adapter = New OleDbDataAdapter
        selectTable = legalTownshipTable
        sqlSource.Connection = conSrc
        sqlCount.Connection = conSrc

        txnMain.Connection = sqlDestConnection
        strSQL = "SELECT * FROM " & selectTable & " ORDER BY DOC_NUMB"
        sqlSource.CommandText = strSQL

        If ApplicationDeployment.IsNetworkDeployed Or Not frmMain.chkDataTable.Checked Then
            sqlCount.CommandText = "SELECT COUNT(*) FROM " & selectTable
            maxRecords = Val(sqlCount.ExecuteScalar() & "")
        Else
            adapter.SelectCommand = sqlSource
            adapter.SelectCommand.CommandTimeout = 0
            adapter.Fill(srcDB)
            maxRecords = srcDB.Rows.Count
        End If
        thisStatus = New Status(maxRecords)

        thisData = sqlSource.executeReader
        Do While thisData.Read And Not frmMain.CheckBoxCancel.Checked
            thisStatus.incrementCount()
            ProcessTownshipLegalRecords(thisData, sqlDestConnection, thisStatus)
        Loop
        thisData.Close()
        sqlSource.Dispose()
        txnMain.Dispose()

    End Sub

End Module
