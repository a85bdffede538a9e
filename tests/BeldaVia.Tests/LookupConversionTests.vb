''' <summary>
''' Tests the lookup conversions in modMain: instruments, the later renaming of instrument codes,
''' subdivisions and customers. Private routines are reached by name through
''' TestDatabase.RunPrivate, and public ones are called directly. Feed runs a routine once per
''' source row with the reader already on that row, and Logs returns ConversionLog type, section and
''' comment in insert order. ProcessInstruments needs the result of _getTabDefaults, read once
''' before the rows and passed to every call. FixCustomerSelectionNames is run only after all
''' customers are stored, because its labels depend on which names repeat.
''' </summary>
Public Class LookupConversionTests
    Private Shared Sub Feed(source As DataTableReader, process As Action(Of Object))
        While source.Read
            process(source)
        End While
    End Sub

    Private Shared Function Logs(db As TestDatabase) As String()
        ' Ordering by ConversionLogID makes the array follow the order in which entries were
        ' logged.
        Return db.Rows("SELECT Type, ConversionSection, Comment FROM ConversionLog ORDER BY ConversionLogID").Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray
    End Function

    ''' <summary>ProcessInstruments composes codes, falls back to the code for a blank name, cuts a long code and takes tab flags from Options (a missing option reads as not shown).</summary>
    <Fact>
    Public Sub ProcessInstrumentsStoresRowsWithTabDefaults()
        ' The SqlCommand is bound to the test connection because _getTabDefaults takes a command,
        ' not a connection. It is reused after the option is deleted.
        Using db As New TestDatabase, cmd As New SqlCommand With {.Connection = db.Connection}
            Dim tabs As Object = TestDatabase.RunPrivate("_getTabDefaults", cmd)
            ' Rows cover a name with a description, a NULL description, and a DOC_NAME long enough
            ' to overflow the code.
            Feed(TestDatabase.Source("DOC_TYPE|DOC_NAME|DESCRIPT", "12|WAR DEED|WARRANTY DEED", "13|QC|NULL", "14|A VERY LONG INSTRUMENT CODE NAME|LONG"),
                 Sub(r) TestDatabase.RunPrivate("ProcessInstruments", r, db.Connection, New Status(3), tabs))
            ' The filter drops any instrument named CONVERSION, so only rows from this feed are
            ' compared.
            Dim rows = db.Rows("SELECT Name, Code, ShowFeeTab, ShowExtendedTab FROM Instruments WHERE Name <> 'CONVERSION' ORDER BY InstrumentID")
            ' The code is DOC_NAME with spaces turned into hyphens, plus "-" and DOC_TYPE, so "WAR
            ' DEED" and 12 give "WAR-DEED-12". Name comes from DESCRIPT, or falls back to the code
            ' name "QC" when DESCRIPT is NULL. The long code is 35 characters, cut to 30 at
            ' "...CODE-NA".
            Assert.Equal({"WARRANTY DEED|WAR-DEED-12", "QC|QC-13", "LONG|A-VERY-LONG-INSTRUMENT-CODE-NA"}, rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1)).ToArray)
            ' Both tab flags come from the Options rows in the test database, not from the source
            ' rows.
            Assert.True(CBool(rows(0)("ShowFeeTab")))
            Assert.False(CBool(rows(0)("ShowExtendedTab")))
            Assert.Equal({"Invalid_Length|Instruments|Code of instrument LONG is longer than 30 characters and was cut"}, Logs(db))
            ' After the option row is deleted, re-reading the defaults checks that a missing key
            ' reads as False.
            db.Scalar("DELETE FROM Options WHERE OptionKey = 'default_fees_tab'")
            Assert.False(DirectCast(TestDatabase.RunPrivate("_getTabDefaults", cmd), BeldaVia.Modules.InstrumentTabDefaults).ShowFees)
        End Using
    End Sub

    ''' <summary>ProcessInstrumentUpdates renames each composed code to the source ID and logs an over-long name.</summary>
    <Fact>
    Public Sub ProcessInstrumentUpdatesRenamesCodes()
        Using db As New TestDatabase
            db.Scalar("INSERT INTO Instruments (Name, Code) VALUES ('WARRANTY DEED', 'WAR-DEED-12')")
            db.Scalar("INSERT INTO Instruments (Name, Code) VALUES ('LIEN', 'LN-14')")
            ' Rows are matched by the composed code: "WAR DEED" and 12 give "WAR-DEED-12", and
            ' "LN" and 14 give "LN-14". The second DESCRIPT is 55 characters long.
            Feed(TestDatabase.Source("DOC_TYPE|DOC_NAME|DESCRIPT", "12|WAR DEED|WARRANTY DEED", "14|LN|" & New String("L"c, 55)),
                 Sub(r) TestDatabase.RunPrivate("ProcessInstrumentUpdates", r, db.Connection, New Status(2)))
            ' After the update each code is just the source DOC_TYPE.
            Assert.Equal({"12", "14"}, db.Rows("SELECT Code FROM Instruments WHERE Name <> 'CONVERSION' ORDER BY InstrumentID").Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray)
            Assert.Equal({"Invalid_Length|Instruments|InstrumentName is longer than 50 characters and was cut"}, Logs(db))
        End Using
    End Sub

    ''' <summary>ProcessSubdivisions stores named rows, logs a blank name (not stored) and cuts a long code.</summary>
    <Fact>
    Public Sub ProcessSubdivisionsStoresNamedRows()
        Using db As New TestDatabase
            ' The second row has no name. The third code is 22 characters, which is over the
            ' 20-character limit.
            Feed(TestDatabase.Source("SUBDIVNA|SUBDIVCD", "OAK HILLS|OH", "|XX", "PINE RIDGE|PR-0123456789012345678"),
                 Sub(r) modMain.ProcessSubdivisions(r, db.Connection, New Status(3)))
            ' The blank-name row is not stored, and "PR-0123456789012345678" keeps its first 20
            ' characters.
            Assert.Equal({"OAK HILLS|OH", "PINE RIDGE|PR-01234567890123456"}, db.Rows("SELECT Name, Code FROM Subdivisions ORDER BY SubdivisionID").Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1)).ToArray)
            ' Contains is used instead of Equal, so log order and any other entries are not
            ' checked here.
            Dim sLogs As String() = Logs(db)
            Assert.Contains("Invalid_Entry|Subdivisions|SubdivisionName: Subdivision name is blank, the subdivision will not be stored", sLogs)
            Assert.Contains("Invalid_Length|Subdivisions|SubdivisionCode is longer than 20 characters and was cut", sLogs)
        End Using
    End Sub

    ''' <summary>ProcessCustomers splits city/state/zip, cleans control characters, logs an over-long address; FixCustomerSelectionNames labels duplicates by city.</summary>
    <Fact>
    Public Sub ProcessCustomersAndFixSelectionNames()
        Using db As New TestDatabase
            ' The form instance is shared between tests, so the cancel box is cleared to start
            ' from a known state.
            TestDatabase.Form.CheckBoxCancel.Checked = False
            ' The state map is read once from the database and passed to every row. It lets
            ' "TEXAS" become "TX".
            Dim stateMap = GlobalMethods.GetStateMap(db.Connection)
            ' Rows cover a plain "city state zip" line, a two-word city with a full state name and
            ' a ZIP+4, a name with control character 7 and no zip, and an address of 51
            ' characters.
            Feed(TestDatabase.Source("DELIVER_TO|ADDRESS|ADDRESS2|City|CUST_NUMB", "SMITH JOHN|1 MAIN ST||AUSTIN TX 78701|C1",
                                     "SMITH JOHN|2 OAK ST|STE 4|SAN ANTONIO TEXAS 78201-1234|C2", "BELL" & Chr(7) & "CO|3 ELM||DALLAS TX|C3",
                                     "ACME|" & New String("A"c, 51) & "||WACO TX 76701|C4"),
                 Sub(r) modMain.ProcessCustomers(r, db.Connection, New Status(4), Nothing, stateMap))
            modMain.FixCustomerSelectionNames(db.Connection)
            ' Traced: both SMITH JOHN rows get " - " and their city appended, while the unique
            ' BELLCO keeps its bare name. "SAN ANTONIO TEXAS 78201-1234" splits into city, "TX"
            ' and the full ZIP+4. The ACME row does not appear.
            Assert.Equal({"SMITH JOHN|AUSTIN|TX|78701|C1|SMITH JOHN - AUSTIN", "SMITH JOHN|SAN ANTONIO|TX|78201-1234|C2|SMITH JOHN - SAN ANTONIO", "BELLCO|DALLAS|TX||C3|BELLCO"},
                         db.Rows("SELECT Name, City, State, Zip, ExternalID, SelectionName FROM Customers ORDER BY CustomerID").Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray)
            ' The 51-character address ends as an Exception entry for ACME and the row is not
            ' stored. The control-character cleanup logs a Data_Correction.
            Assert.Equal({"Data_Correction|Customers|Control or non-printing characters removed", "Exception|Customers|Exception occurred processing customer record for ACME"}, Logs(db))
        End Using
    End Sub
End Class
