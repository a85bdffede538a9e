Imports ConversionStorage.Domain

Public Class GlobalMethodsTests
    ''' <summary>ProcessCustomers reads a missing column and a DBNull as blank and logs the cleaned name with its old and new text.</summary>
    <Fact>
    Public Sub CustomerRowReadsBlanksAndLogsCleanedName()
        ' Each test builds its own TestDatabase, and the Using block disposes it when the test
        ' ends.
        Using db As New TestDatabase
            ' Header and row are pipe-separated. ADDRESS is given as NULL and no ADDRESS2 or City
            ' column exists, so both the null and the missing fields should come through as blank.
            ' The name holds control character 7.
            Dim drSource As DataTableReader = TestDatabase.Source("DELIVER_TO|ADDRESS|CUST_NUMB", "ACME" & ChrW(7) & " CO|NULL|C9")
            ' ProcessCustomers works on the reader's current row, so the reader must be moved onto
            ' the first row before the call.
            drSource.Read()
            modMain.ProcessCustomers(drSource, db.Connection, New Status(0), Nothing, GlobalMethods.GetStateMap(db.Connection))
            ' Traced: control character 7 is dropped, giving "ACME CO". Address1 comes from the
            ' NULL and Address2 and City from absent columns, so all three are empty. ExternalID
            ' takes CUST_NUMB "C9".
            Assert.Equal({"ACME CO||||C9"}, db.Rows("SELECT Name, Address1, Address2, City, ExternalID FROM Customers").Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray)
            ' The correction log keeps the text both before and after cleaning, so OriginalValue
            ' still holds character 7.
            Assert.Equal({"Data_Correction|Customers|ACME" & ChrW(7) & " CO|ACME CO"}, db.Rows("SELECT Type, ConversionSection, OriginalValue, NewValue FROM ConversionLog").Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray)
        End Using
    End Sub

    ''' <summary>
    ''' Each call moves the reader to its next row, so successive calls walk the source rows in
    ''' order. The three fields go through three different readers and then into DocumentsValidator.
    ''' The single log object tags every entry with DocNumber D1 and section Documents.
    ''' </summary>
    Private Shared Function ReadDates(drSource As DataTableReader, logs As List(Of ConversionLog)) As Document
        Dim log As New ConversionLog With {.DocNumber = "D1", .ConversionSection = "Documents"}
        Dim validator As New DocumentsValidator
        drSource.Read()
        validator.setDocNumber("D1")
        ' DEFAULT_DATE is the fallback value, so a blank or bad REC_DATE still gives a
        ' RecordDateTime rather than Nothing.
        validator.setRecordingDateTime(GlobalMethods.GetDataFieldAsDateTime(drSource, "REC_DATE", logs, log), modMain.DEFAULT_DATE, logs, log)
        ' fixDates normalises the raw text before ParseDateTime runs. The "Doc Date" label, not
        ' the column name, is what appears in this field's log comment.
        validator.setDocumentDate(GlobalMethods.ParseDateTime(GlobalMethods.fixDates(GlobalMethods.GetDataField(drSource, "DOC_DATE"), "Doc Date", log, logs), "Doc Date", logs, log, ""), logs, log)
        validator.setDateReturned(GlobalMethods.GetDataFieldAsDate(drSource, "DATE_POST", logs, log), logs, log)
        Return validator.Validate(logs)
    End Function

    ''' <summary>The date readers as the document routine feeds DocumentsValidator: good, blank and bad text.</summary>
    <Fact>
    Public Sub DateReadersOnGoodBlankAndBadText()
        Dim logs As New List(Of ConversionLog)
        ' Row 1 holds good dates in three shapes: a two-digit year, compact yyyymmdd and ISO. Row
        ' 2 holds blank forms: NULL, an empty "  /  /" mask and an empty string. Row 3 holds
        ' impossible dates and plain text.
        Dim drSource As DataTableReader = TestDatabase.Source("REC_DATE|DOC_DATE|DATE_POST", "1/5/01|20010104|2001-01-06", "NULL|  /  /|", "13/45/2001|ABC|1/32/2001")
        Dim doc As Document = ReadDates(drSource, logs)
        Assert.Equal({#1/5/2001#, #1/4/2001#, #1/6/2001#}, {doc.RecordDateTime, doc.DocumentDate.Value, doc.DateReturned.Value})
        ' A 24-hour time that still carries "PM" resolves to 14:15, not 02:15 PM shifted again.
        ' The log object here is Nothing.
        Assert.Equal(#1/5/2001 2:15:00 PM#, GlobalMethods.ParseDateTime(GlobalMethods.fixDates("1/5/2001", "Rec Date", Nothing, logs) & " 14:15 PM", "RecDate", logs, Nothing, "").Value)
        Assert.Empty(logs)
        ' The first pass reads the blank row and logs nothing. The second pass reads the bad row
        ' and logs once per field.
        For i As Integer = 1 To 2
            doc = ReadDates(drSource, logs)
            Assert.Equal(modMain.DEFAULT_DATE, doc.RecordDateTime)
            Assert.Null(doc.DocumentDate)
            Assert.Null(doc.DateReturned)
        Next
        Assert.Equal({"Invalid_Date|D1|REC_DATE is not a valid date|13/45/2001", "Invalid_Date|D1|Doc Date is not a valid date|ABC", "Invalid_Date|D1|DATE_POST is not a valid date|1/32/2001"},
                     logs.Select(Function(l) String.Join("|", l.Type, l.DocNumber, l.Comment, l.OriginalValue)).ToArray)
    End Sub

    ''' <summary>Leaving the date box normalises a typed date and leaves other text alone.</summary>
    <Fact>
    Public Sub DateBoxNormalisesOnLeave()
        Dim box As Windows.Forms.TextBox = TestDatabase.Form.txtDate
        ' OnLeave is protected on Control, so it is invoked through reflection to raise Leave
        ' without moving focus.
        Dim onLeave As Reflection.MethodInfo = GetType(Windows.Forms.Control).GetMethod("OnLeave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' "010501" (six digits) and "01052001" (eight digits) both expand to 01/05/2001. Text that
        ' is not a date stays as typed.
        For Each sTyped As String In {"1/5/01", "010501", "01052001", "next week"}
            box.Text = sTyped
            onLeave.Invoke(box, {EventArgs.Empty})
            Assert.Equal(If(sTyped = "next week", sTyped, "01/05/2001"), box.Text)
        Next
    End Sub
End Class
