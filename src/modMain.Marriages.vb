Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ConversionStorage
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain
Imports DocuProSecUtil
Imports ConversionReview.MarriageParties
Imports ConversionReview.Parties
Imports System.Reflection

Partial Module modMain
    Public Sub ConvertMarriageLicenses(conSrc As Object, sqlDestConnection As SqlConnection)
        Dim dtSource As New DataTable
        Dim cmdDest As SqlCommand = New SqlCommand
        Dim cmdSource As Object

        Dim adapter As Object

        Dim logEntries As New List(Of ConversionLog)


        ' The radio choice must match conSrc: OleDb when checked, ODBC otherwise. The same check
        ' picks the reader type below.
        If frmMain.radDb.Checked Then
            cmdSource = New OleDbCommand
            adapter = New OleDbDataAdapter
        Else
            cmdSource = New OdbcCommand
            adapter = New OdbcDataAdapter
        End If

        cmdSource.Connection = conSrc
        marriageSourceConnection = conSrc

        cmdDest.Connection = sqlDestConnection

        cmdSource.CommandText = "SELECT * FROM " & marriageLicensesTable

        adapter.SelectCommand = cmdSource
        ' The table only gives the row total; the reader below reruns the query.
        adapter.Fill(dtSource)

        Dim sourceCount As Integer = dtSource.Rows.Count

        Dim statusForm As Status = New Status(sourceCount)

        If frmMain.radDb.Checked Then
            Dim drSource As OleDbDataReader = cmdSource.executeReader
            While drSource.Read And Not frmMain.CheckBoxCancel.Checked

                statusForm.incrementCount()

                ' The same logEntries list is passed for every row, so one list instance serves
                ' the whole run.
                ProcessMarriageLicense(drSource, sqlDestConnection, statusForm, logEntries)
            End While

            drSource.Close()
        Else

            Dim drSource As OdbcDataReader = cmdSource.executeReader
            While drSource.Read And Not frmMain.CheckBoxCancel.Checked

                statusForm.incrementCount()

                ProcessMarriageLicense(drSource, sqlDestConnection, statusForm, logEntries)
            End While

            drSource.Close()
        End If

        cmdSource.Dispose()
        cmdDest.Dispose()
    End Sub

#Region "Person"

