Imports ConversionStorage.Domain

Public Class ValidatorTests
    ''' <summary>
    ''' Shared by the validator calls in a test. Each test gets a new instance, so every test starts
    ''' with an empty list.
    ''' </summary>
    Private ReadOnly logs As New List(Of ConversionLog)
    Private ReadOnly logTemplate As New ConversionLog With {.DocNumber = "D1", .ConversionSection = "Legals"}

    Private Function Logged() As String()
        ' Flattens each entry to Type|OriginalValue|NewValue, for example
        ' "Invalid_Length|Oregon|Or".
        Return logs.Select(Function(l) String.Join("|", l.Type, l.OriginalValue, l.NewValue)).ToArray
    End Function

    ''' <summary>ImagesValidator throws on a zero DocID or page and on a blank or over-long name or path; Validate needs all four.</summary>
    <Fact>
    Public Sub ImagesValidatorRules()
        Dim validator As New ImagesValidator
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() validator.setDocID(0))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() validator.setPageNumber(0))
        ' 30 characters is accepted below, so 31 is the first rejected length. The empty string is
        ' rejected too.
        For Each sBad As String In {"", New String("f"c, 31)}
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() validator.setFileName(sBad))
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() validator.setRelativePath(sBad))
        Next
        validator.setDocID(5)
        validator.setPageNumber(2)
        validator.setFileName(New String("f"c, 30))
        ' Validate gives Nothing until the relative path is set as well, even though the other
        ' three values are valid.
        Assert.Null(validator.Validate())
        validator.setRelativePath("RECORDER\D1")
        Dim img As Image = validator.Validate()
        Assert.Equal({"5", "2", New String("f"c, 30), "RECORDER\D1"}, {img.DocID.ToString, img.PageNumber.ToString, img.FileName, img.RelativePath})
    End Sub

    ''' <summary>CustomersValidator throws over a limit, maps the state through StateMap, latches credit, appends notes and needs a name.</summary>
    <Fact>
    Public Sub CustomersValidatorRules()
        Dim validator As New CustomersValidator With {.StateMap = New List(Of Tuple(Of String, String)) From {Tuple.Create("TEXAS", "TX")}}
        Assert.Null(validator.Validate())
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() validator.setName(New String("n"c, 51)))
        ' Ten characters is over the zip limit, so this throws.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() validator.setZip("78701-12345"))
        ' A state name that is not in StateMap throws rather than passing through unmapped.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() validator.setState("Oregon"))
        validator.setName("ACME")
        ' The map is matched whatever the case, so "texas" becomes "TX".
        validator.setState("texas")
        ' The trailing comma is stripped from the city.
        validator.setCity("AUSTIN,")
        validator.setCredit(True)
        ' Credit latches: once True, a later False leaves it True.
        validator.setCredit(False)
        validator.setNotes("a")
        ' Notes accumulate, joined with Environment.NewLine.
        validator.setNotes("b")
        Dim customer As Customer = validator.Validate()
        Assert.Equal({"ACME", "TX", "AUSTIN", "True", "a" & Environment.NewLine & "b", "ACME"},
                     {customer.CustName, customer.CustState, customer.CustCity, customer.CustCredit.ToString, customer.Notes, customer.SelectionName})
    End Sub

    ''' <summary>DocumentsValidator: doc number range, early recording date, return state mapping/stripping/cut, notes appending.</summary>
    <Fact>
    Public Sub DocumentsValidatorRules()
        Dim validator As New DocumentsValidator
        Assert.Null(validator.Validate(logs))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() validator.setDocNumber(""))
        ' 21 characters is over the doc number limit, so this throws.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() validator.setDocNumber(New String("1"c, 21)))
        validator.setDocNumber("D1")
        ' A recording date of 1700 is replaced by DEFAULT_DATE. Logged in the last assertion shows
        ' that this replacement adds no log entry.
        validator.setRecordingDateTime(#1/1/1700#, #1/1/2000#, logs, logTemplate)
        Assert.Equal(modMain.DEFAULT_DATE, validator.Validate(logs).RecordDateTime)
        ' " MONTANA " is trimmed and mapped to MT, and "N.Y." loses its dots to give NY. "Oregon"
        ' is not mapped and is cut to two characters, "Or"; only this cut is logged.
        For Each sState As String() In {({" MONTANA ", "MT"}), ({"N.Y.", "NY"}), ({"Oregon", "Or"})}
            validator.setReturnState(sState(0), logs, logTemplate)
            Assert.Equal(sState(1), validator.Validate(logs).ReturnState)
        Next
        validator.setNotes("A", logs, logTemplate)
        ' A whitespace-only note is skipped, so no blank line appears between A and B.
        validator.setNotes("  ", logs, logTemplate)
        validator.setNotes("B", logs, logTemplate)
        Assert.Equal("A" & Environment.NewLine & "B", validator.Validate(logs).Notes)
        Assert.Equal({"Invalid_Length|Oregon|Or"}, Logged())
    End Sub

    ''' <summary>InstrumentsValidator logs a blank name (Validate gives Nothing) and cuts a long code.</summary>
    <Fact>
    Public Sub InstrumentsValidatorRules()
        Dim validator As New InstrumentsValidator
        ' A blank name is logged as Invalid_Entry with the original " " and an empty new value,
        ' and it leaves the validator unable to produce an instrument.
        validator.setInstrumentName(" ", logs)
        Assert.Null(validator.Validate())
        validator.setInstrumentName("DEED", logs)
        ' A 31-character code is cut to 30 and logged with both the original and the cut value.
        validator.setCode(New String("C"c, 31), "DEED", logs)
        Assert.Equal(New String("C"c, 30), validator.Validate().Code)
        Assert.Equal({"Invalid_Entry| |", "Invalid_Length|" & New String("C"c, 31) & "|" & New String("C"c, 30)}, Logged())
    End Sub

    ''' <summary>SubdivisionsValidator logs a blank value only when required, gives Nothing without a name and cuts a long name.</summary>
    <Fact>
    Public Sub SubdivisionsValidatorRules()
        Dim validator As New SubdivisionsValidator
        validator.setSubdivisionName("", True, logs, logTemplate)
        ' A blank code that is not required is not logged, so only the required blank name adds an
        ' entry.
        validator.setSubdivisionCode("", False, logs, logTemplate)
        Assert.Null(validator.Validate())
        validator.setSubdivisionName(New String("S"c, 101), True, logs, logTemplate)
        ' A 101-character name is cut to 100 and logged as Invalid_Length.
        Assert.Equal(100, validator.Validate().Name.Length)
        Assert.Equal({"Invalid_Entry", "Invalid_Length"}, logs.Select(Function(l) l.Type).ToArray)
    End Sub

    ''' <summary>LegalsValidator gives Nothing without a document, cuts a long block with a log and skips blank notes.</summary>
    <Fact>
    Public Sub LegalsValidatorRules()
        Dim validator As New LegalsValidator
        ' The long block is cut and logged even before a DocID is set, although Validate still
        ' gives Nothing until then.
        validator.setBlock(New String("B"c, 21), logs, logTemplate)
        Assert.Null(validator.Validate())
        validator.setDocID(7)
        validator.setNotes("X")
        validator.setNotes(" ")
        validator.setNotes("Y")
        Dim legal As Legal = validator.Validate()
        Assert.Equal({New String("B"c, 20), "X" & Environment.NewLine & "Y"}, {legal.Block, legal.Notes})
        Assert.Equal({"Invalid_Length|" & New String("B"c, 21) & "|" & New String("B"c, 20)}, Logged())
    End Sub

    ''' <summary>RelatedDocsValidator logs a required blank number, gives Nothing without a document and cuts a long page.</summary>
    <Fact>
    Public Sub RelatedDocsValidatorRules()
        Dim validator As New RelatedDocsValidator
        ' The blank number that is not required adds no entry. The required empty one that follows
        ' logs Invalid_Entry with empty values.
        validator.setRelatedDocNumber(" ", False, logs, logTemplate)
        validator.setRelatedDocNumber("", True, logs, logTemplate)
        ' An 11-character page is cut to 10 and logged.
        validator.setRelatedPage("12345678901", logs, logTemplate)
        Assert.Null(validator.Validate())
        validator.setDocID(3)
        Assert.Equal("1234567890", validator.Validate().RelatedPage)
        Assert.Equal({"Invalid_Entry||", "Invalid_Length|12345678901|1234567890"}, Logged())
    End Sub
End Class
