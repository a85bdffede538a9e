''' <summary>
''' Tests the modMain routines that attach subdivision, township and property legals, legal remarks
''' and related-document links to converted documents. NewDb seeds documents D100 and D200 and pairs
''' each DocID with its source number in ConversionKey; source rows for D999 have no such document
''' and are expected to store and log nothing. Feed hands the reader to a routine once per row after
''' moving to it. Table flattens a query into pipe-joined strings, and Logs lists ConversionLog rows
''' in insert order for comparison with expected arrays.
''' </summary>
Public Class LegalAndRelatedTests
    Private Shared Function NewDb() As TestDatabase
        Dim db As New TestDatabase
        For Each sDoc As String In {"D100", "D200"}
            ' The expected rows assume D100 receives DocID 1 and D200 DocID 2, as follows from
            ' this insert order in a new database.
            db.Scalar("INSERT INTO Documents (DocNumber, DepartmentID, RecordDateTime, CreateDateTime, LastModDateTime) VALUES ('" & sDoc & "', 1, '2001-01-02', '2001-01-02', '2001-01-02')")
            db.Scalar("INSERT INTO ConversionKey (DocID, DocumentID) VALUES (" & db.Scalar("SELECT DocID FROM Documents WHERE DocNumber = '" & sDoc & "'").ToString & ", '" & sDoc & "')")
        Next
        Return db
    End Function

    ''' <summary>
    ''' The routines take the reader typed as Object, hence Action(Of Object). The loop stops when
    ''' Read returns False.
    ''' </summary>
    Private Shared Sub Feed(source As DataTableReader, process As Action(Of Object))
        While source.Read
            process(source)
        End While
    End Sub

    Private Shared Function Table(db As TestDatabase, sql As String) As String()
        ' A DBNull joins as an empty string, so a null last column shows as a trailing "|", as in
        ' "1|1|7|9|4|".
        Return db.Rows(sql).Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray
    End Function

    Private Shared Function Logs(db As TestDatabase) As String()
        Return Table(db, "SELECT Type, ConversionSection, DocNumber, Comment FROM ConversionLog ORDER BY ConversionLogID")
    End Function

    ''' <summary>ProcessSubDivLegalRecords stores one legal per lot of the range and logs a high lot below the low lot.</summary>
    <Fact>
    Public Sub SubDivLegalsExpandLotRange()
        Using db As TestDatabase = NewDb()
            db.Scalar("INSERT INTO Subdivisions (Name, Code) VALUES ('OAK HILLS', 'OH')")
            ' Row 1 is lots 3 to 5 with a lot suffix and a description. Row 2 has a high lot (4)
            ' below its low lot (9). Row 3 names a document that does not exist.
            Feed(TestDatabase.Source("DOC_NUMB|SUBDIVCD|BLOCKNO|LOTNOLOW|LOTNOHIGH|LOTSUB|DESCRIPT", "D100|OH|2|3|5|A|CORNER", "D100|OH|7|9|4||", "D999|OH|1|1|1||"),
                 Sub(r) modMain.ProcessSubDivLegalRecords(r, db.Connection, New Status(3)))
            ' Notes put the "LotSub: " line and the description on separate lines. A row with
            ' neither gets empty Notes.
            Dim sNotes As String = "LotSub: A" & Environment.NewLine & "CORNER"
            ' Traced: lots 3, 4 and 5 become three legals with LegalSort 1, 2 and 3. The reversed
            ' row stores only lot 9, and its sort continues at 4. D999 adds no row.
            Assert.Equal({"1|1|2|3|1|" & sNotes, "1|1|2|4|2|" & sNotes, "1|1|2|5|3|" & sNotes, "1|1|7|9|4|"},
                         Table(db, "SELECT DocID, SubdivisionID, Block, Lot, LegalSort, Notes FROM Legals ORDER BY LegalID"))
            Assert.Equal({"Invalid_HighLot|Legals|D100|High Lot less than Low Lot using only Low Lot"}, Logs(db))
        End Using
    End Sub

    ''' <summary>ProcessTownshipLegalRecords joins township, range, section, tract and aliquots, cuts a long section and skips a blank row.</summary>
    <Fact>
    Public Sub TownshipLegalsStoreFilledParts()
        Using db As TestDatabase = NewDb()
            ' Row 1 fills every part. Row 2 has only a township and a 17-character section. The
            ' D200 row is entirely blank.
            Feed(TestDatabase.Source("DOC_NUMB|TOWNSHIP|TOWNSHPDIR|RANGE|RANGEDIR|SECTION|SECTDIV1|SECTDIV2|SECTDIV3|TRACTNO|DESCRIPT",
                                     "D100|12|N|5|W|14|NW|SE|NE|T7|FARM", "D100|3|S|||SECTION 14 AND 15|||||", "D200||||||||||"),
                 Sub(r) modMain.ProcessTownshipLegalRecords(r, db.Connection, New Status(3)))
            ' Traced: township "12"+"N" gives "12N" and range gives "5W". Aliquots join from
            ' SECTDIV3 down to SECTDIV1, so NE+SE+NW becomes "NESENW". The tract goes to Custom1
            ' and DESCRIPT to Notes. "SECTION 14 AND 15" is cut to ten characters, "SECTION 14".
            ' No DocID 2 row appears because the blank row is skipped.
            Assert.Equal({"1|12N|5W|14|NESENW|T7|FARM|1", "1|3S||SECTION 14||||2"},
                         Table(db, "SELECT DocID, Twp, Range, Section, Legal, Custom1, Notes, LegalSort FROM Legals ORDER BY LegalID"))
            Assert.Equal({"Invalid_Length|Legals|D100|Section is longer than 10 characters and was cut"}, Logs(db))
        End Using
    End Sub

    ''' <summary>ProcessPropertyLegalRecords stores the INDX_LINE text before its first space as an assessor number, cut to 30 with a log.</summary>
    <Fact>
    Public Sub PropertyLegalsStoreAssessorNumbers()
        Using db As TestDatabase = NewDb()
            ' "123-45 LOT 6" keeps only the text before the first space. The 35 nines contain no
            ' space, so the whole value is kept and then cut to 30. D999 matches no document.
            Feed(TestDatabase.Source("DOC_NUMB|INDX_LINE", "D100|123-45 LOT 6", "D200|" & New String("9"c, 35), "D999|5"),
                 Sub(r) modMain.ProcessPropertyLegalRecords(r, db.Connection, New Status(3)))
            Assert.Equal({"1|123-45", "2|" & New String("9"c, 30)}, Table(db, "SELECT DocID, AssessorNumber FROM AssessorNumbers ORDER BY AssessorNumberID"))
            Assert.Equal({"Invalid_Length|Legals|D200|AssessorNumber is longer than 30 characters and was cut"}, Logs(db))
        End Using
    End Sub

    ''' <summary>ProcessLegalRemarksRecords adds each non-blank remark as a notes legal after the document's last legal; blank remarks add nothing.</summary>
    <Fact>
    Public Sub LegalRemarksAppendNotesLegals()
        Using db As TestDatabase = NewDb()
            ' A legal already at LegalSort 2 tests that a remark is placed after the highest
            ' existing sort.
            db.Scalar("INSERT INTO Legals (DocID, LegalSort, Lot) VALUES (1, 2, '8')")
            ' A NULL remark and a whitespace-only remark must add nothing. D999 matches no
            ' document.
            Feed(TestDatabase.Source("DOC_NUMB|INDX_LINE", "D100|SEE PLAT 4", "D100|NULL", "D200|  ", "D999|X"),
                 Sub(r) modMain.ProcessLegalRemarksRecords(r, db.Connection, New Status(4)))
            Assert.Equal({"1|2|", "1|3|SEE PLAT 4"}, Table(db, "SELECT DocID, LegalSort, Notes FROM Legals ORDER BY LegalID"))
            Assert.Empty(Logs(db))
        End Using
    End Sub

    ''' <summary>ProcessRelatedDocs and ProcessRelatedFromDocs link converted documents by ID, keep unresolved references by number/book/page, store no duplicate and log a long number.</summary>
    <Fact>
    Public Sub RelatedDocsLinkWithoutDuplicates()
        Using db As TestDatabase = NewDb()
            ' INDX_LINE is either a converted document number or "number BK book PG page". Each of
            ' these is sent twice to check duplicate suppression. The last number has 21 digits.
            Feed(TestDatabase.Source("DOC_NUMB|INDX_LINE", "D100|D200", "D100|D200", "D100|5551 BK 12 PG 34", "D100|5551 BK 12 PG 34", "D100|123456789012345678901 BK 1 PG 2"),
                 Sub(r) modMain.ProcessRelatedDocs(r, db.Connection, New Status(5)))
            ' ProcessRelatedFromDocs records the link in the reverse direction, from D200 back to
            ' D100, and is also fed a duplicate.
            Feed(TestDatabase.Source("DOC_NUMB|INDX_LINE", "D100|D200", "D100|D200"),
                 Sub(r) modMain.ProcessRelatedFromDocs(r, db.Connection, New Status(2)))
            ' A resolved link stores RelatedDocID 2 and leaves number, book and page empty. An
            ' unresolved reference stores RelatedDocID 0 with the parsed parts. The 21-digit
            ' number is cut to 20. "2|1" is the reverse link.
            Assert.Equal({"1|2|||", "1|0|5551|12|34", "1|0|12345678901234567890|1|2", "2|1|||"},
                         Table(db, "SELECT DocID, RelatedDocID, RelatedDocNumber, RelatedBook, RelatedPage FROM RelatedDocs ORDER BY RelatedDocsID"))
            Assert.Equal({"Invalid_Length|Related|D100|RelatedDocNumber is longer than 20 characters and was cut"}, Logs(db))
        End Using
    End Sub
End Class
