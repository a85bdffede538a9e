Imports ConversionStorage.Domain

''' <summary>
''' Collects one legal description, then builds the record in Validate. Text over a column's
''' length is logged and cut.
''' </summary>
Public Class LegalsValidator
    Private iDocID As Integer = 0
    Private iSubdivisionID As Integer = 0
    Private iLegalSort As Integer = 0
    Private sBlock As String = String.Empty
    Private sLot As String = String.Empty
    Private sTwp As String = String.Empty
    Private sRange As String = String.Empty
    Private sSection As String = String.Empty
    Private sCustom1 As String = String.Empty
    Private sLegal As String = String.Empty
    Private sNotes As String = String.Empty

    ''' <summary>
    ''' The document the legal belongs to; required.
    ''' </summary>
    Public Sub setDocID(ByVal DocID As Integer)
        iDocID = DocID
    End Sub

    ''' <summary>
    ''' The subdivision, 0 when none.
    ''' </summary>
    Public Sub setSubdivisionID(ByVal SubdivisionID As Integer)
        iSubdivisionID = SubdivisionID
    End Sub

    ''' <summary>
    ''' The legal's position among the document's legals.
    ''' </summary>
    Public Sub setLegalSort(ByVal LegalSort As Integer)
        iLegalSort = LegalSort
    End Sub

    ''' <summary>
    ''' Block, at most 20 characters.
    ''' </summary>
    Public Sub setBlock(ByVal Block As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sBlock = CheckStringForLengthError(Block, "Block", 20, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Lot, at most 20 characters.
    ''' </summary>
    Public Sub setLot(ByVal Lot As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sLot = CheckStringForLengthError(Lot, "Lot", 20, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Township, at most 10 characters.
    ''' </summary>
    Public Sub setTwp(ByVal Twp As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sTwp = CheckStringForLengthError(Twp, "Twp", 10, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Range, at most 10 characters.
    ''' </summary>
    Public Sub setRange(ByVal Range As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sRange = CheckStringForLengthError(Range, "Range", 10, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Section, at most 10 characters.
    ''' </summary>
    Public Sub setSection(ByVal Section As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sSection = CheckStringForLengthError(Section, "Section", 10, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Custom1 (the tract), at most 50 characters.
    ''' </summary>
    Public Sub setCustom1(ByVal Custom1 As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sCustom1 = CheckStringForLengthError(Custom1, "Custom1", 50, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' The aliquot text (Legal column), at most 100 characters.
    ''' </summary>
    Public Sub setLegal(ByVal Legal As String, ByRef logs As List(Of ConversionLog), logTemplate As ConversionLog)
        sLegal = CheckStringForLengthError(Legal, "Legal", 100, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Notes accumulate: "a" then "b" gives "a", newline, "b". Blank notes are skipped.
    ''' </summary>
    Public Sub setNotes(ByVal Notes As String)
        If String.IsNullOrWhiteSpace(Notes) Then Exit Sub
        If Not String.IsNullOrEmpty(sNotes) Then
            sNotes += Environment.NewLine
        End If
        sNotes += Notes
    End Sub

    ''' <summary>
    ''' The legal, or Nothing when no document was set.
    ''' </summary>
    Public Function Validate() As Legal
        If iDocID <= 0 Then Return Nothing
        Return New Legal With {
            .DocID = iDocID,
            .SubdivisionID = iSubdivisionID,
            .LegalSort = iLegalSort,
            .Block = sBlock,
            .Lot = sLot,
            .Twp = sTwp,
            .Range = sRange,
            .Section = sSection,
            .Custom1 = sCustom1,
            .LegalText = sLegal,
            .Notes = sNotes}
    End Function
End Class
