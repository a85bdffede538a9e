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
        Dim sourceDT As New DataTable
        Dim cmdDest As New SqlCommand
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

        cmdDest.Connection = sqlDestConnection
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
            adapter.Fill(sourceDT)
            maxRecords = sourceDT.Rows.Count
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
        cmdDest.Dispose()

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
                    Dim validator As New LegalsValidator
                    validator.setDocID(docID)
                    validator.setSubdivisionID(GlobalMethods.GetSubIDByCode(sqlDestConnection, GlobalMethods.GetDataField(dataReader, legalSubdivisionField)))
                    validator.setBlock(GlobalMethods.GetDataField(dataReader, legalBlockField), thisLogDetail, thisLogHdr)

                    If lot > 0 Then
                        validator.setLot(lot.ToString, thisLogDetail, thisLogHdr)
                    End If
                    Dim lotSub As String = GlobalMethods.GetDataField(dataReader, legalLotSubField)
                    If Not String.IsNullOrWhiteSpace(lotSub) Then
                        validator.setNotes("LotSub: " & lotSub)
                    End If
                    validator.setNotes(GlobalMethods.GetDataField(dataReader, legalSubDescField))

                    ' This is read inside the loop, so each expanded lot asks for the current
                    ' highest sort for the document and adds 1.
                    Dim legalSort = GlobalMethods.getLegalSort(sqlDestConnection, docID)
                    validator.setLegalSort(legalSort + 1)

                    'Store the values
                    Dim thisLegal = validator.Validate()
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
        Dim sourceDT As New DataTable
        Dim cmdDest As New SqlCommand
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

        cmdDest.Connection = sqlDestConnection
        strSQL = "SELECT * FROM " & selectTable & " ORDER BY DOC_NUMB"
        sqlSource.CommandText = strSQL

        If ApplicationDeployment.IsNetworkDeployed Or Not frmMain.chkDataTable.Checked Then
            sqlCount.CommandText = "SELECT COUNT(*) FROM " & selectTable
            maxRecords = Val(sqlCount.ExecuteScalar() & "")
        Else
            adapter.SelectCommand = sqlSource
            adapter.SelectCommand.CommandTimeout = 0
            adapter.Fill(sourceDT)
            maxRecords = sourceDT.Rows.Count
        End If
        thisStatus = New Status(maxRecords)

        thisData = sqlSource.executeReader
        Do While thisData.Read And Not frmMain.CheckBoxCancel.Checked
            thisStatus.incrementCount()
            ProcessTownshipLegalRecords(thisData, sqlDestConnection, thisStatus)
        Loop
        thisData.Close()
        sqlSource.Dispose()
        cmdDest.Dispose()

    End Sub

    'Options


