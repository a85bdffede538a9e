Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.FileIO
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain
Imports BrateNo.Security
Imports ConversionReview
Imports ConversionStorage
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Reflection.Emit
Imports System.Runtime.InteropServices
Imports System.Math
Imports System.Deployment.Application
Imports System.Security

Partial Module modMain

    ''' <summary>
    ''' Makes two passes over the related-docs tables, each with its own Status form. Both commands
    ''' are OleDb, so conSrc must be an OleDb connection.
    ''' </summary>
    Public Sub ConvertRelatedDocs(conSrc As Object, sqlDestConnection As SqlConnection)
        Dim dtSource As New DataTable
        Dim cmdDest As SqlCommand = New SqlCommand
        Dim cmdCount As Object
        Dim cmdSource As Object
        Dim adapter As Object
        Dim sourceTable As String = String.Empty

        cmdSource = New OleDbCommand

        cmdCount = New OleDbCommand
        adapter = New OleDbDataAdapter
        Dim sourceCount As Integer = 0

        sourceTable = relatedDocsTable
        cmdSource.Connection = conSrc
        cmdCount.Connection = conSrc

        cmdDest.Connection = sqlDestConnection

        cmdSource.CommandText = "SELECT DISTINCT * FROM " & sourceTable


        ' On this branch the total comes from COUNT(*), which also counts duplicate rows that the
        ' DISTINCT query drops, so the progress total can exceed the rows read.
        If (ApplicationDeployment.IsNetworkDeployed) Or (Not frmMain.chkDataTable.Checked) Then
            'The 'DataTable' checkbox is not checked then we aren't storing the items in memory in the datatable.

            cmdCount.CommandText = "SELECT COUNT(*) FROM " & sourceTable

            ' Concatenating with "" turns a Nothing or DBNull scalar into "", for which Val
            ' returns 0.
            sourceCount = Val(cmdCount.ExecuteScalar & "")
        Else
            adapter.SelectCommand = cmdSource
            ' A timeout of 0 lets the query wait without limit. The reader below uses the same
            ' command object, so it inherits this.
            adapter.SelectCommand.CommandTimeout = 0
            ' The filled table only supplies the count; the rows are read again through the reader
            ' below, so the query runs twice.
            adapter.Fill(dtSource)

            sourceCount = dtSource.Rows.Count
        End If

        Dim statusForm As Status = New Status(sourceCount)

        Dim drSource As OleDbDataReader = cmdSource.executeReader

        ' And does not short-circuit, so Read still runs once Cancel is checked. Cancel ends only
        ' this pass; the second pass still runs its queries but processes no rows while the box
        ' stays checked.
        While drSource.Read And Not frmMain.CheckBoxCancel.Checked

            statusForm.incrementCount()

            ProcessRelatedDocs(drSource, sqlDestConnection, statusForm)
        End While

        drSource.Close()

        ' Second pass: the reference direction is reversed and handled by ProcessRelatedFromDocs,
        ' which swaps the two field names.
        sourceTable = relatedDocsTable2
        cmdSource.Connection = conSrc
        cmdCount.Connection = conSrc

        cmdDest.Connection = sqlDestConnection

        cmdSource.CommandText = "SELECT DISTINCT * FROM " & sourceTable


        If (ApplicationDeployment.IsNetworkDeployed) Or (Not frmMain.chkDataTable.Checked) Then
            'The 'DataTable' checkbox is not checked then we aren't storing the items in memory in the datatable.

            cmdCount.CommandText = "SELECT COUNT(*) FROM " & sourceTable

            sourceCount = Val(cmdCount.ExecuteScalar & "")
        Else
            adapter.SelectCommand = cmdSource
            adapter.SelectCommand.CommandTimeout = 0
            dtSource.Clear()
            adapter.Fill(dtSource)

            sourceCount = dtSource.Rows.Count
        End If

        statusForm = New Status(sourceCount)

        drSource = cmdSource.executeReader

        While drSource.Read And Not frmMain.CheckBoxCancel.Checked

            statusForm.incrementCount()

            ProcessRelatedFromDocs(drSource, sqlDestConnection, statusForm)
        End While

        drSource.Close()
        cmdDest.Dispose()
        cmdSource.Dispose()

    End Sub

    ''' <summary>
    ''' Handles one source row. It finds the document by the key field and parses the free-text
    ''' reference into doc number, book and page. It then stores a link unless an equal one is
    ''' already in the destination.
    ''' </summary>
    Public Sub ProcessRelatedDocs(ByVal dataReader As Object, ByVal sqlDestconnection As SqlConnection, ByVal status As Status)
        Dim logEntries As New List(Of ConversionLog)

        Dim docId As Integer = 0
        Dim docNumber As String = String.Empty
        Dim defaultLog As New ConversionLog With {.DocNumber = "Unknown", .ConversionSection = ConversionSections.Related.ToString}
        Dim relDocID As Integer = 0

        Dim validator As New RelatedDocsValidator

        Dim gatherValues As Boolean = False

        Dim relDocInDb As RelatedDocument

        Try

            docNumber = GetDataField(dataReader, relatedDocKeyField)

            status.UpdateStatus("Converting related documents for doc# " & docNumber)

            docId = GetKeyId(sqlDestconnection, docNumber)

            ' A doc number with no destination match is skipped without a log entry.
            If docId > 0 Then

                ' Validator log entries are built from defaultLog, so from here on it carries the
                ' real number instead of "Unknown".
                defaultLog.DocNumber = docNumber
                validator.setDocID(docId)

                Dim relatedData As String = GetDataField(dataReader, relatedDataField)

                If Not String.IsNullOrWhiteSpace(relatedData) Then
                    relatedData = relatedData.Trim()

                    Dim str As String = relatedData
                    Dim relDocNumber As String = ""
                    Dim volume As String = ""
                    Dim pgnum As String = ""

                    ' With no space, the whole trimmed value is taken as the related doc number.
                    relDocNumber = relatedData

                    If str.Contains(" ") Then
                        relDocNumber = str.Substring(0, str.IndexOf(" ")).Trim
                        'check to see if the doc number stripped is less than 4 characters , a 4 year , or contains a comma
                        If relDocNumber > "9" Or relDocNumber < "1" And Len(relDocNumber) < 5 Then
                            ' Falls back to the last space-separated token; the Substring keeps
                            ' the leading space, which Trim removes.
                            relDocNumber = str.Substring(str.LastIndexOf(" ")).Trim
                            'check to see if the doc number stripped is less than 4 characters - usually a 4 year
                            If relDocNumber > "9" Or relDocNumber < "1" And Len(relDocNumber) < 5 Then
                                relDocNumber = ""
                            End If
                        End If
                    End If

                    'get the related book if it exists
                    If str.Contains("BK") And Not str.EndsWith("BK") Then
                        volume = str.Substring(str.IndexOf("BK") + 2).Trim
                    ElseIf str.Contains("VOLUME") And Not str.EndsWith("VOLUME") Then
                        ' VOLUME is tested before VOL; in the other order "VOLUME 12" would leave
                        ' "UME 12".
                        volume = str.Substring(str.IndexOf("VOLUME") + 6).Trim
                    ElseIf str.Contains("VOL") And Not str.EndsWith("VOL") Then
                        volume = str.Substring(str.IndexOf("VOL") + 3).Trim
                    End If

                    If volume.Contains(" ") Then
                        ' The guard ensures a space exists, so IndexOfAny never returns -1, and a
                        ' hyphen before the first space cuts earlier. Example: "BK 12-A 45" gives
                        ' "12-A 45", then "12". Without any space the hyphen is kept, as in
                        ' "12-A".
                        volume = volume.Substring(0, volume.IndexOfAny(New Char() {" "c, "-"c})).Trim
                    End If

                    ' A page is looked for only once a book was found, so a page with no book is
                    ' dropped.
                    If Not String.IsNullOrWhiteSpace(volume) Then
                        'get the related page if it exists
                        If str.Contains("PG") And Not str.EndsWith("PG") Then
                            ' Example: "12345 BK 100 PG 25" yields doc number "12345", book "100"
                            ' and page "25".
                            pgnum = str.Substring(str.IndexOf("PG") + 2).Trim
                        ElseIf str.Contains("P ") And Not str.EndsWith("P ") Then
                            ' IndexOf("P ") + 1 keeps the space, which Trim drops; "BK 12 P 7"
                            ' gives page "7".
                            pgnum = str.Substring(str.IndexOf("P ") + 1).Trim
                        End If
                    End If

                    If pgnum.Contains(" ") Then
                        pgnum = pgnum.Substring(0, pgnum.IndexOfAny(New Char() {" "c, "-"c})).Trim
                    End If

                    If Not String.IsNullOrWhiteSpace(relDocNumber) Then
                        If relDocNumber.EndsWith(",") Then
                            ' Only one trailing comma is removed.
                            relDocNumber = relDocNumber.Substring(0, relDocNumber.Length - 1)
                        End If
                        validator.setRelatedDocNumber(relDocNumber, True, logEntries, defaultLog) 'looking for instrument#
                        gatherValues = True
                    End If

                    'if either volume or page has a value, always store to record, even empty when the other has a value
                    If Not String.IsNullOrWhiteSpace(volume) Or Not String.IsNullOrWhiteSpace(pgnum) Then
                        validator.setRelatedBook(volume, logEntries, defaultLog) 'looking for volume
                        validator.setRelatedPage(pgnum, logEntries, defaultLog) 'looking for page
                        gatherValues = True
                    End If

                    If gatherValues Then
                        Dim doc As RelatedDocument = validator.Validate 'this validates and if valid, attaches errors to package/conversionitems for reporting

                        relDocID = GetKeyId(sqlDestconnection, doc.RelatedDocNumber)

                        ' relDocInDb is a fresh local and is still Nothing here, so this runs
                        ' whenever the related number resolves to a destination document. The link
                        ' is then kept by ID alone, and the number, book and page are blanked.
                        If relDocID > 0 AndAlso relDocInDb Is Nothing Then
                            doc.RelatedDocID = relDocID
                            doc.RelatedDocNumber = String.Empty
                            doc.RelatedBook = String.Empty
                            doc.RelatedPage = String.Empty
                        End If

                        ' The lookup runs after the blanking above, so it checks the same values
                        ' that StoreRelatedDoc would save.
                        relDocInDb = relatedDocs.GetRelatedDoc(doc.DocID.Value, relDocID, doc.RelatedDocNumber, SqlSafe(doc.RelatedBook), SqlSafe(doc.RelatedPage))
                        If relDocInDb Is Nothing Then
                            'we only want to store it if it doesn't already exist
                            relatedDocs.StoreRelatedDoc(doc)
                        End If

                    End If
                End If
            End If

        Catch ex As Exception
            ' Any failure in this record is logged and swallowed, so the caller's loop moves on to
            ' the next row.
            Dim log As New ConversionLog With {
                .DocID = docId,
                .DocNumber = docNumber,
                .OriginalValue = String.Empty,
                .NewValue = String.Empty,
                .Exception = ex.Message,
                .InnerException = String.Empty,
                .Comment = "Exception occurred writing related record",
                .ConversionSection = ConversionSections.Related.ToString,
                .Type = EventType.Exception.ToString
            }

            logEntries.Add(log)
        End Try
        ' Logs are written once per record, including validator entries gathered before an
        ' exception.
        If logEntries.Any Then
            'all log entry goes here
            ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(logEntries)
            logEntries.Clear()
        End If
    End Sub

    Public Sub ProcessRelatedFromDocs(ByVal dataReader As Object, ByVal sqlDestconnection As SqlConnection, ByVal status As Status)
        Dim logEntries As New List(Of ConversionLog)

        Dim docId As Integer = 0
        Dim docNumber As String = String.Empty
        Dim defaultLog As New ConversionLog With {.DocNumber = "Unknown", .ConversionSection = ConversionSections.Related.ToString}
        Dim relDocID As Integer = 0

        Dim validator As New RelatedDocsValidator

        Dim gatherValues As Boolean = False

        Dim relDocInDb As RelatedDocument

        Try

            ' Here the data field holds the document's own number and the key field holds the
            ' reference, the reverse of ProcessRelatedDocs.
            docNumber = GetDataField(dataReader, relatedDataField)

            status.UpdateStatus("Converting related documents for doc# " & docNumber)

            docId = GetKeyId(sqlDestconnection, docNumber)

            If docId > 0 Then

                defaultLog.DocNumber = docNumber
                validator.setDocID(docId)

                Dim relatedData As String = GetDataField(dataReader, relatedDocKeyField)

                If Not String.IsNullOrWhiteSpace(relatedData) Then
                    relatedData = relatedData.Trim()

                    Dim str As String = relatedData
                    Dim relDocNumber As String = ""
                    Dim volume As String = ""
                    Dim pgnum As String = ""

                    relDocNumber = relatedData

                    If str.Contains(" ") Then
                        relDocNumber = str.Substring(0, str.IndexOf(" ")).Trim
                        'check to see if the doc number stripped is less than 4 characters , a 4 year , or contains a comma
                        If relDocNumber > "9" Or relDocNumber < "1" And Len(relDocNumber) < 5 Then
                            relDocNumber = str.Substring(str.LastIndexOf(" ")).Trim
                            'check to see if the doc number stripped is less than 4 characters - usually a 4 year
                            If relDocNumber > "9" Or relDocNumber < "1" And Len(relDocNumber) < 5 Then
                                relDocNumber = ""
                            End If
                        End If
                    End If

                    'get the related book if it exists
                    If str.Contains("BK") And Not str.EndsWith("BK") Then
                        volume = str.Substring(str.IndexOf("BK") + 2).Trim
                    ElseIf str.Contains("VOLUME") And Not str.EndsWith("VOLUME") Then
                        volume = str.Substring(str.IndexOf("VOLUME") + 6).Trim
                    ElseIf str.Contains("VOL") And Not str.EndsWith("VOL") Then
                        volume = str.Substring(str.IndexOf("VOL") + 3).Trim
                    End If

                    If volume.Contains(" ") Then
                        volume = volume.Substring(0, volume.IndexOfAny(New Char() {" "c, "-"c})).Trim
                    End If

                    If Not String.IsNullOrWhiteSpace(volume) Then
                        'get the related page if it exists
                        If str.Contains("PG") And Not str.EndsWith("PG") Then
                            pgnum = str.Substring(str.IndexOf("PG") + 2).Trim
                        ElseIf str.Contains("P ") And Not str.EndsWith("P ") Then
                            pgnum = str.Substring(str.IndexOf("P ") + 1).Trim
                        End If
                    End If

                    If pgnum.Contains(" ") Then
                        pgnum = pgnum.Substring(0, pgnum.IndexOfAny(New Char() {" "c, "-"c})).Trim
                    End If

                    If Not String.IsNullOrWhiteSpace(relDocNumber) Then
                        If relDocNumber.EndsWith(",") Then
                            relDocNumber = relDocNumber.Substring(0, relDocNumber.Length - 1)
                        End If
                        validator.setRelatedDocNumber(relDocNumber, True, logEntries, defaultLog) 'looking for instrument#
                        gatherValues = True
                    End If

                    'if either volume or page has a value, always store to record, even empty when the other has a value
                    If Not String.IsNullOrWhiteSpace(volume) Or Not String.IsNullOrWhiteSpace(pgnum) Then
                        validator.setRelatedBook(volume, logEntries, defaultLog) 'looking for volume
                        validator.setRelatedPage(pgnum, logEntries, defaultLog) 'looking for page
                        gatherValues = True
                    End If

                    If gatherValues Then
                        Dim doc As RelatedDocument = validator.Validate 'this validates and if valid, attaches errors to package/conversionitems for reporting

                        relDocID = GetKeyId(sqlDestconnection, doc.RelatedDocNumber)

                        If relDocID > 0 AndAlso relDocInDb Is Nothing Then
                            doc.RelatedDocID = relDocID
                            doc.RelatedDocNumber = String.Empty
                            doc.RelatedBook = String.Empty
                            doc.RelatedPage = String.Empty
                        End If

                        relDocInDb = relatedDocs.GetRelatedDoc(doc.DocID.Value, relDocID, doc.RelatedDocNumber, SqlSafe(doc.RelatedBook), SqlSafe(doc.RelatedPage))
                        If relDocInDb Is Nothing Then
                            'we only want to store it if it doesn't already exist
                            relatedDocs.StoreRelatedDoc(doc)
                        End If

                    End If
                End If
            End If

        Catch ex As Exception
            Dim log As New ConversionLog With {
                .DocID = docId,
                .DocNumber = docNumber,
                .OriginalValue = String.Empty,
                .NewValue = String.Empty,
                .Exception = ex.Message,
                .InnerException = String.Empty,
                .Comment = "Exception occurred writing related record",
                .ConversionSection = ConversionSections.Related.ToString,
                .Type = EventType.Exception.ToString
            }

            logEntries.Add(log)
        End Try
        If logEntries.Any Then
            'all log entry goes here
            ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(logEntries)
            logEntries.Clear()
        End If
    End Sub
End Module
