Imports System.Text.RegularExpressions
Imports BeldaVia

Public Class ReportTests

    Private Shared Function Filled(db As TestDatabase) As frmMain
        db.Scalar("INSERT INTO Instruments (Name, Code) VALUES ('DEED', 'D') " &
                  "INSERT INTO Documents (DocNumber, DepartmentID, TitleNumber, RecordDateTime, CreateDateTime, LastModDateTime) VALUES ('D1', 1, 'T1', '2001-01-01', '2001-01-01', '2001-01-01') " &
                  "INSERT INTO Documents (DocNumber, DepartmentID, TitleNumber, RecordDateTime, CreateDateTime, LastModDateTime) VALUES ('D2', 1, 'T9', '2001-01-01', '2001-01-01', '2001-01-01') " &
                  "INSERT INTO Documents (DocNumber, DepartmentID, RecordDateTime, CreateDateTime, LastModDateTime) VALUES ('M1', 2, '2001-01-01', '2001-01-01', '2001-01-01') " &
                  "INSERT INTO DocInstruments (DocumentID, InstrumentID) VALUES (1, 2) " &
                  "INSERT INTO DocInstruments (DocumentID, InstrumentID) VALUES (2, 2) " &
                  "INSERT INTO Images (DocID, PageNumber, FileName, RelativePath) VALUES (1, 1, 'a.tif', 'x') " &
                  "INSERT INTO Titles (TitleNumber) VALUES ('T1') " &
                  "INSERT INTO Titles (TitleNumber) VALUES ('T5') " &
                  "INSERT INTO MarriageLicenses (DocID, LicenseNumber) VALUES (3, 'L1') " &
                  "INSERT INTO MarriageLicenses (DocID, LicenseNumber) VALUES (3, 'L2') " &
                  "INSERT INTO MarriageParties (LicenseID, Type) VALUES (1, 1) " &
                  "INSERT INTO MarriageParties (LicenseID, Type) VALUES (1, 2) " &
                  "INSERT INTO MarriageParties (LicenseID, Type) VALUES (2, 1) " &
                  "INSERT INTO MarriageWitnesses (LicenseID, Type, Name) VALUES (1, 1, 'W A') " &
                  "INSERT INTO MarriageWitnesses (LicenseID, Type, Name) VALUES (1, 2, 'W B') " &
                  "INSERT INTO ConversionLog (DocID, DocNumber, ConversionSection, Type, Comment) VALUES (1, 'D1', 'Documents', 'Invalid_Date', 'bad date') " &
                  "INSERT INTO ConversionLog (DocID, DocNumber, ConversionSection, Type, Comment) VALUES (2, 'D2', 'Documents', 'Invalid_Date', 'bad date') " &
                  "INSERT INTO ConversionLog (DocID, DocNumber, ConversionSection, Type, Comment) VALUES (0, NULL, 'Customers', 'Data_Correction', 'trimmed')")
        ' The default instance is the same form the conversion routines read their settings from,
        ' so the test fills in that instance rather than a new one.
        Dim frm As frmMain = TestDatabase.Form
        frm.Show()
        ' The reports are run against the fresh test database and write into a new, empty log
        ' folder, so files from other tests can't leak into the assertions.
        frm.txtDestSql.Text = TestDatabase.Server
        frm.txtDestDatabase.Text = db.Name
        frm.txtLogFolder.Text = FormTests.NewFolder()
        Return frm
    End Function

    ''' <summary>
    ''' Joins the escaped parts with ".*" into one anchored pattern and requires some trimmed line
    ''' to match it. For example, "Total" and " 3" give ^Total.*\ 3$, which matches "Total      3"
    ''' but not "Total     13", because the leading space in " 3" must sit right before the figure.
    ''' </summary>
    Private Shared Sub HasLine(lines As String(), ParamArray parts() As String)
        Dim sPattern As String = "^" & String.Join(".*", parts.Select(AddressOf Regex.Escape)) & "$"
        ' On failure, the message shows the pattern and every line of the report, so a mismatch
        ' can be read straight from the test output.
        Assert.True(lines.Any(Function(s) Regex.IsMatch(s.Trim, sPattern)), sPattern & " in" & vbLf & String.Join(vbLf, lines))
    End Sub

    ''' <summary>Each Reports item writes its figures to its file in the log folder, replacing an earlier file.</summary>
    <Fact>
    Public Sub ReportsWriteTheirFigures()
        Using db As New TestDatabase
            Dim frm As frmMain = Filled(db)
            ' Writes "stale" into the report file before clicking, so the later checks can tell
            ' whether the report replaced the file rather than appended to it or left it alone.
            Dim Report As Func(Of ToolStripMenuItem, String, String()) = Function(mi, sName)
                                                                              Dim sFile As String = Path.Combine(frm.txtLogFolder.Text, sName)
                                                                              File.WriteAllText(sFile, "stale")
                                                                              mi.PerformClick()
                                                                              Return File.ReadAllLines(sFile)
                                                                          End Function
            ' Filled logs two Documents/Invalid_Date rows and one Customers/Data_Correction row,
            ' so the expected counts are 2, 1 and a total of 3.
            Dim aLines As String() = Report(frm.BalancingReportToolStripMenuItem, "ConversionReport.txt")
            HasLine(aLines, "Documents", "Invalid_Date", " 2")
            HasLine(aLines, "Customers", "Data_Correction", " 1")
            HasLine(aLines, "Total", " 3")
            ' This checks whole lines only: no line may equal "stale".
            Assert.DoesNotContain("stale", aLines)
            ' Each of the three log rows must also appear once as a "Type: Comment" detail line,
            ' apart from the grouped counts.
            Assert.Equal(3, aLines.Count(Function(s) s.Contains("Invalid_Date: bad date") OrElse s.Contains("Data_Correction: trimmed")))

            ' D1 and D2 are department 1 documents with the DEED instrument, and M1 is the only
            ' department 2 document, so the counts are 2, 1 and 3 in all.
            aLines = Report(frm.DocCountReportToolStripMenuItem, "DocCountReport.txt")
            HasLine(aLines, "RECORDER", "DEED", " 2")
            HasLine(aLines, "MARRIAGE", " 1")
            HasLine(aLines, "Total documents", " 3")

            ' Both licenses belong to M1. L1 has two parties and two witnesses, while L2 has one
            ' party, which makes 2 licenses, 3 parties and 2 witnesses.
            aLines = Report(frm.MarriageLicenseReportToolStripMenuItem, "MarriageLicenseReport.txt")
            HasLine(aLines, "Marriage licenses", " 2")
            HasLine(aLines, "Marriage parties", " 3")
            HasLine(aLines, "Marriage witnesses", " 2")
            ' Only L2 falls short of two parties, so L2 is the one license listed by number and L1
            ' must not appear.
            HasLine(aLines, "Licenses without two parties: 1")
            HasLine(aLines, "License L2", " 1 parties")
            Assert.DoesNotContain(aLines, Function(s) s.StartsWith("License L1"))

            ' Titles holds T1 and T5, and the documents carry T1 and T9. T5 is therefore a title
            ' without a document (ID 2, as the second title inserted), and T9 on D2 is a document
            ' number missing from Titles.
            aLines = Report(frm.TitlesReportToolStripMenuItem, "TitlesReport.txt")
            HasLine(aLines, "Titles", " 2")
            HasLine(aLines, "Documents with a title number", " 2")
            HasLine(aLines, "Title numbers without a document: 1")
            HasLine(aLines, "Title T5 (ID 2)")
            HasLine(aLines, "Documents whose title number is not in Titles: 1")
            HasLine(aLines, "Title T9: doc D2 (ID 2)")
        End Using
    End Sub

    ''' <summary>Docs without images records exactly the documents that have no image, replacing an earlier search.</summary>
    <Fact>
    Public Sub DocsWithoutImagesRecorded()
        Using db As New TestDatabase
            Dim frm As frmMain = Filled(db)
            ' Seeds a stale entry for D1, which has an image. If D1 were still present after the
            ' search, the earlier rows would not have been replaced.
            db.Scalar("INSERT INTO ConvReviewMissingDocsDB (DocID, DocNumber) VALUES (1, 'D1')")
            frm.miDocsWithoutImages.PerformClick()
            ' Only D1 has a row in Images, so exactly the documents with IDs 2 and 3 must be
            ' recorded, ordered by DocID.
            Assert.Equal({"2 D2", "3 M1"}, db.Rows("SELECT DocID, DocNumber FROM ConvReviewMissingDocsDB ORDER BY DocID").Cast(Of DataRow).Select(Function(r) r(0).ToString & " " & r(1).ToString))
        End Using
    End Sub

    ''' <summary>Both View conversion log entries show frmLog listing the log rows (by names, or through the shared connection).</summary>
    <Fact>
    Public Sub ViewConversionLogListsRows()
        Using db As New TestDatabase
            Dim frm As frmMain = Filled(db)
            Dim iRows As Integer = -1
            ' Captures the grid's row count from whichever frmLog is shown. It starts at -1 so
            ' that a form that is never shown fails the count check.
            Dim look As Action(Of Form) = Sub(f) iRows = CType(f, Conversions.frmLog).dgvLog.Rows.Count
            Assert.Single(FormTests.Answer(Sub() frm.ViewConversionLogToolStripMenuItem.PerformClick(), look))
            ' Filled inserted three ConversionLog rows, so the grid shows 3.
            Assert.Equal(3, iRows)
            Try
                ' The second menu entry works through the shared connection. Setting an unknown
                ' database name shows that it does not reconnect by the name in the form.
                GlobalMethods.SharedConnection = db.Connection
                frm.txtDestDatabase.Text = "nosuchdb"
                iRows = -1
                Assert.Single(FormTests.Answer(Sub() frm.ViewConversionLogToolStripMenuItem1.PerformClick(), look))
                Assert.Equal(3, iRows)
            Finally
                ' Cleared in Finally so that later tests, which run one at a time in this
                ' assembly, don't inherit the test connection.
                GlobalMethods.SharedConnection = Nothing
            End Try
        End Using
    End Sub
End Class
