Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Reflection
Imports ConversionStorage.Domain
Imports ConversionStorage.DataController

Partial Module modMain

    ''' <summary>
    ''' Processes instruments
    ''' </summary>
    Private Sub ProcessInstruments(dataReader As Object, sqlDestConnection As SqlConnection, status As Status, tabDefaults As Modules.InstrumentTabDefaults)

        Dim logs As New List(Of ConversionLog)
        Dim validatedInstrument As Instrument
        Dim instrumentName As String
        Dim instrumentID As String
        Dim instrumentCode As String

        Dim validator As New InstrumentsValidator With {
            .bShowMainTab = tabDefaults.ShowMain,
            .bShowAssessorTab = tabDefaults.ShowAssessorNumber,
            .bShowRelatingTab = tabDefaults.ShowRelating,
            .bShowLegalsTab = tabDefaults.ShowLegals,
            .bShowExtendedTab = tabDefaults.ShowExtendedFields,
            .bShowFeeTab = tabDefaults.ShowFees,
            .bShowCollateralTab = tabDefaults.ShowCollaterals
        }

        instrumentID = GlobalMethods.GetDataField(dataReader, instrumentIDField)
        instrumentCode = GlobalMethods.GetDataField(dataReader, instrumentCodeField)
        instrumentName = GlobalMethods.GetDataField(dataReader, instrumentNameField)

        ' The name falls back to the raw code here, before the ID suffix is added, so a nameless
        ' row is named "WAR DEED", not "WAR-DEED-12".
        If String.IsNullOrEmpty(instrumentName) Then
            instrumentName = instrumentCode
        End If

        ' Spaces become hyphens and the source ID is appended so codes stay distinct, e.g. code
        ' "WAR DEED" with ID 12 becomes "WAR-DEED-12".
        instrumentCode = instrumentCode.Replace(" ", "-") + "-" + instrumentID

        validator.setInstrumentName(instrumentName, logs)
        status.UpdateStatus("Converting Instruments: " & instrumentName, False)

        validator.setCode(instrumentCode, instrumentName, logs)
        validatedInstrument = validator.Validate

        InsertInstrument(validatedInstrument)

        If logs.Any() Then
            ConversionLogProvider.StoreConversionLogs(logs)
        End If
    End Sub

    ''' <summary>
    ''' Creates SQL Insert statement for instrument and inserts it
    ''' </summary>
    Public Sub InsertInstrument(instrument As ConversionStorage.Domain.Instrument)
        Try
            Instruments.StoreInstrument(instrument)
        Catch ex As Exception
            ' The error is logged with document ID 0 and not rethrown, so the caller continues and
            ' still stores its validation logs.
            GlobalMethods.WriteConversionLog(0, String.Empty, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString(), String.Empty), "Exception occurred writing instrument", GlobalMethods.ConversionSections.Instruments.ToString(), GlobalMethods.EventType.Exception.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Runs select statement and processes each returned record
    ''' </summary>
    ''' <param name="conSrc">Connection and data source info</param>
    ''' <param name="sqlDestConnection">Destination sql server connection</param>
    Public Sub UpdateInstruments(conSrc As Object, sqlDestConnection As SqlConnection)

        Dim dt As New DataTable
        Dim cmd As New SqlCommand
        Dim oleDbCommand As Object = New OleDbCommand
        Dim adp As Object = New OleDbDataAdapter
        Dim selString As String = String.Empty

        selString = instrumentsTable
        oleDbCommand.Connection = conSrc
        cmd.Connection = sqlDestConnection

        ' The source table must have a DOC_NAME column, or the query fails before any row is read.
        selString = "SELECT * FROM " & selString & " ORDER BY DOC_NAME "
        oleDbCommand.CommandText = selString
        adp.SelectCommand = oleDbCommand
        ' The table is filled only to get the row count for progress reporting. The rows are then
        ' read a second time through a data reader.
        adp.Fill(dt)

        Dim total As Integer = dt.Rows.Count
        Dim progress As New Status(total)

        ' Rows are processed only when the database source option is selected. Otherwise the fill
        ' runs but nothing is converted.
        If frmMain.radDb.Checked Then

            Dim DRdr As OleDbDataReader

            DRdr = oleDbCommand.executeReader

            ' And evaluates both operands, so Read advances the reader even on the pass where
            ' cancel is checked.
            While DRdr.Read And Not frmMain.CheckBoxCancel.Checked

                progress.incrementCount()

                ProcessInstrumentUpdates(DRdr, sqlDestConnection, progress)
            End While

            'Close the data reader
            DRdr.Close()

        End If

        cmd.Dispose()

        oleDbCommand.Dispose()

    End Sub

    ''' <summary>
    ''' Updates instrument codes based on the instrument ID field in the original instruments table
    ''' </summary>
    ''' <param name="dataReader">Open read from select statement processing the OLE DB datatbase</param>
    ''' <param name="sqlDestConnection">The SQL server connection object</param>
    ''' <param name="status">The status object for reporting current status</param>
    Private Sub ProcessInstrumentUpdates(dataReader As Object, sqlDestConnection As SqlConnection, status As Status)
        Dim instrumentID As String
        Dim instrumentCode As String
        Dim instrumentName As String
        Dim logs As New List(Of ConversionLog)
        Dim validator As New InstrumentsValidator

        instrumentID = GlobalMethods.GetDataField(dataReader, instrumentIDField)

        instrumentCode = GlobalMethods.GetDataField(dataReader, instrumentCodeField)

        ' The code must be built exactly as in ProcessInstruments, or the WHERE clause matches no
        ' rows.
        instrumentCode = instrumentCode.Replace(" ", "-") + "-" + instrumentID

        instrumentName = GlobalMethods.GetDataField(dataReader, instrumentNameField)

        ' This fallback runs after the suffix is added, so a nameless row is named with the
        ' composed code, e.g. "WAR-DEED-12", unlike ProcessInstruments.
        If String.IsNullOrEmpty(instrumentName) Then
            instrumentName = instrumentCode
        End If

        validator.setInstrumentName(instrumentName, logs)
        status.UpdateStatus("Updating Instruments: " & instrumentName, False)

        validator.setCode(instrumentCode, instrumentName, logs)

        Dim command As New SqlCommand With {
            .Connection = sqlDestConnection,
            .CommandText = "update instruments set code = @newCode where code = @oldCode"
        }
        ' Rows whose code equals the composed code are renamed to the bare source ID, e.g.
        ' "WAR-DEED-12" becomes "12".
        command.Parameters.AddWithValue("@newCode", instrumentID)
        command.Parameters.AddWithValue("@oldCode", instrumentCode)

        command.ExecuteNonQuery()
        If logs.Any Then
            ConversionLogProvider.StoreConversionLogs(logs)
        End If
    End Sub

    ''' <summary>
    ''' Starts processing of subdivision records
    ''' </summary>
    ''' <param name="conSrc">Connection and data source info</param>
    ''' <param name="sqlDestConnection">Destination sql server connection</param>
    Public Sub ConvertSubdivisions(conSrc As Object, sqlDestConnection As SqlConnection)

        Dim dt As New DataTable
        Dim sqlDestcommand As New SqlCommand
        Dim oleDbCommand As Object = New OleDbCommand
        Dim adp As Object = New OleDbDataAdapter
        Dim selString As String = String.Empty
        Dim DRdr As OleDbDataReader

        selString = subdivisionsTable
        oleDbCommand.Connection = conSrc
        sqlDestcommand.Connection = sqlDestConnection

        ' The source table must have a SUBDIVNA column for this ordering.
        selString = "SELECT * FROM " & selString & " ORDER BY SUBDIVNA"
        oleDbCommand.CommandText = selString
        adp.SelectCommand = oleDbCommand
        adp.Fill(dt)

        Dim total As Integer = dt.Rows.Count
        Dim progress As New Status(total)

        DRdr = oleDbCommand.executeReader

        Do While DRdr.Read And Not frmMain.CheckBoxCancel.Checked

            progress.incrementCount()

            ProcessSubdivisions(DRdr, sqlDestConnection, progress)

        Loop
        DRdr.Close()

        sqlDestcommand.Dispose()
        oleDbCommand.Dispose()
    End Sub

    Public Sub ProcessSubdivisions(dr As Object, sqlDestConnection As SqlConnection, status As Status)
        Dim logs As New List(Of ConversionLog)
        Dim log = New ConversionLog With {
                    .DocNumber = "",
                    .ConversionSection = GlobalMethods.ConversionSections.Subdivisions.ToString
                    }
        Dim validator As New SubdivisionsValidator
        Dim code As String
        Dim name As String
        Dim validatedSubdivision As Subdivision

        name = GlobalMethods.GetDataField(dr, subdivNameField)
        validator.setSubdivisionName(name, True, logs, log)
        status.UpdateStatus("Converting Subdivisions: " & name, False)
        code = GlobalMethods.GetDataField(dr, subdivCodeField)
        validator.setSubdivisionCode(code, True, logs, log)
        validatedSubdivision = validator.Validate()
        InsertSubdivision(validatedSubdivision)

        If logs.Any Then
            ConversionLogProvider.StoreConversionLogs(logs)
        End If

    End Sub

    ''' <summary>
    ''' Creates SQL Insert statement for subdivision and inserts it
    ''' </summary>
    Public Sub InsertSubdivision(subdivision As ConversionStorage.Domain.Subdivision)

        Try
            Subdivisions.StoreSubdivision(subdivision)
        Catch ex As Exception
            ' As with instruments, a failed store is logged and the subdivision loop moves on to
            ' the next record.
            GlobalMethods.WriteConversionLog(0, String.Empty, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString(), String.Empty), "Exception occurred writing subdivision", GlobalMethods.ConversionSections.Subdivisions.ToString(), GlobalMethods.EventType.Exception.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Runs select statement and processes each returned record
    ''' </summary>
    ''' <param name="conSrc">Connection and data source info</param>
    ''' <param name="sqlDestConnection">Destination sql server connection</param>
    Public Sub ConvertCustomers(conSrc As Object, sqlDestConnection As SqlConnection)

        Dim dt As New DataTable
        Dim sqlDestcommand As New SqlCommand
        Dim oleDbCommand As Object = New OleDbCommand
        Dim adp As Object = New OleDbDataAdapter
        Dim selString As String = String.Empty
        Dim DRdr As OleDbDataReader

        selString = customersTable
        oleDbCommand.Connection = conSrc
        sqlDestcommand.Connection = sqlDestConnection
        ' The state map is loaded once per run and shared by every customer's validator.
        Dim stateMap As List(Of Tuple(Of String, String)) = GetStateMap(sqlDestConnection)

        selString = "SELECT * FROM " & selString
        oleDbCommand.CommandText = selString
        adp.SelectCommand = oleDbCommand
        adp.Fill(dt)

        Dim total As Integer = dt.Rows.Count
        Dim progress As New Status(total)

        If frmMain.radDb.Checked Then

            DRdr = oleDbCommand.executeReader

            While DRdr.Read And Not frmMain.CheckBoxCancel.Checked
                progress.incrementCount()
                ProcessCustomers(DRdr, sqlDestConnection, progress, Nothing, stateMap)
            End While
            DRdr.Close()
        End If

        ' This runs even after a cancel, so selection names are fixed for whatever customers were
        ' stored.
        FixCustomerSelectionNames(sqlDestConnection)

        oleDbCommand.Dispose()
        sqlDestcommand.Dispose()

    End Sub

    ''' <summary>
    ''' Processes current customer record
    ''' </summary>
    ''' <param name="dataReader">Provides access to the current record in the Select statement</param>
    ''' <param name="con">SQL server connection</param>
    ''' <param name="status">Contains count of records processed and percentage of total</param>
    ''' <param name="logs">Contains list of logs to be inserted into ocnversionLogs table</param>
    Public Sub ProcessCustomers(
                               dataReader As Object,
                               con As SqlConnection,
                               status As Status,
                               logs As List(Of ConversionLog),
                               stateMap As List(Of Tuple(Of String, String)))
        Dim validator = New CustomersValidator
        validator.StateMap = stateMap
        Dim log = New ConversionLog With {
                    .DocNumber = "",
                    .ConversionSection = GlobalMethods.ConversionSections.Customers.ToString
                    }
        Dim validatedCustomer As Customer
        Dim rawCustomerName As String = String.Empty

        ' The logs argument is always replaced, so callers may pass Nothing and never see these
        ' entries.
        logs = New List(Of ConversionLog)

        Try

            Dim customerName As String
            Dim address1 As String
            Dim address2 As String
            Dim cityStateZip As String
            Dim cityStateZipArray As String()
            Dim externalID As String

            customerName = GlobalMethods.GetDataField(dataReader, "DELIVER_TO")
            ' This keeps the raw name before cleaning so the exception message below can still
            ' identify the record.
            rawCustomerName = customerName
            customerName = Cleaner.cleanText(customerName, logs, log)
            validator.setName(customerName)
            status.UpdateStatus("Converting customer " & customerName, False)
            address1 = GlobalMethods.GetDataField(dataReader, "ADDRESS")
            address1 = Cleaner.cleanText(address1, logs, log)
            validator.setAddress1(address1)
            address2 = GlobalMethods.GetDataField(dataReader, "ADDRESS2")
            address2 = Cleaner.cleanText(address2, logs, log)
            validator.setAddress2(address2)
            cityStateZip = GlobalMethods.GetDataField(dataReader, "City")
            cityStateZip = Cleaner.cleanText(cityStateZip, logs, log)
            ' Only pairs of spaces are collapsed; a run of three or more still leaves an empty
            ' entry after Split, which changes the token count.
            cityStateZip = cityStateZip.Replace("  ", " ")
            cityStateZipArray = cityStateZip.Split(" "c)
            ' The last token counts as a ZIP when it is numeric or contains a hyphen, e.g. "AUSTIN
            ' TX 78701" or "AUSTIN TX 78701-1234". Otherwise the whole text is kept as the city.
            If cityStateZipArray.Length = 3 Then
                If (IsNumeric(cityStateZipArray(2)) Or (cityStateZipArray(2).Contains("-"))) Then
                    validator.setCity(cityStateZipArray(0))
                    validator.setState(cityStateZipArray(1))
                    validator.setZip(cityStateZipArray(2))
                Else
                    validator.setCity(cityStateZip)
                End If
            ElseIf cityStateZipArray.Length = 4 Then
                ' Four tokens mean a two-word city, e.g. "SAN ANTONIO TX 78201" gives city "SAN
                ' ANTONIO", state "TX" and ZIP "78201".
                If (IsNumeric(cityStateZipArray(3)) Or (cityStateZipArray(3).Contains("-"))) Then
                    validator.setCity(cityStateZipArray(0) & " " & cityStateZipArray(1))
                    validator.setState(cityStateZipArray(2))
                    validator.setZip(cityStateZipArray(3))
                Else
                    validator.setCity(cityStateZip)
                End If
            ElseIf cityStateZipArray.Length = 2 Then
                validator.setCity(cityStateZipArray(0))
                validator.setState(cityStateZipArray(1))
            ElseIf cityStateZipArray.Length = 5 Then
                If (IsNumeric(cityStateZipArray(4)) Or (cityStateZipArray(4).Contains("-"))) Then
                    validator.setCity(cityStateZipArray(0) & " " & cityStateZipArray(1) & " " & cityStateZipArray(2))
                    validator.setState(cityStateZipArray(3))
                    validator.setZip(cityStateZipArray(4))
                Else
                    validator.setCity(cityStateZip)
                End If
            Else
                validator.setCity(cityStateZip)
            End If
            externalID = GlobalMethods.GetDataField(dataReader, "CUST_NUMB")
            externalID = Cleaner.cleanText(externalID, logs, log)
            validator.setExternalID(externalID)
            validatedCustomer = validator.Validate()

            InsertCustomer(con, validatedCustomer)

            If logs.Any Then
                ConversionLogProvider.StoreConversionLogs(logs)
                logs.Clear()
            End If

        Catch ex As Exception
            ' A failure is logged per record and does not stop the caller's loop, so later
            ' customers are still converted.
            GlobalMethods.WriteConversionLog(0, String.Empty, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString(), String.Empty), "Exception occurred processing customer record for " & rawCustomerName, GlobalMethods.ConversionSections.Customers.ToString, GlobalMethods.EventType.Exception.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts customer record into sql server database
    ''' </summary>
    ''' <param name="sqlConnection">The SQL server connection</param>
    ''' <param name="customer">The customer object to be stored</param>
    Public Function InsertCustomer(sqlConnection As SqlConnection, customer As Customer) As Integer
        Try
            Customers.StoreCustomer(customer)
            ' The new ID is read from the same connection right after storing. The function
            ' returns 0 when the store fails.
            Return GlobalMethods.GetNewRecordID(sqlConnection, "Customers")
        Catch ex As Exception
            GlobalMethods.WriteConversionLog(0, String.Empty, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString(), String.Empty), "Exception occurred writing customer record", GlobalMethods.ConversionSections.Customers.ToString, GlobalMethods.EventType.Exception.ToString)
            Return 0
        End Try
    End Function

    ''' <summary>
    '''     Iterate through customers table and compare customer names with each other. If duplicate names are found, then create a selection name
    '''     by concatenating the customer name with the city.
    ''' </summary>
    ''' <param name="con">The database connection</param>
    Public Sub FixCustomerSelectionNames(con As SqlConnection)

        Dim command = New SqlCommand
        Dim strSQL As String
        Dim duplicateCustomers As List(Of String) = New List(Of String)
        Dim reader As SqlDataReader
        Dim customerRecords As List(Of Tuple(Of Integer, String, String)) = New List(Of Tuple(Of Integer, String, String))

        command.Connection = con
        ' Only names that occur more than once are collected. Unique names keep their existing
        ' selection name.
        strSQL = "SELECT Count(*), Name FROM Customers GROUP BY name Having Count(*) > 1"
        command.CommandText = strSQL

        reader = command.ExecuteReader()

        While reader.Read And Not frmMain.CheckBoxCancel.Checked
            duplicateCustomers.Add(CStr(reader("Name")))
        End While

        ' The reader must be closed before the next ExecuteReader on this connection, because
        ' ADO.NET allows one open reader per connection by default.
        reader.Close()

        ' All matching rows are collected first and updated afterwards, so no reader is open while
        ' the UPDATE commands run.
        For Each name In duplicateCustomers
            strSQL = String.Format("SELECT * FROM Customers Where Name = '{0}'", GlobalMethods.SqlSafe(name))
            command.CommandText = strSQL
            reader = command.ExecuteReader()
            ' A cancel here stops collection partway, and only the rows gathered so far are
            ' relabelled.
            While reader.Read And Not frmMain.CheckBoxCancel.Checked
                customerRecords.Add(New Tuple(Of Integer, String, String)(CInt(reader("CustomerID")), reader("Name").ToString, reader("City").ToString))
            End While
            reader.Close()
        Next

        For Each cust In customerRecords
            ' Each duplicate gets "name - city", e.g. "SMITH JOHN" in Austin becomes "SMITH JOHN -
            ' AUSTIN". Two duplicates in the same city still share a selection name.
            strSQL = String.Format("UPDATE Customers SET SelectionName = '{0} - {1}' Where CustomerID = {2}", GlobalMethods.SqlSafe(cust.Item2), GlobalMethods.SqlSafe(cust.Item3), cust.Item1)
            command.CommandText = strSQL
            command.ExecuteScalar()
        Next

        command.Dispose()

    End Sub

End Module
