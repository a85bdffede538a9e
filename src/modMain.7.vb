Partial Module modMain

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

End Module
