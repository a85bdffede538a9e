Imports System.Data.Odbc
Imports ConversionStorage.Domain

Public Class MarriageTests
    ''' <summary>
    ''' Fifteen columns; every data row below must supply fifteen comma-separated fields, empty ones
    ''' included.
    ''' </summary>
    Private Const HEADER As String = "DocNumber,MarriageDate,RecordDate,DocType,Party1First,Party1Middle,Party1Last,Party2First,Party2Middle,Party2Last,ReturnAddr1,ReturnCity,ReturnState,ReturnZip,Fee1"
    ''' <summary>
    ''' Doubled braces survive String.Format as literal braces, and {0} takes the folder path as
    ''' Dbq. Each .TXT file in that folder is read as a table.
    ''' </summary>
    Private Const TEXT_DRIVER As String = "Driver={{Microsoft Text Driver (*.txt; *.csv)}};Dbq={0};Extensions=asc,csv,tab,txt;"

    ''' <summary>
    ''' Snapshots every public shared field of modMain that is neither Const nor ReadOnly, then
    ''' restores them all in Finally. Values set during a run, such as marriageBrideTable or
    ''' deathRecDateField, would otherwise carry over into later tests, and the restore happens even
    ''' when an assertion fails.
    ''' </summary>
    Private Shared Sub KeepingFields(act As Action)
        ' IsLiteral excludes Const fields and IsInitOnly excludes ReadOnly ones, leaving only
        ' fields that can be written back.
        Dim saved As Dictionary(Of Reflection.FieldInfo, Object) = GetType(BeldaVia.modMain).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static).Where(Function(f) Not f.IsLiteral AndAlso Not f.IsInitOnly).ToDictionary(Function(f) f, Function(f) f.GetValue(Nothing))
        Try
            act()
        Finally
            For Each kv In saved
                kv.Key.SetValue(Nothing, kv.Value)
            Next
        End Try
    End Sub

    Private Shared Function ServeLicenses(ParamArray lines() As String) As String
        ' A GUID in "N" format gives each call its own folder, so tests never read each other's
        ' files.
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "marriage" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(sDir)
        ' The header and rows are joined with LF, and a final LF ends the last row.
        File.WriteAllText(Path.Combine(sDir, "MarriageData.TXT"), HEADER & vbLf & String.Join(vbLf, lines) & vbLf)
        TestDatabase.ServeTextFolder(sDir)
        Return sDir
    End Function

    ''' <summary>
    ''' The radio buttons and cancel box on the shared form are set before SetODBCVariables is
    ''' called. bAdd picks add mode when True and update mode when False.
    ''' </summary>
    Private Shared Sub ConvertText(db As TestDatabase, bAdd As Boolean, ParamArray lines() As String)
        Dim sDir As String = ServeLicenses(lines)
        Dim frm As BeldaVia.frmMain = TestDatabase.Form
        frm.radDb.Checked = False
        frm.radTxt.Checked = True
        frm.radAddDocs.Checked = bAdd
        frm.radUpdateDocs.Checked = Not bAdd
        frm.CheckBoxCancel.Checked = False
        frm.SetODBCVariables()
        ' The ODBC connection stays open only for the conversion and is closed by Using
        ' afterwards.
        Using con As New OdbcConnection(String.Format(TEXT_DRIVER, sDir))
            con.Open()
            BeldaVia.modMain.ConvertMarriageLicenses(con, db.Connection)
        End Using
    End Sub

    Private Shared Function Parties(db As TestDatabase, sLicense As String) As String()
        ' Parts are joined with spaces, so an empty middle name shows as a double space, as in "0
        ' MARY  JONES". Type 0 sorts before Type 1.
        Return db.Rows("SELECT p.Type, p.FirstName, p.MiddleName, p.LastName FROM MarriageParties p JOIN MarriageLicenses l ON l.LicenseID = p.LicenseID WHERE l.LicenseNumber = '" & sLicense & "' ORDER BY p.Type").Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)).ToArray
    End Function

    ''' <summary>Text mode: each license's document, license, key and parties stored; bad date and missing number logged; update mode rewrites instead of adding.</summary>
    <Fact>
    Public Sub ConvertsLicensesFromTextFile()
        KeepingFields(
            Sub()
                Using db As New TestDatabase
                    ' Rows: M-1 is complete, the second row has no DocNumber, M-2 has the
                    ' impossible date 31/31/2001, and M-3 has no middle names.
                    ConvertText(db, True, "M-1,6/1/2001,6/3/2001,CIVIL,JANE,A,DOE,JOHN,B,SMITH,1 MAIN ST,OMAHA,NE,68102,25",
                                ",6/1/2001,6/3/2001,CIVIL,X,,Y,Z,,W,,,,,",
                                "M-2,31/31/2001,6/4/2001,RELIGIOUS,MARY,,JONES,BOB,,BROWN,,,,,",
                                "M-3,7/1/2001,7/2/2001,CIVIL,ANN,,LEE,TOM,,RAY,,,,,")

                    ' Three documents are stored: the row without a number is dropped, while the
                    ' row with the bad date is kept.
                    Assert.Equal(3, CInt(db.Scalar("SELECT COUNT(*) FROM Documents d JOIN Departments p ON p.DepartmentID = d.DepartmentID WHERE p.Name = 'MARRIAGE'")))
                    ' The ConversionKey join requires a key row pairing the new DocID with the
                    ' source number "M-1".
                    Dim dr As DataRow = db.Rows("SELECT d.ReturnCity, l.CeremonyType, l.MarriageDate, k.Department FROM Documents d JOIN MarriageLicenses l ON l.DocID = d.DocID JOIN ConversionKey k ON k.DocID = d.DocID AND k.DocumentID = d.DocNumber WHERE d.DocNumber = 'M-1'")(0)
                    Assert.Equal({"OMAHA", "CIVIL", "MARRIAGE"}, {dr("ReturnCity"), dr("CeremonyType"), dr("Department")})
                    Assert.Equal(New Date(2001, 6, 1), CDate(dr("MarriageDate")))
                    Assert.Equal({"0 JANE A DOE", "1 JOHN B SMITH"}, Parties(db, "M-1"))
                    Assert.Equal({"0 MARY  JONES", "1 BOB  BROWN"}, Parties(db, "M-2"))
                    Assert.Equal({"0 ANN  LEE", "1 TOM  RAY"}, Parties(db, "M-3"))
                    ' The date log for M-2 carries both the stored document's DocID and the number
                    ' "M-2", in section Marriage.
                    Assert.Equal(1, CInt(db.Scalar("SELECT COUNT(*) FROM ConversionLog c JOIN Documents d ON d.DocID = c.DocID WHERE c.Type = 'Invalid_Date' AND c.DocNumber = 'M-2' AND d.DocNumber = 'M-2' AND c.ConversionSection = 'Marriage'")))
                    ' Exactly one exception is expected, from the row with no license number.
                    Assert.Equal(1, CInt(db.Scalar("SELECT COUNT(*) FROM ConversionLog WHERE Type = 'Exception' AND ConversionSection = 'Marriage'")))

                    ' Update mode rerun for M-1 with a changed last name and return city.
                    ConvertText(db, False, "M-1,6/1/2001,6/3/2001,CIVIL,JANE,A,DOE-SMITH,JOHN,B,SMITH,1 MAIN ST,LINCOLN,NE,68102,25")

                    ' The counts stay at 3 documents, 3 licenses and 6 parties, so the update
                    ' rewrote M-1 in place instead of adding rows.
                    Assert.Equal({3, 3, 6}, {CInt(db.Scalar("SELECT COUNT(*) FROM Documents")), CInt(db.Scalar("SELECT COUNT(*) FROM MarriageLicenses")), CInt(db.Scalar("SELECT COUNT(*) FROM MarriageParties"))})
                    Assert.Equal("LINCOLN", db.Scalar("SELECT ReturnCity FROM Documents WHERE DocNumber = 'M-1'"))
                    Assert.Equal({"0 JANE A DOE-SMITH", "1 JOHN B SMITH"}, Parties(db, "M-1"))
                End Using
            End Sub)
    End Sub

    ''' <summary>The Convert button in text mode with MARRIAGE and chkDocs converts the licenses.</summary>
    <Fact>
    Public Sub ConvertButtonRunsMarriageLicenses()
        KeepingFields(
            Sub()
                Using db As New TestDatabase
                    Dim sDir As String = ServeLicenses("M-9,6/1/2001,6/3/2001,CIVIL,JANE,,DOE,JOHN,,SMITH,,,,,")
                    Dim frm As BeldaVia.frmMain = TestDatabase.Form
                    ' PerformClick raises Click only when the button can be selected, and that
                    ' needs the form to be shown.
                    frm.Show()
                    frm.txtDestSql.Text = TestDatabase.Server
                    frm.txtDestDatabase.Text = db.Name
                    frm.txtSrcFiles.Text = sDir
                    frm.radDb.Checked = False
                    frm.radTxt.Checked = True
                    frm.radAddDocs.Checked = True
                    ' The combo box may not list the marriage department yet, and SelectedItem can
                    ' only pick an item that is in Items.
                    If Not frm.cboDepartments.Items.Contains(BeldaVia.modMain.MARRIAGE_DEPT_NAME) Then frm.cboDepartments.Items.Add(BeldaVia.modMain.MARRIAGE_DEPT_NAME)
                    frm.cboDepartments.SelectedItem = BeldaVia.modMain.MARRIAGE_DEPT_NAME
                    ' Every other conversion option is cleared so the click runs only the document
                    ' conversion.
                    For Each chk As CheckBox In {frm.chkInst, frm.chkUpdateInstruments, frm.chkSubdiv, frm.chkCust, frm.chkSubDivLegal, frm.chkTownshipLegal, frm.chkPropLegal, frm.chkLegalRemarks, frm.chkRelated}
                        chk.Checked = False
                    Next
                    frm.chkDocs.Checked = True
                    ' Every 200 ms the tick closes the most recent modal form, so any dialog
                    ' opened during the click cannot block the synchronous PerformClick from
                    ' returning.
                    Using tmr As New Timer With {.Interval = 200}
                        AddHandler tmr.Tick, Sub()
                                                 Dim dlg As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal)
                                                 If dlg IsNot Nothing Then dlg.Close()
                                             End Sub
                        tmr.Start()
                        frm.btnConvert.PerformClick()
                    End Using

                    Assert.Equal("Conversion finished", frm.lblStatus.Text)
                    ' The run leaves deathRecDateField set to "RecordDate". KeepingFields puts the
                    ' earlier value back afterwards.
                    Assert.Equal("RecordDate", BeldaVia.modMain.deathRecDateField)
                    Assert.Equal(1, CInt(db.Scalar("SELECT COUNT(*) FROM MarriageLicenses l JOIN Documents d ON d.DocID = l.DocID WHERE l.LicenseNumber = 'M-9' AND d.DocNumber = 'M-9'")))
                End Using
            End Sub)
    End Sub

    ''' <summary>With bride and groom tables set, the parties of a license come from those tables, read through the run's source connection.</summary>
    <Fact>
    Public Sub ReadsPartiesFromBrideAndGroomTables()
        KeepingFields(
            Sub()
                Using db As New TestDatabase
                    ' License 101 has blank party names in the main file, so the expected names
                    ' can only come from the bride and groom files.
                    Dim sDir As String = ServeLicenses("101,6/1/2001,6/3/2001,CIVIL,,,,,,,,,,,")
                    ' Brides.TXT also holds 102, which has no license. Only the row for 101 should
                    ' be used.
                    File.WriteAllText(Path.Combine(sDir, "Brides.TXT"), "docnumber,party1first,party1middle,party1last" & vbLf & "101,JANE,,DOE" & vbLf & "102,ANN,,LEE" & vbLf)
                    File.WriteAllText(Path.Combine(sDir, "Grooms.TXT"), "docnumber,party1first,party1middle,party1last" & vbLf & "101,JOHN,,SMITH" & vbLf)
                    ' The folder is served again after the two extra files are written.
                    TestDatabase.ServeTextFolder(sDir)
                    TestDatabase.Form.radTxt.Checked = True
                    TestDatabase.Form.radAddDocs.Checked = True
                    TestDatabase.Form.SetODBCVariables()
                    ' Both table names are set directly on the module, and KeepingFields restores
                    ' them when the test ends.
                    BeldaVia.modMain.marriageBrideTable = "Brides.TXT"
                    BeldaVia.modMain.marriageGroomTable = "Grooms.TXT"
                    Using con As New OdbcConnection(String.Format(TEXT_DRIVER, sDir))
                        con.Open()
                        BeldaVia.modMain.ConvertMarriageLicenses(con, db.Connection)
                    End Using
                    ' The bride is stored as Type 0 and the groom as Type 1.
                    Assert.Equal({"0 JANE  DOE", "1 JOHN  SMITH"}, Parties(db, "101"))
                End Using
            End Sub)
    End Sub

    ''' <summary>Two witnesses and the officiant are stored from a row (state name mapped); update mode changes the stored witness.</summary>
    <Fact>
    Public Sub StoresAndUpdatesWitnesses()
        KeepingFields(
            Sub()
                Using db As New TestDatabase
                    TestDatabase.Form.SetOLEMarriageVariables()
                    ' Twelve columns: name, city and state for two witnesses, then the officiant's
                    ' name, title and address.
                    Dim sHeader As String = "Witness1Name|Witness1City|Witness1State|Witness2Name|Witness2City|Witness2State|CeremonyPerformedBy|PerformedByTitle|PerformedByAddress|PerformedByCity|PerformedByState|PerformedByZip"
                    Dim logs As New List(Of ConversionLog)
                    Dim log As New ConversionLog With {.DocNumber = "M-7", .ConversionSection = "Marriage"}
                    ' The first run adds both witnesses and the officiant. The second run, in
                    ' update mode, changes only witness 1's city to BELLEVUE and passes NULL for
                    ' every other field.
                    For Each run In {Tuple.Create("ANN LEE|OMAHA|NEBRASKA|TOM RAY|LINCOLN|NE|REV. JOHN POE|PASTOR|5 CHURCH RD|OMAHA|NE|68102", "Add Records"),
                                     Tuple.Create("ANN LEE|BELLEVUE|NE|NULL|NULL|NULL|NULL|NULL|NULL|NULL|NULL|NULL", "Update Records")}
                        Using dr As DataTableReader = TestDatabase.Source(sHeader, run.Item1)
                            dr.Read()
                            ' 7 is the LicenseID that the assertion below queries. The last
                            ' argument selects add or update mode.
                            BeldaVia.modMain.processWitnessData(dr, db.Connection, 1, "M-7", log, logs, 7, run.Item2)
                        End Using
                    Next

                    ' Neither run logs anything into the shared list.
                    Assert.Empty(logs)
                    ' Three rows remain, so the update added nothing. Witness 1 shows the new
                    ' city, while witness 2 and the officiant (Type 1) keep their first-run values
                    ' despite the NULLs. Empty Street, Zip and Title show as adjacent spaces.
                    Assert.Equal({"0 ANN LEE  BELLEVUE NE  ", "0 TOM RAY  LINCOLN NE  ", "1 REV. JOHN POE 5 CHURCH RD OMAHA NE 68102 PASTOR"},
                                 db.Rows("SELECT Type, Name, Street, City, State, Zip, Title FROM MarriageWitnesses WHERE LicenseID = 7 ORDER BY WitnessID").Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)).ToArray)
                End Using
            End Sub)
    End Sub
End Class