#Region "Marriage Parties"

    ''' <summary>
    ''' Bride, groom and witness steps share one reader, connection and logsList, so all three
    ''' parties' problems land in one list.
    ''' </summary>
    Public Sub ProcessMarriagePartiesFromMainData(dataReader As Object, sqlDestConnection As SqlClient.SqlConnection, iDocID As Integer, docNumToLog As String, logTemplate As ConversionStorage.Domain.ConversionLog, logsList As List(Of ConversionStorage.Domain.ConversionLog), licenseId As Integer?, dataMode As String)
        ' Nothing here catches exceptions, so a failure in the bride step skips the groom and
        ' witness steps.
        processBridePartyOneData(dataReader, sqlDestConnection, iDocID, docNumToLog, logTemplate, logsList, licenseId, dataMode)
        processGroomPartyTwoData(dataReader, sqlDestConnection, iDocID, docNumToLog, logTemplate, logsList, licenseId, dataMode)

        processWitnessData(dataReader, sqlDestConnection, iDocID, docNumToLog, logTemplate, logsList, licenseId, dataMode)
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Converts the two witnesses and the officiant of one licence into witness rows. Each one is
    ''' kept only if its validator returns a result. Errors are added to logsList and are not
    ''' thrown, so the caller continues with the next licence.
    ''' </summary>
    Public Sub processWitnessData(dataReader As Object, sqlDestConnection As SqlConnection, iDocID As Integer, docNumToLog As String,
                                  logTemplate As ConversionLog, logsList As List(Of ConversionLog), licenseId As Integer?, dataMode As String)
        Try
            Dim witnesses As New List(Of Domain.MarriageWitness)

            Dim witness1 As Domain.MarriageWitness
            Dim witness1Validator As New MarriageWitnessesValidator
            witness1Validator.setLicenseID(licenseId)
            witness1Validator.setWitnessType(MarriageWitnessesValidator.Type.Witness)
            witness1Validator.setFullName(GetDataField(dataReader, marriageWitness1NameField), logsList, logTemplate)
            witness1Validator.setStreet(GetDataField(dataReader, marriageWitness1AddressField), logsList, logTemplate)
            witness1Validator.setCity(GetDataField(dataReader, marriageWitness1CityField), logsList, logTemplate)
            witness1Validator.setState(sqlDestConnection, GetDataField(dataReader, marriageWitness1StateField), logsList, logTemplate)
            witness1Validator.setZip(GetDataField(dataReader, marriageWitness1ZipField), logsList, logTemplate)

            witness1 = witness1Validator.Validate()
            ' A witness that fails validation is left out, and the other two are still stored.
            If Not IsNothing(witness1) Then
                witnesses.Add(witness1)
            End If

            Dim witness2 As Domain.MarriageWitness
            Dim witness2Validator As New MarriageWitnessesValidator
            witness2Validator.setLicenseID(licenseId)
            witness2Validator.setWitnessType(MarriageWitnessesValidator.Type.Witness)
            witness2Validator.setFullName(GetDataField(dataReader, marriageWitness2NameField), logsList, logTemplate)
            witness2Validator.setStreet(GetDataField(dataReader, marriageWitness2AddressField), logsList, logTemplate)
            witness2Validator.setCity(GetDataField(dataReader, marriageWitness2CityField), logsList, logTemplate)
            witness2Validator.setState(sqlDestConnection, GetDataField(dataReader, marriageWitness2StateField), logsList, logTemplate)
            witness2Validator.setZip(GetDataField(dataReader, marriageWitness2ZipField), logsList, logTemplate)

            witness2 = witness2Validator.Validate()
            If Not IsNothing(witness2) Then
                witnesses.Add(witness2)
            End If

            Dim officiant As Domain.MarriageWitness
            Dim officiantValidator As New MarriageWitnessesValidator
            officiantValidator.setLicenseID(licenseId)
            ' The officiant goes through the same validator and table as the witnesses, marked by
            ' type, and is the only one given a title.
            officiantValidator.setWitnessType(MarriageWitnessesValidator.Type.Officient)
            officiantValidator.setFullName(GetDataField(dataReader, marriageOfficientNameField), logsList, logTemplate)
            officiantValidator.setStreet(GetDataField(dataReader, marriageOfficientAddressField), logsList, logTemplate)
            officiantValidator.setCity(GetDataField(dataReader, marriageOfficientCityField), logsList, logTemplate)
            officiantValidator.setState(sqlDestConnection, GetDataField(dataReader, marriageOfficientStateField), logsList, logTemplate)
            officiantValidator.setZip(GetDataField(dataReader, marriageOfficientZipField), logsList, logTemplate)
            officiantValidator.setTitle(GetDataField(dataReader, marriageOfficientTitleField), logsList, logTemplate)

            officiant = officiantValidator.Validate()
            If Not IsNothing(officiant) Then
                witnesses.Add(officiant)
            End If

            ' When all three validations return Nothing, nothing is written in either mode.
            If witnesses.Any Then
                ' Only the exact text "Update Records" selects update mode. Any other value falls
                ' through to inserting the whole list.
                If dataMode = "Update Records" Then
                    If Not IsNothing(witness1) Then
                        ' The existing row is found by license, name and type, so each source
                        ' witness refreshes only the entry that matches it.
                        Dim existingWitness As Domain.MarriageWitness = DataController.MarriageWitness.GetMarriageWitness(licenseId, witness1.Name, witness1.Type)
                        existingWitness = UpdateExistingMarriageWitnessFields(existingWitness, witness1)
                        DataController.MarriageWitness.UpdateMarriageWitness(existingWitness)
                    End If

                    If Not IsNothing(witness2) Then
                        Dim existingWitness As Domain.MarriageWitness = DataController.MarriageWitness.GetMarriageWitness(licenseId, witness2.Name, witness2.Type)
                        existingWitness = UpdateExistingMarriageWitnessFields(existingWitness, witness2)
                        DataController.MarriageWitness.UpdateMarriageWitness(existingWitness)
                    End If

                    If Not IsNothing(officiant) Then
                        Dim existingWitness As Domain.MarriageWitness = DataController.MarriageWitness.GetMarriageWitness(licenseId, officiant.Name, officiant.Type)
                        existingWitness = UpdateExistingMarriageWitnessFields(existingWitness, officiant)
                        DataController.MarriageWitness.UpdateMarriageWitness(existingWitness)
                    End If

                    ' Leaving here keeps update mode from also inserting the same witnesses as new
                    ' rows below.
                    Exit Sub
                End If

                DataController.MarriageWitness.StoreMarriageWitnesses(witnesses)
            End If
        Catch ex As Exception
            Dim logEntry As New ConversionLog With {
                .DocID = iDocID,
                .DocNumber = docNumToLog,
                .OriginalValue = String.Empty,
                .NewValue = String.Empty,
                .Exception = ex.Message,
                .InnerException = String.Empty,
                .Comment = "Exception occurred writing marriage witness data",
                .ConversionSection = ConversionSections.Parties.ToString,
                .Type = EventType.Exception.ToString
            }
            logsList.Add(logEntry)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the bride rows and then the groom rows for one licence. Each party is followed by its
    ''' parents, and the collected logs are saved at the end.
    ''' </summary>
    Public Sub ProcessMarriagePartiesFromDBTable(dataReader As Object, sqlDestConnection As SqlConnection, iDocID As Integer, docNumToLog As String, logs As List(Of ConversionLog), licenseId As Integer?)

        Try
            'This is a variable to hold the SQL statement we will be executing
            Dim sSQL As String

            'Create an Odbc Command so we can execute the DB query
            Dim odbcCommand As New OdbcCommand
            odbcCommand.Connection = marriageSourceConnection

            'Create a DataTable to hold the results we get back
            Dim dtTable As New DataTable

            'Create an Odbc Data Reader so we can examine the DB results
            Dim odbcDR As OdbcDataReader
            Dim odbcDA As New OdbcDataAdapter

            Dim logTemplate As New ConversionLog With {.ConversionSection = ConversionSections.Marriage.ToString}

            Dim licenseNumber As String
            ' The license number is read through the integer reader and is then cleaned as text
            ' before it is bound to the query.
            licenseNumber = GetDataFieldAsInteger(dataReader, marriageLicenseNumberField, logs, logTemplate)
            licenseNumber = Cleaner.cleanText(licenseNumber, logs, logTemplate)

            'Pass the license number looked up above as a parameter
            odbcCommand.Parameters.AddWithValue("licenseNumber", licenseNumber)

            'Build the SQL statement to look up the bride records for the license number looked up above
            sSQL = "SELECT * FROM " & marriageBrideTable & " WHERE " & marriageLicenseNumberField & " = ?"

            'Give the SQL statement to the Odbc Command object
            odbcCommand.CommandText = sSQL

            'Give the Odbc Data Adapter the select command
            odbcDA.SelectCommand = odbcCommand
            ' This fill exists only to count the rows, so each party can be reported as row N of
            ' rowTotal. The same query then runs again through the reader.
            odbcDA.Fill(dtTable)

            'Execute the Odbc Reader and get all matching records
            Dim rowTotal As Integer
            rowTotal = dtTable.Rows.Count
            Dim currentRow As Integer = 0
            odbcDR = odbcCommand.ExecuteReader()

            Dim partyId As Integer
            While odbcDR.Read()
                currentRow += 1
                partyId = ProcessMarriageParties(odbcDR, sqlDestConnection, currentRow, rowTotal, logs, licenseId, MarriagePartiesValidator.Type.Bride)
                ' The parents call receives the value returned for the party that was just
                ' processed, so it must run after that party.
                ProcessMarriagePartiesParents(odbcDR, sqlDestConnection, currentRow, rowTotal, logs, partyId)
            End While
            ' The reader is closed before the command is executed again for the grooms.
            odbcDR.Close()

            'Build the SQL statement to look up the groom records for the license number looked up above
            sSQL = "SELECT * FROM " & marriageGroomTable & " WHERE " & marriageLicenseNumberField & " = ?"

            'Give the SQL statement to the Odbc Command object
            odbcCommand.CommandText = sSQL

            'Give the Odbc Data Adapter the select command
            odbcDA.SelectCommand = odbcCommand
            ' The table is cleared so that rowTotal counts only groom rows and does not include the
            ' brides counted before.
            dtTable.Clear()
            odbcDA.Fill(dtTable)

            'Execute the Odbc Reader and get all matching records
            rowTotal = dtTable.Rows.Count
            currentRow = 0
            odbcDR = odbcCommand.ExecuteReader()

            While odbcDR.Read()
                currentRow += 1
                partyId = ProcessMarriageParties(odbcDR, sqlDestConnection, currentRow, rowTotal, logs, licenseId, MarriagePartiesValidator.Type.Groom)
                ProcessMarriagePartiesParents(odbcDR, sqlDestConnection, currentRow, rowTotal, logs, partyId)
            End While
            odbcDR.Close()
            odbcCommand.Dispose()

        Catch ex As Exception

            ' An exception during the bride loop also skips the groom lookup for this licence.
            Dim logEntry As New ConversionLog With {
                .DocID = iDocID,
                .DocNumber = docNumToLog,
                .OriginalValue = String.Empty,
                .NewValue = String.Empty,
                .Exception = ex.Message,
                .InnerException = String.Empty,
                .Comment = "Exception occurred writing marraige party record",
                .ConversionSection = ConversionSections.Parties.ToString,
                .Type = EventType.Exception.ToString
            }

            logs.Add(logEntry)
        End Try

        ' The logs are saved even after an exception, and then the caller's list is emptied so the
        ' next licence starts with no entries.
        If logs.Any Then
            ConversionLogProvider.StoreConversionLogs(logs)
            logs.Clear()
        End If
    End Sub

End Module