#Region "Legals"
    ''' <summary>
    ''' One source row yields at most one legal, built from whichever township, range, section,
    ''' tract, note and aliquot fields are filled.
    ''' </summary>
    Public Sub ProcessTownshipLegalRecords(ByVal dataReader As Object, ByVal sqlDestConnection As SqlClient.SqlConnection, ByVal status As Status)
        Dim docID As Integer = 0
        Dim docNumber As String = String.Empty
        Dim conversionLog As New ConversionLog()
        conversionLog.ConversionSection = GlobalMethods.ConversionSections.Legals.ToString()
        Dim conversionLogs As New List(Of ConversionLog)
        Dim writer As New ConversionLogWriter(GlobalMethods.ConversionSections.Documents)
        Try
            docNumber = GetDataField(dataReader, legalDocKeyField)
            status.UpdateStatus("Converting Twn Legals for doc#  " & docNumber, False)

            ' Rows whose document has not been converted get a docID of 0 or less. They are
            ' skipped here without any log entry, so documents must be converted before legals.
            docID = GetDocID(sqlDestConnection, docNumber)

            Dim legalWasAdded = False

            '------------------------------------------------------------------------
            ' check for valid docID
            '------------------------------------------------------------------------
            If docID > 0 Then

                'store doc number and ID for later validation.
                conversionLog.DocNumber = docNumber
                conversionLog.DocID = docID

                Dim legal As New LegalsValidator()
                legal.setDocID(docID)

                Dim textBuffer As String
                Dim direction As String

                '------------------------------------------------------------------------
                ' get township
                '------------------------------------------------------------------------
                textBuffer = GetDataField(dataReader, legalTownshipField)
                direction = GetDataField(dataReader, legalTownshipDirField)

                If Not String.IsNullOrWhiteSpace(textBuffer) Then
                    legalWasAdded = True
                    ' The direction is appended directly to the number, so township "12" and
                    ' direction "N" give "12N".
                    legal.setTwp(textBuffer & direction, conversionLogs, conversionLog)
                End If

                '------------------------------------------------------------------------
                ' build range
                '------------------------------------------------------------------------
                textBuffer = GetDataField(dataReader, legalRangeField)
                direction = GetDataField(dataReader, legalRangeDirField)

                If Not String.IsNullOrWhiteSpace(textBuffer) Then
                    legalWasAdded = True
                    legal.setRange(textBuffer & direction, conversionLogs, conversionLog)
                End If

                '------------------------------------------------------------------------
                ' build section
                '------------------------------------------------------------------------
                textBuffer = GetDataField(dataReader, legalSectionField)

                If Not String.IsNullOrWhiteSpace(textBuffer) Then
                    legalWasAdded = True
                    legal.setSection(textBuffer, conversionLogs, conversionLog)
                End If

                '------------------------------------------------------------------------
                ' build tract
                '------------------------------------------------------------------------
                textBuffer = GetDataField(dataReader, legalTractField)

                If Not String.IsNullOrWhiteSpace(textBuffer) Then
                    legalWasAdded = True
                    legal.setCustom1(textBuffer, conversionLogs, conversionLog)
                End If

                '------------------------------------------------------------------------
                ' build legal notes
                '------------------------------------------------------------------------
                textBuffer = GetDataField(dataReader, legalTownshipNotesField)

                If Not String.IsNullOrWhiteSpace(textBuffer) Then
                    legalWasAdded = True
                    legal.setNotes(GetDataField(dataReader, legalTownshipNotesField))
                End If

                '------------------------------------------------------------------------
                ' set the legal order
                '------------------------------------------------------------------------
                Dim currentOrder As Integer = getLegalSort(sqlDestConnection, docID)
                legal.setLegalSort(currentOrder + 1)

                Dim quarterSection As String = GetDataField(dataReader, legalQuarterSectionField)
                Dim sixteenthSection As String = GetDataField(dataReader, legalSixteenSectionField)
                Dim sixtyFourthSection As String = GetDataField(dataReader, legalSixtyForthSectionField)

                ' The pieces are joined smallest first with no separator: sixty-fourth, then
                ' sixteenth, then quarter. For example, quarter "NW", sixteenth "SE" and
                ' sixty-fourth "NE" give "NESENW". Trim removes spaces only at the two ends.
                Dim legalText As String = (sixtyFourthSection & sixteenthSection & quarterSection).Trim()

                If Not String.IsNullOrWhiteSpace(legalText) Then
                    legalWasAdded = True
                    legal.setLegal(legalText, conversionLogs, conversionLog)
                End If

                ' Storing only when some part was found means a row with every field blank never
                ' creates an empty legal.
                If legalWasAdded Then
                    'Validate and store legal...
                    Dim validatedLegal As Legal = legal.Validate()
                    ConversionStorage.DataController.legals.StoreLegal(validatedLegal)
                End If

            End If

            If conversionLogs.Any Then
                ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(conversionLogs)
            End If

        Catch ex As Exception
            ' Any failure is logged against this row only, and the calling loop goes on with the
            ' next row.
            ConversionLogWriter.LogException(docID, docNumber, GlobalMethods.ConversionSections.Legals, "Exception occurred while writing legal record", ex, GlobalMethods.EventType.Exception)
        End Try
    End Sub

    Public Sub ConvertPropertyLegals(ByVal conSrc As Object, ByVal sqlDestConnection As SqlClient.SqlConnection)
        Dim dt As New DataTable
        Dim cmdDest As New SqlClient.SqlCommand
        Dim sqlCount As Object
        Dim SelectCommand As Object
        Dim SelectAdapter As Object
        Dim strCountSQL As String
        Dim propertyLegalTable As String = String.Empty
        Dim strSQL As String
        Dim rowCount As Integer = 0
        SelectCommand = New OleDb.OleDbCommand
        sqlCount = New OleDb.OleDbCommand
        SelectAdapter = New OleDb.OleDbDataAdapter

        propertyLegalTable = legalPropertyTable
        SelectCommand.Connection = conSrc
        sqlCount.Connection = conSrc
        cmdDest.Connection = sqlDestConnection

        ' Ordering by DOC_NUMB keeps all rows for one document together. Within a document, legals
        ' are numbered in the order the rows are read.
        strSQL = "SELECT * FROM " & propertyLegalTable & " ORDER BY DOC_NUMB"
        SelectCommand.CommandText = strSQL

        ' When the app is network deployed, or the checkbox is off, a COUNT query sizes the
        ' progress bar. Otherwise the whole table is filled only to count it, and the rows are
        ' then read a second time through the reader below.
        If ApplicationDeployment.IsNetworkDeployed Or Not frmMain.chkDataTable.Checked Then
            strCountSQL = "SELECT COUNT(*) FROM " & propertyLegalTable
            sqlCount.CommandText = strCountSQL
            ' Appending "" before Val makes a Nothing result count as 0 rather than throw.
            rowCount = CInt(Val(sqlCount.ExecuteScalar & ""))
        Else
            SelectAdapter.SelectCommand = SelectCommand
            ' A timeout of 0 lets the fill run without limit, since the whole table is loaded at
            ' once.
            SelectAdapter.SelectCommand.CommandTimeout = 0
            SelectAdapter.Fill(dt)
            rowCount = dt.Rows.Count
        End If
        Dim status As New Status(rowCount)
        Dim dataReader As OleDb.OleDbDataReader

        dataReader = SelectCommand.executeReader

        Do While dataReader.Read
            ' Cancel is checked before each row. Rows already processed stay stored.
            If frmMain.CheckBoxCancel.Checked = True Then
                Exit Do
            End If
            status.incrementCount()
            ProcessPropertyLegalRecords(dataReader, sqlDestConnection, status)
        Loop

        dataReader.Close()
        SelectCommand.Dispose()
        cmdDest.Dispose()
    End Sub

    ''' <summary>
    ''' Writes an assessor number taken from INDX_LINE for each row whose document is found.
    ''' </summary>
    Public Sub ProcessPropertyLegalRecords(ByVal dataReader As Object, ByVal sqlDestConnection As SqlClient.SqlConnection, ByVal status As Status)
        Dim docID As Integer = 0
        Dim docNumber As String = String.Empty
        Dim conversionLog As New ConversionLog()
        conversionLog.ConversionSection = GlobalMethods.ConversionSections.Legals.ToString()
        Dim conversionLogs As New List(Of ConversionLog)
        Dim indexLine As String
        Try
            docNumber = GetDataField(dataReader, legalDocKeyField)
            status.UpdateStatus("Converting prop legals for doc#  " & docNumber, False)

            docID = GetDocID(sqlDestConnection, docNumber)

            '------------------------------------------------------------------------
            ' check for valid docID
            '------------------------------------------------------------------------
            If docID > 0 Then

                'store doc number and ID for later validation.
                conversionLog.DocNumber = docNumber
                conversionLog.DocID = docID

                status.UpdateStatus("Updating Notes for doc#  " & docNumber, False)

                indexLine = GlobalMethods.GetDataField(dataReader, "INDX_LINE")

                Dim cmd As New SqlClient.SqlCommand
                ' Match the command to the connection.
                cmd.Connection = sqlDestConnection

                ' Only text before the first space is kept, and only when that space is at index 2
                ' or later. For example, "123-45 LOT 6" becomes "123-45", while "A 123" is kept
                ' whole because its space is at index 1.
                Dim spacePos As Integer = indexLine.IndexOf(" "c)
                If (spacePos > 1) Then
                    indexLine = indexLine.Substring(0, spacePos).Trim()
                End If
                ' The value is checked against 30 characters after it is cut at the space, so only
                ' the kept part counts toward the limit.
                indexLine = CheckStringForLengthError(indexLine, "AssessorNumber", 30, conversionLogs, conversionLog)
                ' Every row with a found document inserts one assessor number. This code does not
                ' check for an existing row, so repeated source rows give repeated entries.
                Dim sql = String.Format("INSERT INTO AssessorNumbers ([DocID], [AssessorNumber], [FromReceipt]) Values ({0}, @AssessorNumber, 0)",
                                         docID)
                cmd.Parameters.AddWithValue("@AssessorNumber", indexLine)
                'add update sql
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
                cmd.Dispose()
            End If

            ' Length-check entries collected for this row are stored only when there are some. The
            ' list is then cleared.
            If conversionLogs.Any Then
                ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(conversionLogs)
                conversionLogs.Clear()
            End If
        Catch ex As Exception
            ' indexLine holds whatever value it had when the failure happened. It is Nothing if
            ' the failure came before INDX_LINE was read.
            ConversionLogWriter.LogError(docID, docNumber, GlobalMethods.ConversionSections.Legals, "Exception occurred while writing property legal record", ex.Message, String.Empty, String.Empty, indexLine, GlobalMethods.EventType.Exception)
        End Try
    End Sub

    Public Sub ConvertLegalRemarks(ByVal conSrc As Object, ByVal sqlDestConnection As SqlClient.SqlConnection)
        Dim dt As New DataTable
        Dim cmdDest As New SqlClient.SqlCommand
        Dim sqlCount As Object
        Dim SelectCommand As Object
        Dim SelectAdapter As Object
        Dim strCountSQL As String
        Dim remarksTable As String = String.Empty
        Dim strSQL As String
        Dim rowCount As Integer = 0
        SelectCommand = New OleDb.OleDbCommand
        sqlCount = New OleDb.OleDbCommand
        SelectAdapter = New OleDb.OleDbDataAdapter

        remarksTable = legalRemarksTable
        SelectCommand.Connection = conSrc
        sqlCount.Connection = conSrc
        cmdDest.Connection = sqlDestConnection

        strSQL = "SELECT * FROM " & remarksTable & " ORDER BY DOC_NUMB"
        SelectCommand.CommandText = strSQL

        If ApplicationDeployment.IsNetworkDeployed Or Not frmMain.chkDataTable.Checked Then
            strCountSQL = "SELECT COUNT(*) FROM " & remarksTable
            sqlCount.CommandText = strCountSQL
            rowCount = CInt(Val(sqlCount.ExecuteScalar & ""))
        Else
            SelectAdapter.SelectCommand = SelectCommand
            SelectAdapter.SelectCommand.CommandTimeout = 0
            SelectAdapter.Fill(dt)
            rowCount = dt.Rows.Count
        End If
        Dim status As New Status(rowCount)
        Dim dataReader As OleDb.OleDbDataReader

        dataReader = SelectCommand.executeReader

        Do While dataReader.Read
            If frmMain.CheckBoxCancel.Checked = True Then
                Exit Do
            End If
            status.incrementCount()
            ProcessLegalRemarksRecords(dataReader, sqlDestConnection, status)
        Loop

        dataReader.Close()
        SelectCommand.Dispose()
        cmdDest.Dispose()
    End Sub

    ''' <summary>
    ''' Each non-blank remark becomes its own legal holding only notes, and it is placed after any
    ''' legals the document already has.
    ''' </summary>
    Public Sub ProcessLegalRemarksRecords(ByVal dataReader As Object, ByVal sqlDestConnection As SqlClient.SqlConnection, ByVal status As Status)
        Dim docID As Integer = 0
        Dim docNumber As String = String.Empty
        Dim conversionLog As New ConversionLog()
        conversionLog.ConversionSection = GlobalMethods.ConversionSections.Legals.ToString()
        Dim conversionLogs As New List(Of ConversionLog)
        Dim writer As New ConversionLogWriter(GlobalMethods.ConversionSections.Documents)
        Try
            docNumber = GetDataField(dataReader, legalDocKeyField)
            status.UpdateStatus("Converting leg remarks for doc# " & docNumber, False)

            docID = GetDocID(sqlDestConnection, docNumber)

            '------------------------------------------------------------------------
            ' check for valid docID
            '------------------------------------------------------------------------
            If docID > 0 Then

                'store doc number and ID for later validation.
                conversionLog.DocNumber = docNumber
                conversionLog.DocID = docID

                '------------------------------------------------------------------------
                ' get legal remarks
                '------------------------------------------------------------------------
                Dim legalRemarks As String = GetDataField(dataReader, "INDX_LINE")
                If Not String.IsNullOrWhiteSpace(legalRemarks) Then
                    Dim legal As New LegalsValidator()
                    legal.setDocID(docID)
                    legal.setNotes(legalRemarks)
                    Dim currentOrder As Integer = getLegalSort(sqlDestConnection, docID)
                    legal.setLegalSort(currentOrder + 1)
                    'Validate and store legal...
                    Dim validatedLegal As Legal = legal.Validate()
                    ConversionStorage.DataController.legals.StoreLegal(validatedLegal)
                End If

            End If

        Catch ex As Exception
            ConversionLogWriter.LogException(docID, docNumber, GlobalMethods.ConversionSections.Legals, "Exception occurred while writing legal record", ex, GlobalMethods.EventType.Exception)
        End Try

    End Sub

#End Region


End Module
