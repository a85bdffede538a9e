Imports System.IO
Imports System.Data.SqlClient

''' <summary>
''' The reports on a converted destination database: each writes a plain text file into the log
''' folder, replacing the file an earlier run left; FindDocumentsWithoutImages fills
''' ConvReviewMissingDocsDB instead.
''' </summary>
Partial Module GlobalMethods

    ''' <summary>
    ''' Writes ConversionReport.txt: the ConversionLog entries counted by section and type, then
    ''' every entry.
    ''' </summary>
    ''' <param name="con">Open connection to the destination database</param>
    ''' <param name="logFolder">Folder the report file is written to</param>
    ''' <param name="status">Progress display, advanced once per entry written</param>
    Public Sub DoConversionReport(con As SqlConnection, logFolder As String, status As Status)
        Dim dtCounts As DataTable = ReadReportRows(con, "SELECT ConversionSection, Type, COUNT(*) AS Total FROM ConversionLog GROUP BY ConversionSection, Type ORDER BY ConversionSection, Type")
        Dim dtEntries As DataTable = ReadReportRows(con, "SELECT ConversionLogID, DocID, DocNumber, ConversionSection, Type, OriginalValue, NewValue, Comment, Exception FROM ConversionLog ORDER BY ConversionLogID")
        Dim lstLines As List(Of String) = ReportHeader("Conversion report", con)

        status.UpdateStatus("Writing conversion report", False)
        lstLines.Add("Log entries by section and type")
        lstLines.Add(String.Format("{0,-20} {1,-20} {2,10}", "Section", "Type", "Entries"))
        For Each row As DataRow In dtCounts.Rows
            lstLines.Add(String.Format("{0,-20} {1,-20} {2,10}", row("ConversionSection").ToString, row("Type").ToString, row("Total")))
        Next
        lstLines.Add(String.Format("{0,-41} {1,10}", "Total", dtEntries.Rows.Count))
        lstLines.Add(String.Empty)
        lstLines.Add("Log entries")
        For Each row As DataRow In dtEntries.Rows
            status.incrementCount()
            lstLines.Add(String.Format("{0}: doc {1} (ID {2}) {3}/{4}: {5} [{6}] -> [{7}] {8}", row("ConversionLogID"), row("DocNumber").ToString, row("DocID"),
                                       row("ConversionSection").ToString, row("Type").ToString, row("Comment").ToString,
                                       row("OriginalValue").ToString, row("NewValue").ToString, row("Exception").ToString).TrimEnd)
        Next
        File.WriteAllLines(Path.Combine(logFolder, "ConversionReport.txt"), lstLines)
        status.UpdateStatus("Conversion report written", False)
    End Sub

    ''' <summary>
    ''' Writes DocCountReport.txt: the documents counted by department and instrument, then the
    ''' number of documents.
    ''' </summary>
    ''' <param name="con">Open connection to the destination database</param>
    ''' <param name="logFolder">Folder the report file is written to</param>
    Public Sub DoDocCountsReport(con As SqlConnection, logFolder As String)
        Dim dtCounts As DataTable = ReadReportRows(con, "SELECT dep.Name AS Department, i.Name AS Instrument, COUNT(d.DocID) AS Total FROM Documents d " &
                                                        "LEFT JOIN Departments dep ON dep.DepartmentID = d.DepartmentID " &
                                                        "LEFT JOIN DocInstruments di ON di.DocumentID = d.DocID " &
                                                        "LEFT JOIN Instruments i ON i.InstrumentID = di.InstrumentID " &
                                                        "GROUP BY dep.Name, i.Name ORDER BY dep.Name, i.Name")
        Dim lstLines As List(Of String) = ReportHeader("Document count report", con)

        lstLines.Add(String.Format("{0,-20} {1,-40} {2,10}", "Department", "Instrument", "Documents"))
        For Each row As DataRow In dtCounts.Rows
            lstLines.Add(String.Format("{0,-20} {1,-40} {2,10}", If(IsDBNull(row("Department")), "(none)", row("Department")), If(IsDBNull(row("Instrument")), "(none)", row("Instrument")), row("Total")))
        Next
        lstLines.Add(String.Format("{0,-61} {1,10}", "Total documents", CountReportRows(con, "SELECT COUNT(*) FROM Documents")))
        File.WriteAllLines(Path.Combine(logFolder, "DocCountReport.txt"), lstLines)
    End Sub

    ''' <summary>
    ''' Writes MarriageLicenseReport.txt: the marriage licenses, parties and witnesses counted,
    ''' then each license that does not have exactly two parties.
    ''' </summary>
    ''' <param name="con">Open connection to the destination database</param>
    ''' <param name="logFolder">Folder the report file is written to</param>
    Public Sub DoMarriageLicenseBalanceReport(con As SqlConnection, logFolder As String)
        Dim dtUnbalanced As DataTable = ReadReportRows(con, "SELECT l.LicenseID, l.LicenseNumber, COUNT(p.PartyID) AS Parties FROM MarriageLicenses l " &
                                                            "LEFT JOIN MarriageParties p ON p.LicenseID = l.LicenseID " &
                                                            "GROUP BY l.LicenseID, l.LicenseNumber HAVING COUNT(p.PartyID) <> 2 ORDER BY l.LicenseNumber, l.LicenseID")
        Dim lstLines As List(Of String) = ReportHeader("Marriage license balancing report", con)

        lstLines.Add(String.Format("{0,-30} {1,10}", "Marriage licenses", CountReportRows(con, "SELECT COUNT(*) FROM MarriageLicenses")))
        lstLines.Add(String.Format("{0,-30} {1,10}", "Marriage parties", CountReportRows(con, "SELECT COUNT(*) FROM MarriageParties")))
        lstLines.Add(String.Format("{0,-30} {1,10}", "Marriage witnesses", CountReportRows(con, "SELECT COUNT(*) FROM MarriageWitnesses")))
        lstLines.Add(String.Empty)
        lstLines.Add(String.Format("Licenses without two parties: {0}", dtUnbalanced.Rows.Count))
        For Each row As DataRow In dtUnbalanced.Rows
            lstLines.Add(String.Format("License {0} (ID {1}): {2} parties", row("LicenseNumber").ToString, row("LicenseID"), row("Parties")))
        Next
        File.WriteAllLines(Path.Combine(logFolder, "MarriageLicenseReport.txt"), lstLines)
    End Sub

    ''' <summary>
    ''' Writes TitlesReport.txt: the Titles rows counted against the documents that carry a title
    ''' number, then the title numbers found only in Titles and those found only on documents.
    ''' </summary>
    ''' <param name="con">Open connection to the destination database</param>
    ''' <param name="logFolder">Folder the report file is written to</param>
    Public Sub DoTitlesBalancingReport(con As SqlConnection, logFolder As String)
        Dim dtTitlesOnly As DataTable = ReadReportRows(con, "SELECT t.TitleID, t.TitleNumber FROM Titles t LEFT JOIN Documents d ON d.TitleNumber = t.TitleNumber " &
                                                            "WHERE d.DocID IS NULL ORDER BY t.TitleNumber, t.TitleID")
        Dim dtDocsOnly As DataTable = ReadReportRows(con, "SELECT d.DocID, d.DocNumber, d.TitleNumber FROM Documents d LEFT JOIN Titles t ON t.TitleNumber = d.TitleNumber " &
                                                          "WHERE ISNULL(d.TitleNumber, '') <> '' AND t.TitleID IS NULL ORDER BY d.TitleNumber, d.DocID")
        Dim lstLines As List(Of String) = ReportHeader("Titles balancing report", con)

        lstLines.Add(String.Format("{0,-40} {1,10}", "Titles", CountReportRows(con, "SELECT COUNT(*) FROM Titles")))
        lstLines.Add(String.Format("{0,-40} {1,10}", "Documents with a title number", CountReportRows(con, "SELECT COUNT(*) FROM Documents WHERE ISNULL(TitleNumber, '') <> ''")))
        lstLines.Add(String.Empty)
        lstLines.Add(String.Format("Title numbers without a document: {0}", dtTitlesOnly.Rows.Count))
        For Each row As DataRow In dtTitlesOnly.Rows
            lstLines.Add(String.Format("Title {0} (ID {1})", row("TitleNumber").ToString, row("TitleID")))
        Next
        lstLines.Add(String.Empty)
        lstLines.Add(String.Format("Documents whose title number is not in Titles: {0}", dtDocsOnly.Rows.Count))
        For Each row As DataRow In dtDocsOnly.Rows
            lstLines.Add(String.Format("Title {0}: doc {1} (ID {2})", row("TitleNumber").ToString, row("DocNumber").ToString, row("DocID")))
        Next
        File.WriteAllLines(Path.Combine(logFolder, "TitlesReport.txt"), lstLines)
    End Sub

    ''' <summary>
    ''' Records each document that has no Images row in ConvReviewMissingDocsDB, after clearing
    ''' what an earlier search recorded there.
    ''' </summary>
    ''' <param name="con">Open connection to the destination database</param>
    ''' <param name="status">Progress display, advanced once per document recorded</param>
    Public Sub FindDocumentsWithoutImages(con As SqlConnection, status As Status)
        Dim dtDocs As DataTable = ReadReportRows(con, "SELECT d.DocID, d.DocNumber FROM Documents d LEFT JOIN Images i ON i.DocID = d.DocID WHERE i.ImageID IS NULL ORDER BY d.DocID")

        Using cmd As New SqlCommand("DELETE FROM ConvReviewMissingDocsDB", con)
            cmd.ExecuteNonQuery()
        End Using
        For Each row As DataRow In dtDocs.Rows
            Dim sDocNumber As String = row("DocNumber").ToString
            status.incrementCount()
            status.UpdateStatus("Doc without images: " & sDocNumber, False)
            Using cmd As New SqlCommand("INSERT INTO ConvReviewMissingDocsDB (DocID, DocNumber) VALUES (@DocID, @DocNumber)", con)
                cmd.Parameters.AddWithValue("@DocID", row("DocID"))
                cmd.Parameters.AddWithValue("@DocNumber", sDocNumber)
                cmd.ExecuteNonQuery()
            End Using
        Next
        status.UpdateStatus(String.Format("{0} docs without images recorded", dtDocs.Rows.Count), False)
    End Sub

    Private Function ReadReportRows(con As SqlConnection, sql As String) As DataTable
        Dim dtRows As New DataTable
        Using cmd As New SqlCommand(sql, con), reader As SqlDataReader = cmd.ExecuteReader()
            dtRows.Load(reader)
        End Using
        Return dtRows
    End Function

    Private Function CountReportRows(con As SqlConnection, sql As String) As Integer
        Using cmd As New SqlCommand(sql, con)
            Return CInt(cmd.ExecuteScalar())
        End Using
    End Function

    Private Function ReportHeader(title As String, con As SqlConnection) As List(Of String)
        Return New List(Of String) From {title, String.Format("Database: {0}\{1}", con.DataSource, con.Database), String.Format("Created: {0:yyyy-MM-dd HH:mm:ss}", Now), String.Empty}
    End Function

End Module
