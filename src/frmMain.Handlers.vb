Imports System.IO
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports BeldaVia.ZENRATORImaging

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Clears the historical index, titles and military discharge table and field names to empty
    ''' strings.
    ''' </summary>
    Public Sub setODBCOtherVariables()
        ' These are form-level fields, so clearing them here affects every later reader. The first
        ' three hold table names, and the sHI fields hold historical index column names; each
        ' stays empty until something assigns it again.
        militaryDischargeTable = ""
        titlesTable = ""
        historicalIndexTable = ""
        sHIListingNameFromField = ""
        sHIListingNameToField = ""
        sHIImagePathField = ""
        sHIFileNameField = ""
        sHIPageNumberField = ""
        sHIParentField = ""
    End Sub

    Private Sub txtDestDatabase_Leave(sender As Object, e As System.EventArgs) Handles txtDestDatabase.Leave
        Try

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' dlgFolder is the same dialog instance used by the log folder and destination image buttons,
    ''' so it keeps the folder last chosen through any of them. Cancel leaves txtSrcImages
    ''' unchanged.
    ''' </summary>
    Private Sub btnImageBrowse_Click(sender As System.Object, e As System.EventArgs) Handles btnImageBrowse.Click
        If dlgFolder.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtSrcImages.Text = dlgFolder.SelectedPath
        End If
    End Sub

    Private Sub RadioButton1_CheckedChanged(sender As System.Object, e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Every report opens its own connection to the destination server and database typed on the
    ''' form, using Windows authentication. Example: "SQL01" and "Records" give "Data
    ''' Source=SQL01;Initial Catalog=Records;Integrated Security=SSPI;".
    ''' </summary>
    Sub CreateDocCountReport()
        ' Each call creates its own connection and disposes it in the Finally block, so nothing is
        ' shared with the other reports or with a conversion run.
        Dim sqlCon As New SqlClient.SqlConnection
        Dim destServer As String = txtDestSql.Text
        Dim destDB As String = txtDestDatabase.Text
        Dim logFolder As String = txtLogFolder.Text

        sqlCon.ConnectionString = Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", destDB), "[server]", destServer)
        ' Open runs before the wait cursor is set, so a connection failure leaves the cursor
        ' unchanged.
        sqlCon.Open()

        Me.Cursor = Cursors.WaitCursor
        ' Only the report itself sits inside the Try. An exception from it still restores the
        ' cursor and closes the connection, then propagates to the menu handler, which does not
        ' catch it.
        Try

            ' The queries run first and the file is written last. A log folder that does not exist
            ' makes File.WriteAllLines throw only after all the counting is done, and an existing
            ' DocCountReport.txt is replaced.
            GlobalMethods.DoDocCountsReport(sqlCon, logFolder)

        Finally
            Me.Cursor = Cursors.Default


            ' The connection is not in a Using block, so Dispose follows Close to release it on
            ' both the normal path and the exception path.
            sqlCon.Close()
            sqlCon.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' This follows the same open, report, close sequence as CreateDocCountReport; only the report
    ''' routine differs.
    ''' </summary>
    Sub CreateMarriageLicenseReport()
        Dim sqlCon As New SqlClient.SqlConnection
        Dim destServer As String = txtDestSql.Text
        Dim destDB As String = txtDestDatabase.Text
        Dim logFolder As String = txtLogFolder.Text

        sqlCon.ConnectionString = Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", destDB), "[server]", destServer)
        sqlCon.Open()

        Me.Cursor = Cursors.WaitCursor
        Try

            ' The report lists every license whose party count is not two. That includes licenses
            ' with no parties, which the LEFT JOIN counts as 0.
            GlobalMethods.DoMarriageLicenseBalanceReport(sqlCon, logFolder)

        Finally
            Me.Cursor = Cursors.Default

            sqlCon.Close()
            sqlCon.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' This follows the same open, report, close sequence as the other report methods.
    ''' </summary>
    Sub CreateTitlesReport()
        Dim sqlCon As New SqlClient.SqlConnection
        Dim destServer As String = txtDestSql.Text
        Dim destDB As String = txtDestDatabase.Text
        Dim logFolder As String = txtLogFolder.Text

        sqlCon.ConnectionString = Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", destDB), "[server]", destServer)
        sqlCon.Open()

        Me.Cursor = Cursors.WaitCursor
        Try

            ' Title numbers found on only one side of Titles and Documents are listed. Documents
            ' with a NULL or empty title number are left out of both the count and the list.
            GlobalMethods.DoTitlesBalancingReport(sqlCon, logFolder)

        Finally
            Me.Cursor = Cursors.Default

            sqlCon.Close()
            sqlCon.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' This method serves both the Reports and Balancing report menu entries.
    ''' </summary>
    Sub CreateConversionReport()
        Dim sqlCon As New SqlClient.SqlConnection
        Dim destServer As String = txtDestSql.Text
        Dim destDB As String = txtDestDatabase.Text
        Dim logFolder As String = txtLogFolder.Text

        sqlCon.ConnectionString = Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", destDB), "[server]", destServer)
        sqlCon.Open()

        Me.Cursor = Cursors.WaitCursor
        Try


            ' With a total of 0, UpdateStatus shows its messages without an "n of total" suffix.
            ' The incrementCount calls made per log entry therefore change nothing that is
            ' displayed.
            Dim status As New Status(0)
            ' Status writes straight to frmMain.lblStatus, so progress text appears on this form
            ' while the report runs.
            GlobalMethods.DoConversionReport(sqlCon, logFolder, status)

        Finally
            Me.Cursor = Cursors.Default


            sqlCon.Close()
            sqlCon.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' No log folder is read here, because the results go into the ConvReviewMissingDocsDB table
    ''' instead of a file.
    ''' </summary>
    Sub FindDocsWithoutImages()
        Dim sqlCon As New SqlClient.SqlConnection
        Dim destServer As String = txtDestSql.Text
        Dim destDB As String = txtDestDatabase.Text

        sqlCon.ConnectionString = Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", destDB), "[server]", destServer)
        sqlCon.Open()

        ' Points ConversionStorage.DataController at the same server and database, so lookups
        ' through that controller during the search hit the database being checked.
        ConversionStorage.DataController.CreateConnectionString(destServer, destDB)

        Me.Cursor = Cursors.WaitCursor
        Try
            ' A total of 0 makes each per-document message show without a running count.
            Dim status As New Status(0)

            ' The routine empties ConvReviewMissingDocsDB and then inserts one row per document
            ' without images. There is no transaction, so each insert stands on its own, and an
            ' exception partway through leaves the rows inserted so far in place.
            GlobalMethods.FindDocumentsWithoutImages(sqlCon, status)

        Finally
            Me.Cursor = Cursors.Default

            sqlCon.Close()
            sqlCon.Dispose()
        End Try

    End Sub

    Private Sub btnTest_Click(sender As System.Object, e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Both Exit menu entries close this form the same way.
    ''' </summary>
    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Both Save server settings entries call the same SaveSettings.
    ''' </summary>
    Private Sub SaveServerSettingsToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles SaveServerSettingsToolStripMenuItem.Click
        SaveSettings()
    End Sub

    ''' <summary>
    ''' The source and destination checks run the same SQL Server test, each with its own pair of
    ''' text boxes.
    ''' </summary>
    Private Sub CheckSourceToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles CheckSourceToolStripMenuItem.Click
        CheckConnection(txtSrcServer.Text, txtSrcData.Text)
    End Sub


    Private Sub CheckDestinationToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles CheckDestinationToolStripMenuItem.Click
        CheckConnection(txtDestSql.Text, txtDestDatabase.Text)
    End Sub

    ''' <summary>
    ''' The Reports and Balancing report entries both produce ConversionReport.txt.
    ''' </summary>
    Private Sub ReportsToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles ReportsToolStripMenuItem.Click
        CreateConversionReport()
    End Sub

    Private Sub radSrc_CheckedChanged(sender As Object, e As System.EventArgs)

    End Sub

    Private Sub ViewConversionLogToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles ViewConversionLogToolStripMenuItem.Click
        ' This entry gives the log form only the server and database names. The other view-log
        ' entry also hands it GlobalMethods.SharedConnection.
        Using logForm As New Conversions.frmLog With {.ServerName = txtDestSql.Text, .DatabaseName = txtDestDatabase.Text}
            logForm.ShowDialog()
        End Using
    End Sub


    ''' <summary>
    ''' Normalizes whatever date text was typed once focus leaves the box.
    ''' </summary>
    Private Sub txtDate_Leave(sender As Object, e As System.EventArgs) Handles txtDate.Leave
        txtDate.Text = GlobalMethods.AutoFormatDate(txtDate.Text)
    End Sub

    Private Sub txtDate_TextChanged(sender As Object, e As System.EventArgs) Handles txtDate.TextChanged

    End Sub

    Private Sub ViewConversionLogToolStripMenuItem1_Click(sender As Object, e As System.EventArgs) Handles ViewConversionLogToolStripMenuItem1.Click
        ' Unlike the other view-log entry, this one hands the form GlobalMethods.SharedConnection
        ' rather than only the names. The form then works with that connection in whatever state
        ' it is in.
        Dim logForm As New Conversions.frmLog
        logForm.ServerName = txtDestSql.Text
        logForm.DatabaseName = txtDestDatabase.Text
        logForm.con = GlobalMethods.SharedConnection
        logForm.ShowDialog()
        ' Dispose is called explicitly because a form shown with ShowDialog is hidden, not
        ' disposed, when it closes.
        logForm.Dispose()
    End Sub

    Private Sub CheckSourceToolStripMenuItem1_Click(sender As Object, e As System.EventArgs) Handles CheckSourceToolStripMenuItem1.Click
        CheckConnection(txtSrcServer.Text, txtSrcData.Text)
    End Sub

    Private Sub CheckDestinationToolStripMenuItem1_Click(sender As Object, e As System.EventArgs) Handles CheckDestinationToolStripMenuItem1.Click
        CheckConnection(txtDestSql.Text, txtDestDatabase.Text)
    End Sub

    ''' <summary>
    ''' Serves both the source and destination checks. Any exception
    ''' from Open is reported as "not found", and its details are not shown.
    ''' </summary>
    Private Sub CheckConnection(serverName As String, databaseName As String)

        ' bErr starts as False and is set only by the Catch, so the success message depends solely
        ' on whether Open or Close threw.
        Dim bErr As Boolean
        Dim con As New SqlConnection
        con.ConnectionString = Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", databaseName), "[server]", serverName)

        Try
            ' The connection is opened and closed at once; no query runs, so only the ability to
            ' log in to that database is tested.
            con.Open()
            con.Close()
        Catch ex As Exception
            bErr = True
        End Try

        If bErr Then
            MessageBox.Show(String.Format("Could not connect to database {0}\{1}", serverName, databaseName), "Database or server not found", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MessageBox.Show("Successfully connected to database", "Connection successful", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    Private Sub SaveServerSettingsToolStripMenuItem1_Click(sender As Object, e As System.EventArgs) Handles SaveServerSettingsToolStripMenuItem1.Click
        SaveSettings()
    End Sub

    Private Sub BalancingReportToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles BalancingReportToolStripMenuItem.Click
        CreateConversionReport()
    End Sub

    Private Sub ExitToolStripMenuItem1_Click(sender As Object, e As System.EventArgs) Handles ExitToolStripMenuItem1.Click
        Me.Close()
    End Sub

    Private Sub btnFile_Click(sender As System.Object, e As System.EventArgs) Handles btnFile.Click
        If dlgFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' SafeFileName holds only the file name, without its folder.
            txtDataFile.Text = dlgFile.SafeFileName
        End If
    End Sub

    ''' <summary>
    ''' The folder chosen here is where the report files, ConversionLog.txt and TruncationSQL.txt
    ''' are written.
    ''' </summary>
    Private Sub btnLog_Click_1(sender As System.Object, e As System.EventArgs) Handles btnLog.Click
        If dlgFolder.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtLogFolder.Text = dlgFolder.SelectedPath
        End If
    End Sub

    Private Sub btnDestImage_Click(sender As System.Object, e As System.EventArgs) Handles btnDestImage.Click
        If dlgFolder.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtDestImages.Text = dlgFolder.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Each list is read from the destination database, so all three are skipped while no database
    ''' name is entered.
    ''' </summary>
    Private Sub ButtonRefreshConnection_Click(sender As System.Object, e As System.EventArgs) Handles ButtonRefreshConnection.Click
        ' Each loader clears its combo box before filling it, so pressing refresh repeatedly does
        ' not duplicate entries.
        If txtDestDatabase.Text <> "" Then
            LoadDepartments()
        End If
        If txtDestDatabase.Text <> "" Then
            LoadInstruments()
        End If
        If txtDestDatabase.Text <> "" Then
            LoadImageDepartmentList()
        End If
    End Sub

    Private Sub DocCountReportToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles DocCountReportToolStripMenuItem.Click
        CreateDocCountReport()
    End Sub

    Private Sub MarriageLicenseReportToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles MarriageLicenseReportToolStripMenuItem.Click
        CreateMarriageLicenseReport()
    End Sub

    Private Sub TitlesReportToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles TitlesReportToolStripMenuItem.Click
        CreateTitlesReport()
    End Sub

    Private Sub miDocsWithoutImages_Click(sender As Object, e As System.EventArgs) Handles miDocsWithoutImages.Click
        FindDocsWithoutImages()
    End Sub

    Private Sub TabPage2_Click(sender As System.Object, e As System.EventArgs) Handles TabPage2.Click

    End Sub

    Private Sub Label8_Click(sender As System.Object, e As System.EventArgs) Handles Label8.Click

    End Sub


    ''' <summary>
    ''' Clears the converted data from the destination database. The whole script is sent as one
    ''' batch inside one transaction, so a failure rolls everything back, including the TRUNCATE
    ''' statements.
    ''' </summary>
    Private Sub ToolStripMenuItemDoTruncate_Click(sender As Object, e As System.EventArgs) Handles ToolStripMenuItemDoTruncate.Click
        Dim destServer As String = txtDestSql.Text
        Dim destDB As String = txtDestDatabase.Text
        Dim sConnection As String = Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", destDB), "[server]", destServer)
        Dim bAborted As Boolean
        Dim sqlCon As New SqlConnection
        sqlCon.ConnectionString = sConnection
        ' Open is outside the Try, so an unreachable server throws out of this handler before any
        ' transaction exists. No message box or rollback is involved in that case.
        sqlCon.Open()

        ' CreateCommand already binds the connection. Assigning Transaction is required because
        ' SqlClient refuses to run a command on a connection with a pending local transaction
        ' unless the command is enlisted in it.
        Dim sqlComm As SqlCommand = sqlCon.CreateCommand
        Dim sqlTran As SqlTransaction = sqlCon.BeginTransaction

        sqlComm.Connection = sqlCon
        sqlComm.Transaction = sqlTran

        Try
            ' TRUNCATE is refused on a table that a foreign key references. That is why
            ' FK_PrintQueueItems_Documents is dropped before Documents is truncated. It is
            ' re-added WITH CHECK only after PrintQueueItems is empty, so validating the existing
            ' rows cannot fail. The DELETE plus RESEED 0 pairs empty a table and restart its
            ' identity at 1. Keep this list in step with the script written by
            ' ToolStripMenuItemViewTruncateCommand_Click.
            sqlComm.CommandText = "TRUNCATE TABLE [AssessorNumbers] " & _
"TRUNCATE TABLE [AutoIndexEntryLocations] " & _
"TRUNCATE TABLE [AutoIndexFieldEntries] " & _
"TRUNCATE TABLE [AutoIndexPrompts] " & _
"TRUNCATE TABLE [BirthAndDeath] " & _
"TRUNCATE TABLE [BusinessRegistrationOwners] " & _
"TRUNCATE TABLE [BusinessRegistrations] " & _
"TRUNCATE TABLE [Checkouts] " & _
"TRUNCATE TABLE [Collateral] " & _
"TRUNCATE TABLE [ConcealedPistolLicenses] " & _
"TRUNCATE TABLE [CustomFieldValues] " & _
"TRUNCATE TABLE [DocClasses] " & _
"TRUNCATE TABLE [DocInstruments] " & _
"TRUNCATE TABLE [DocumentCheckout] " & _
"TRUNCATE TABLE [ePackageDocuments] " & _
"TRUNCATE TABLE [ePackageDocumentTaxes] " & _
"TRUNCATE TABLE [eRecording] " & _
"TRUNCATE TABLE [EventLog] " & _
"TRUNCATE TABLE [EventLogReceiptDetails] " & _
"TRUNCATE TABLE [Images] " & _
"TRUNCATE TABLE [Legals] " & _
"TRUNCATE TABLE [MarriageWitnesses] " & _
"TRUNCATE TABLE [MarriagePartyRaces] " & _
"TRUNCATE TABLE [MarriagePartyParents] " & _
"TRUNCATE TABLE [MarriageLicenses] " & _
"TRUNCATE TABLE [Parties] " & _
"TRUNCATE TABLE [PartyAddresses] " & _
"TRUNCATE TABLE [PT55] " & _
"TRUNCATE TABLE [ReceiptItems] " & _
"TRUNCATE TABLE [ReceiptItemReturnTos] " & _
"TRUNCATE TABLE [ReceiptInputs] " & _
"TRUNCATE TABLE [RecordSyncQueue] " & _
"TRUNCATE TABLE [RelatedDocs] " & _
"TRUNCATE TABLE [TitlesEventLog] " & _
"TRUNCATE TABLE [Titles] " & _
"TRUNCATE TABLE [TitleLiens] " & _
"TRUNCATE TABLE [TorrensCertificates] " & _
"TRUNCATE TABLE [TorrensMemorials] " & _
"TRUNCATE TABLE [TorrensTransfers] " & _
"TRUNCATE TABLE [Transactions] " & _
"TRUNCATE TABLE [UserPrints] " & _
"DELETE FROM [MarriageParties] " & _
"DBCC CHECKIDENT('MarriageParties', RESEED, 0) " & _
"ALTER TABLE [PrintQueueItems] DROP CONSTRAINT FK_PrintQueueItems_Documents " & _
"TRUNCATE TABLE [PrintQueueItems] " & _
"TRUNCATE TABLE [Documents] " & _
"ALTER TABLE [dbo].[PrintQueueItems] WITH CHECK ADD CONSTRAINT [FK_PrintQueueItems_Documents] FOREIGN KEY([DocumentID]) " & _
"REFERENCES [dbo].[Documents] ([DocID]) " & _
"ALTER TABLE [dbo].[PrintQueueItems] CHECK CONSTRAINT [FK_PrintQueueItems_Documents] " & _
"DELETE FROM [PrintQueue] " & _
"DBCC CHECKIDENT('PrintQueue', RESEED, 0) " & _
"DELETE FROM [Receipts] " & _
"DBCC CHECKIDENT('Receipts', RESEED, 0) " & _
"TRUNCATE TABLE [Conversionlog] " & _
"TRUNCATE TABLE [Conversionkey] " & _
"TRUNCATE TABLE [ConvReviewMissingDocsDB]"

            ' An error in any statement surfaces here as an exception, and the catch below rolls
            ' back the whole transaction.
            sqlComm.ExecuteNonQuery()
            ' On success the connection is closed here; on failure, the Catch closes it after the
            ' rollback.
            sqlTran.Commit()
            sqlCon.Close()
        Catch ex As Exception
            ' This flag suppresses the success message below. The error has already been shown
            ' here.
            bAborted = True
            ' ex.ToString includes the exception type and stack trace along with the message, so
            ' the dialog can be long.
            MessageBox.Show(String.Format("Exception occured while truncating documents: {0}", ex.ToString), _
                            "Truncation failed", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Try
                ' Rollback can itself throw, for example when the transaction is no longer active.
                ' The nested Try shows that as a separate message and still reaches the Close
                ' below.
                sqlTran.Rollback()
            Catch ex2 As Exception
                MessageBox.Show(String.Format("Exception occured while rolling back transaction: {0}", ex2.ToString), _
                            "Rollback failed", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            sqlCon.Close()
        End Try

        ' The success message appears only when neither the batch nor the commit threw.
        If Not bAborted Then
            MessageBox.Show("Documents have been truncated", "Truncation successful", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    ''' <summary>
    ''' Writes the same clearing script, one statement per line, to TruncationSQL.txt in the log
    ''' folder for review. The script is not run.
    ''' </summary>
    Private Sub ToolStripMenuItemViewTruncateCommand_Click(sender As Object, e As System.EventArgs) Handles ToolStripMenuItemViewTruncateCommand.Click
        ' A blank, whitespace-only or missing folder is rejected before any file is created.
        If String.IsNullOrWhiteSpace(txtLogFolder.Text) OrElse Directory.Exists(txtLogFolder.Text) = False Then
            ' The script file is only written when the folder already exists; no folder is
            ' created.
            MessageBox.Show(Me, "Please select a log folder destination server.", "No log folder selected", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            Dim sFileName As String = String.Format("{0}\TruncationSQL.txt", txtLogFolder.Text)
            ' FileMode.Create overwrites a TruncationSQL.txt left by an earlier run.
            Dim fs As New FileStream(sFileName, FileMode.Create)
            Dim sw As New StreamWriter(fs)
            ' These are the same statements in the same order as the executed batch, separated by
            ' Environment.NewLine. The ADD CONSTRAINT statement keeps its FOREIGN KEY and
            ' REFERENCES parts on one line so it reads as a single statement.
            Dim sTruncate As String = "TRUNCATE TABLE [AssessorNumbers] " & Environment.NewLine & _
"TRUNCATE TABLE [AutoIndexEntryLocations] " & Environment.NewLine & _
"TRUNCATE TABLE [AutoIndexFieldEntries] " & Environment.NewLine & _
"TRUNCATE TABLE [AutoIndexPrompts] " & Environment.NewLine & _
"TRUNCATE TABLE [BirthAndDeath] " & Environment.NewLine & _
"TRUNCATE TABLE [BusinessRegistrationOwners] " & Environment.NewLine & _
"TRUNCATE TABLE [BusinessRegistrations] " & Environment.NewLine & _
"TRUNCATE TABLE [Checkouts] " & Environment.NewLine & _
"TRUNCATE TABLE [Collateral] " & Environment.NewLine & _
"TRUNCATE TABLE [ConcealedPistolLicenses] " & Environment.NewLine & _
"TRUNCATE TABLE [CustomFieldValues] " & Environment.NewLine & _
"TRUNCATE TABLE [DocClasses] " & Environment.NewLine & _
"TRUNCATE TABLE [DocInstruments] " & Environment.NewLine & _
"TRUNCATE TABLE [DocumentCheckout] " & Environment.NewLine & _
"TRUNCATE TABLE [ePackageDocuments] " & Environment.NewLine & _
"TRUNCATE TABLE [ePackageDocumentTaxes] " & Environment.NewLine & _
"TRUNCATE TABLE [eRecording] " & Environment.NewLine & _
"TRUNCATE TABLE [EventLog] " & Environment.NewLine & _
"TRUNCATE TABLE [EventLogReceiptDetails] " & Environment.NewLine & _
"TRUNCATE TABLE [Images] " & Environment.NewLine & _
"TRUNCATE TABLE [Legals] " & Environment.NewLine & _
"TRUNCATE TABLE [MarriageWitnesses] " & Environment.NewLine & _
"TRUNCATE TABLE [MarriagePartyRaces] " & Environment.NewLine & _
"TRUNCATE TABLE [MarriagePartyParents] " & Environment.NewLine & _
"TRUNCATE TABLE [MarriageLicenses] " & Environment.NewLine & _
"TRUNCATE TABLE [Parties] " & Environment.NewLine & _
"TRUNCATE TABLE [PartyAddresses] " & Environment.NewLine & _
"TRUNCATE TABLE [PT55] " & Environment.NewLine & _
"TRUNCATE TABLE [ReceiptItems] " & Environment.NewLine & _
"TRUNCATE TABLE [ReceiptItemReturnTos] " & Environment.NewLine & _
"TRUNCATE TABLE [ReceiptInputs] " & Environment.NewLine & _
"TRUNCATE TABLE [RecordSyncQueue] " & Environment.NewLine & _
"TRUNCATE TABLE [RelatedDocs] " & Environment.NewLine & _
"TRUNCATE TABLE [TitlesEventLog] " & Environment.NewLine & _
"TRUNCATE TABLE [Titles] " & Environment.NewLine & _
"TRUNCATE TABLE [TitleLiens] " & Environment.NewLine & _
"TRUNCATE TABLE [TorrensCertificates] " & Environment.NewLine & _
"TRUNCATE TABLE [TorrensMemorials] " & Environment.NewLine & _
"TRUNCATE TABLE [TorrensTransfers] " & Environment.NewLine & _
"TRUNCATE TABLE [Transactions] " & Environment.NewLine & _
"TRUNCATE TABLE [UserPrints] " & Environment.NewLine & _
"DELETE FROM [MarriageParties] " & Environment.NewLine & _
"DBCC CHECKIDENT('MarriageParties', RESEED, 0) " & Environment.NewLine & _
"ALTER TABLE [PrintQueueItems] DROP CONSTRAINT FK_PrintQueueItems_Documents " & Environment.NewLine & _
"TRUNCATE TABLE [PrintQueueItems] " & Environment.NewLine & _
"TRUNCATE TABLE [Documents] " & Environment.NewLine & _
"ALTER TABLE [dbo].[PrintQueueItems] WITH CHECK ADD CONSTRAINT [FK_PrintQueueItems_Documents] FOREIGN KEY([DocumentID]) " & _
"REFERENCES [dbo].[Documents] ([DocID]) " & Environment.NewLine & _
"ALTER TABLE [dbo].[PrintQueueItems] CHECK CONSTRAINT [FK_PrintQueueItems_Documents] " & Environment.NewLine & _
"DELETE FROM [PrintQueue] " & Environment.NewLine & _
"DBCC CHECKIDENT('PrintQueue', RESEED, 0) " & Environment.NewLine & _
"DELETE FROM [Receipts] " & Environment.NewLine & _
"DBCC CHECKIDENT('Receipts', RESEED, 0) " & Environment.NewLine & _
"TRUNCATE TABLE [ConversionLog] " & Environment.NewLine & _
"TRUNCATE TABLE [ConversionKey] " & Environment.NewLine & _
"TRUNCATE TABLE [ConvReviewMissingDocsDB]"

            ' The FileStream was just opened with FileMode.Create, which grants write access, so
            ' this check holds whenever the constructor succeeded.
            If (fs.CanWrite) Then
                sw.WriteLine(sTruncate)
            End If

            ' Closing the StreamWriter also closes fs, so the file is complete and unlocked before
            ' another program is asked to open it.
            sw.Flush()
            sw.Close()
            ' Starting a .txt path opens it in the program Windows associates with that extension.
            ' Mono does not hand a document on to xdg-open itself, so there the file goes to it directly.
            If Type.GetType("Mono.Runtime") IsNot Nothing Then
                ' The path is wrapped in quotes so a folder name containing spaces reaches
                ' xdg-open as one argument.
                System.Diagnostics.Process.Start("xdg-open", """" & Path.Combine(txtLogFolder.Text, "TruncationSQL.txt") & """")
            Else
                System.Diagnostics.Process.Start(sFileName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores the saved server, database and folder boxes, presets the source provider and the
    ''' data mode, and shows the program version.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' These boxes mirror the settings written by SaveSettings, one setting per box.
        txtSrcServer.Text = My.Settings.SrcServer
        txtSrcData.Text = My.Settings.SrcData
        txtSrcFiles.Text = My.Settings.SrcFiles
        txtSrcImages.Text = My.Settings.SrcImages
        txtSrcImageServer.Text = My.Settings.SrcImageServer
        txtImageSource.Text = My.Settings.ImageSource
        txtDestSql.Text = My.Settings.DestSql
        txtDestDatabase.Text = My.Settings.DestDatabase
        txtDestImages.Text = My.Settings.DestImages
        txtSharedServer.Text = My.Settings.SharedServer
        txtLogFolder.Text = My.Settings.LogFolder
        ' btnConvert_Click reads radDb.Checked to choose the OLE DB source and otherwise uses the
        ' ODBC text driver, so these two constants decide the source selected at start-up.
        radTxt.Checked = USE_SOURCE_TEXT_FILE
        radDb.Checked = USE_SOURCE_DATABASE
        radAddDocs.Checked = True
        ' The version shown comes from the assembly's version information.
        lblVersion.Text = "Version " & My.Application.Info.Version.ToString
    End Sub

    ''' <summary>
    ''' Stores the server, database and folder boxes in the user settings, so the next start shows them.
    ''' </summary>
    Public Sub SaveSettings()
        ' The assignments only change the in-memory settings; Save below persists them for the
        ' next start.
        My.Settings.SrcServer = txtSrcServer.Text
        My.Settings.SrcData = txtSrcData.Text
        My.Settings.SrcFiles = txtSrcFiles.Text
        My.Settings.SrcImages = txtSrcImages.Text
        My.Settings.SrcImageServer = txtSrcImageServer.Text
        My.Settings.ImageSource = txtImageSource.Text
        My.Settings.DestSql = txtDestSql.Text
        My.Settings.DestDatabase = txtDestDatabase.Text
        My.Settings.DestImages = txtDestImages.Text
        My.Settings.SharedServer = txtSharedServer.Text
        My.Settings.LogFolder = txtLogFolder.Text
        ' Without this call, the values would be lost when the program exits.
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Appends a time-stamped line to ConversionLog.txt in the log folder (no file while no existing
    ''' folder is typed) and shows the message on lblStatus.
    ''' </summary>
    Public Sub WriteLogEntry(message As String)
        ' Directory.Exists returns False for an empty or invalid path, so a blank log folder box
        ' produces no exception, only a skipped write.
        If Directory.Exists(txtLogFolder.Text) Then
            ' Each line is the local time in yyyy-MM-dd HH:mm:ss form, a space, and the message,
            ' appended to any earlier content of the file.
            File.AppendAllText(Path.Combine(txtLogFolder.Text, "ConversionLog.txt"), String.Format("{0:yyyy-MM-dd HH:mm:ss} {1}{2}", Now, message, Environment.NewLine))
        End If
        lblStatus.Text = message
        ' Refresh repaints the label immediately, which matters when this is called from a long
        ' loop running on the UI thread.
        lblStatus.Refresh()
    End Sub

    ''' <summary>
    ''' Lists the destination's department names in cboDepartments.
    ''' </summary>
    Public Sub LoadDepartments()
        FillFromDestination(cboDepartments, "SELECT Name FROM Departments ORDER BY Name")
    End Sub

    ''' <summary>
    ''' Lists the destination's instrument names in cboInstruments.
    ''' </summary>
    Public Sub LoadInstruments()
        FillFromDestination(cboInstruments, "SELECT Name FROM Instruments ORDER BY Name")
    End Sub

    ''' <summary>
    ''' Lists the destination's department names in cboDeptImageList.
    ''' </summary>
    Public Sub LoadImageDepartmentList()
        FillFromDestination(cboDeptImageList, "SELECT Name FROM Departments ORDER BY Name")
    End Sub

    ''' <summary>
    ''' Database names are read from the form at each call, so the list always reflects the boxes as
    ''' they are now.
    ''' </summary>
    Private Sub FillFromDestination(cboList As ComboBox, sql As String)
        Dim destServer As String = txtDestSql.Text
        Dim destDB As String = txtDestDatabase.Text

        ' The list is cleared before connecting, so a failed Open leaves it empty, and the
        ' exception propagates to the caller.
        cboList.Items.Clear()
        Using sqlCon As New SqlConnection(Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", destDB), "[server]", destServer))
            sqlCon.Open()
            Using sqlComm As New SqlCommand(sql, sqlCon)
                Using reader As SqlDataReader = sqlComm.ExecuteReader()
                    While reader.Read()
                        ' ToString turns a NULL Name into an empty entry rather than throwing.
                        cboList.Items.Add(reader("Name").ToString)
                    End While
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Runs the ticked conversion areas in order from the source chosen by radDb/radTxt into the
    ''' destination typed on the form. An area that throws is logged and the next one runs; ticking
    ''' Cancel stops the run after the current area.
    ''' </summary>
    Private Sub btnConvert_Click(sender As System.Object, e As System.EventArgs) Handles btnConvert.Click
        Dim destServer As String = txtDestSql.Text
        Dim destDB As String = txtDestDatabase.Text
        Dim sqlDestConnection As New SqlConnection(Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", destDB), "[server]", destServer))
        ' conSrc is typed Object so it can hold either an OleDbConnection or an OdbcConnection.
        ' The Open and Close calls on it are late-bound, and it is passed to every area routine as
        ' Object.
        Dim conSrc As Object = Nothing
        ' sOpening names the side being opened, so the failure message says whether the
        ' destination or the source failed. It switches to "source" only after the destination has
        ' opened.
        Dim sOpening As String = "destination"
        Dim bOpened As Boolean
        Dim sMessage As String

        ' Cancel is cleared first so a tick left from an earlier run does not stop this one before
        ' it starts.
        CheckBoxCancel.Checked = False
        Me.Cursor = Cursors.WaitCursor
        Try
            sqlDestConnection.Open()
            ' ConversionStorage.DataController is pointed at the same destination before any area
            ' runs.
            ConversionStorage.DataController.CreateConnectionString(destServer, destDB)
            sOpening = "source"
            If radDb.Checked Then
                ' Only the OLE DB path fills these variable sets; the text file path calls
                ' SetODBCVariables instead.
                SetOLEMarriageVariables()
                SetOLEBirthVariables()
                SetOLEDeathVariables()
                SetOLEBrandVariables()
                SetOLEOtherVariables()
                ' Mono's OleDbConnection throws "OleDb is not implemented" and its finalizer throws again,
                ' which would end the process, so under Mono none is created.
                If Type.GetType("Mono.Runtime") IsNot Nothing Then Throw New NotImplementedException("OleDb is not implemented.")
                ' For example, a source server box holding "SRC" and a database box holding "Old"
                ' give "Provider=SQLOLEDB;Data Source=SRC;Initial Catalog=Old;Integrated
                ' Security=SSPI;".
                conSrc = New OleDb.OleDbConnection(String.Format("Provider=SQLOLEDB;Data Source={0};Initial Catalog={1};Integrated Security=SSPI;", txtSrcServer.Text, txtSrcData.Text))
            Else
                SetODBCVariables()
                ' The doubled braces in the format string produce literal braces, giving
                ' "Driver={Microsoft Text Driver (*.txt; *.csv)};Dbq=" followed by the folder in
                ' txtSrcFiles. Files in that folder with the listed extensions act as tables.
                conSrc = New OdbcConnection(String.Format("Driver={{Microsoft Text Driver (*.txt; *.csv)}};Dbq={0};Extensions=asc,csv,tab,txt;", txtSrcFiles.Text))
            End If
            ' A failure to open either kind of source is caught below, with sOpening set to
            ' "source".
            conSrc.Open()
            ' bOpened becomes True only when both connections are open. It gates the area loop and
            ' the closing message.
            bOpened = True
        Catch ex As Exception
            sMessage = String.Format("Could not open the {0}: {1}", sOpening, ex.Message)
            WriteLogEntry(sMessage)
            ' The cursor is reset before the message box so the dialog is not shown under a wait
            ' cursor.
            Me.Cursor = Cursors.Default
            MessageBox.Show(sMessage, "Connection failed", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        If bOpened Then
            ' chkAreas and areaRoutines are parallel arrays of ten entries each; index i of one
            ' pairs with index i of the other. Adding, removing or reordering an area means
            ' changing both arrays at the same position, and the array order is the order in which
            ' areas run.
            Dim chkAreas As CheckBox() = {chkInst, chkUpdateInstruments, chkSubdiv, chkCust, chkDocs, chkSubDivLegal, chkTownshipLegal, chkPropLegal, chkLegalRemarks, chkRelated}
            ' The chkDocs slot decides at call time: when cboDepartments reads MARRIAGE_DEPT_NAME,
            ' it runs ConvertMarriageLicenses instead of ConvertDocuments.
            Dim areaRoutines As Action(Of Object, SqlConnection)() = {AddressOf ConvertInstruments, AddressOf UpdateInstruments, AddressOf ConvertSubdivisions, AddressOf ConvertCustomers,
                Sub(src, dest) If cboDepartments.Text = MARRIAGE_DEPT_NAME Then ConvertMarriageLicenses(src, dest) Else ConvertDocuments(src, dest),
                AddressOf ConvertSubDivisionLegals, AddressOf ConvertTownshipLegals, AddressOf ConvertPropertyLegals, AddressOf ConvertLegalRemarks, AddressOf ConvertRelatedDocs}
            For i As Integer = 0 To chkAreas.Length - 1
                ' Cancel is checked only between areas. A tick made while an area runs registers
                ' through Application.DoEvents in Status.UpdateStatus and takes effect before the
                ' next area.
                If CheckBoxCancel.Checked Then Exit For
                If chkAreas(i).Checked Then
                    Try
                        areaRoutines(i)(conSrc, sqlDestConnection)
                    Catch ex As Exception
                        ' The log line names the area by its check box text, and the loop goes on
                        ' with the next ticked area.
                        WriteLogEntry(String.Format("{0} failed: {1}", chkAreas(i).Text, ex.Message))
                    End Try
                End If
            Next
        End If

        ' conSrc is Nothing when the failure came before it was created, such as a destination
        ' that would not open or the OleDb refusal under Mono.
        If conSrc IsNot Nothing Then conSrc.Close()
        ' Closing a SqlConnection that never opened is harmless, so this runs on both the success
        ' and failure paths.
        sqlDestConnection.Close()
        Me.Cursor = Cursors.Default
        ' A failed open has already shown its own error, so the closing message appears only after
        ' a run that reached the area loop.
        If bOpened Then
            ' A Cancel tick made after the last area has finished still reports the run as
            ' cancelled.
            sMessage = If(CheckBoxCancel.Checked, "Conversion cancelled", "Conversion finished")
            lblStatus.Text = sMessage
            MessageBox.Show(sMessage, "Conversion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
End Class
