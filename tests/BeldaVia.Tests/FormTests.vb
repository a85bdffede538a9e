Imports BeldaVia

Public Class FormTests

    ''' <summary>Runs act while a timer answers each modal window it opens (look sees it first); gives their texts.</summary>
    Friend Shared Function Answer(act As Action, Optional look As Action(Of Form) = Nothing) As List(Of String)
        Dim lstTexts As New List(Of String)
        Using tmr As New Timer With {.Interval = 100}
            AddHandler tmr.Tick, Sub()
                                     ' ToList copies the forms first, because closing a dialog
                                     ' changes Application.OpenForms during the loop.
                                     For Each dlg As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal AndAlso f.Visible).ToList
                                         ' A form with a private msgbox_text field reports that
                                         ' field's value; any other form reports its Text (its
                                         ' title).
                                         Dim fiText As Reflection.FieldInfo = dlg.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                         lstTexts.Add(If(fiText Is Nothing, dlg.Text, CStr(fiText.GetValue(dlg))))
                                         If look IsNot Nothing Then look(dlg)
                                         ' A dialog with an accept button is confirmed through it,
                                         ' so it ends as if OK had been pressed; a form without
                                         ' one is simply closed.
                                         If dlg.AcceptButton IsNot Nothing Then dlg.AcceptButton.PerformClick() Else dlg.Close()
                                     Next
                                 End Sub
            tmr.Start()
            ' Disposing the timer when act returns means no dialog opened afterwards is answered.
            act()
        End Using
        Return lstTexts
    End Function

    ''' <summary>Clicks a button of the form after bringing its tab page to the front.</summary>
    Friend Shared Sub Press(btn As Button)
        ' Walks up to the nearest TabPage and selects it in its parent, which is cast to
        ' TabControl. A button not on any tab page is clicked as it stands.
        Dim ctl As Control = btn
        Do Until ctl Is Nothing OrElse TypeOf ctl Is TabPage
            ctl = ctl.Parent
        Loop
        If ctl IsNot Nothing Then CType(ctl.Parent, TabControl).SelectedTab = CType(ctl, TabPage)
        btn.PerformClick()
    End Sub

    ''' <summary>
    ''' The eleven server and folder boxes; SavedSettingsComeBackOnNextStart fills and compares them
    ''' in this order.
    ''' </summary>
    Private Shared Function Boxes(frm As frmMain) As TextBox()
        Return {frm.txtSrcServer, frm.txtSrcData, frm.txtSrcFiles, frm.txtSrcImages, frm.txtSrcImageServer, frm.txtImageSource, frm.txtDestSql, frm.txtDestDatabase, frm.txtDestImages, frm.txtSharedServer, frm.txtLogFolder}
    End Function

    Friend Shared Function NewFolder() As String
        ' "N" formats the Guid as 32 hex digits without hyphens, so every call creates a new
        ' folder.
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "bv" & Guid.NewGuid.ToString("N"))).FullName
    End Function

    ''' <summary>A new main window has every declared control placed, presets the provider and mode, shows the version; both Exit items close it.</summary>
    <Fact>
    Public Sub StartLaysOutEveryControlAndExitCloses()
        ' Runs once per Exit item, each time with a new form, because exiting disposes the form.
        For Each miExit As Func(Of frmMain, ToolStripMenuItem) In {Function(f As frmMain) f.ExitToolStripMenuItem, Function(f As frmMain) f.ExitToolStripMenuItem1}
            Dim frm As New frmMain
            frm.Show()
            ' Checks every Component-typed property declared on frmMain itself. Each must be
            ' created, and a control must have a parent or a menu item an owner.
            For Each prop As Reflection.PropertyInfo In GetType(frmMain).GetProperties(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly).Where(Function(p) GetType(System.ComponentModel.Component).IsAssignableFrom(p.PropertyType))
                Dim oItem As Object = prop.GetValue(frm)
                Assert.True(oItem IsNot Nothing, prop.Name)
                If TypeOf oItem Is Control Then Assert.True(CType(oItem, Control).Parent IsNot Nothing, prop.Name)
                If TypeOf oItem Is ToolStripItem Then Assert.True(CType(oItem, ToolStripItem).Owner IsNot Nothing, prop.Name)
                ' Tab pages are skipped because pages of one TabControl share the same bounds;
                ' overlap is tested only between siblings of one parent.
                If TypeOf oItem Is Control AndAlso Not TypeOf oItem Is TabPage Then
                    Dim ctl As Control = CType(oItem, Control)
                    Assert.False(ctl.Parent.Controls.Cast(Of Control).Any(Function(c) c IsNot ctl AndAlso c.Bounds.IntersectsWith(ctl.Bounds)), prop.Name & " overlaps")
                End If
            Next
            Assert.True(frm.Width <= 1024 AndAlso frm.Height <= 768)
            ' The source radio buttons must match modMain's constants, whatever values those hold.
            Assert.Equal(modMain.USE_SOURCE_TEXT_FILE, frm.radTxt.Checked)
            Assert.Equal(modMain.USE_SOURCE_DATABASE, frm.radDb.Checked)
            Assert.True(frm.radAddDocs.Checked)
            Assert.Equal("Version " & GetType(frmMain).Assembly.GetName.Version.ToString, frm.lblVersion.Text)
            miExit(frm).PerformClick()
            Assert.True(frm.IsDisposed)
        Next
    End Sub

    ''' <summary>Boxes saved from either File menu come back on the next start.</summary>
    <Fact>
    Public Sub SavedSettingsComeBackOnNextStart()
        Dim frm As New frmMain
        frm.Show()
        ' The form variable is replaced on each pass, so the second menu is tried on a form that
        ' loaded the first pass's saved values.
        For Each miSave As Func(Of frmMain, ToolStripMenuItem) In {Function(f As frmMain) f.SaveServerSettingsToolStripMenuItem, Function(f As frmMain) f.SaveServerSettingsToolStripMenuItem1}
            ' A fresh suffix on each pass ensures the values compared can only come from this
            ' pass's save.
            Dim sRun As String = Guid.NewGuid.ToString("N")
            For Each box As TextBox In Boxes(frm)
                box.Text = box.Name & sRun
            Next
            miSave(frm).PerformClick()
            frm.Dispose()
            ' Reloading re-reads the stored settings, so the new form sees what was saved rather
            ' than values still held in memory.
            BeldaVia.My.Settings.Reload()
            frm = New frmMain
            frm.Show()
            Assert.Equal(Boxes(frm).Select(Function(b) b.Name & sRun), Boxes(frm).Select(Function(b) b.Text))
        Next
        frm.Dispose()
    End Sub

    ''' <summary>Both Connections menus report a reachable database and name an unreachable one.</summary>
    <Fact>
    Public Sub CheckConnectionsReportResult()
        Using db As New TestDatabase
            Dim frm As frmMain = TestDatabase.Form
            frm.Show()
            frm.txtDestSql.Text = TestDatabase.Server
            frm.txtSrcServer.Text = TestDatabase.Server
            Dim sOk As String = "Successfully connected to database"
            ' VB strings have no escapes, so \n here is a literal backslash separating server and
            ' database. The text assumes TestDatabase.Server is 127.0.0.1.
            Dim sBad As String = "Could not connect to database 127.0.0.1\nosuchdb"
            ' Each tuple holds the menu item, the box it reads, the database name to enter and the
            ' one message expected. The two copies of each menu are tried with opposite outcomes.
            For Each check As Tuple(Of ToolStripMenuItem, TextBox, String, String) In {Tuple.Create(frm.CheckDestinationToolStripMenuItem, frm.txtDestDatabase, db.Name, sOk), Tuple.Create(frm.CheckDestinationToolStripMenuItem1, frm.txtDestDatabase, "nosuchdb", sBad),
                                                                                      Tuple.Create(frm.CheckSourceToolStripMenuItem, frm.txtSrcData, "nosuchdb", sBad), Tuple.Create(frm.CheckSourceToolStripMenuItem1, frm.txtSrcData, db.Name, sOk)}
                check.Item2.Text = check.Item3
                ' Exactly one dialog must appear, carrying the expected message.
                Assert.Equal({check.Item4}, Answer(Sub() check.Item1.PerformClick()))
            Next
        End Using
    End Sub

    ''' <summary>Refresh connection lists the destination's departments and instruments, and nothing without a database name.</summary>
    <Fact>
    Public Sub RefreshListsDepartmentsAndInstruments()
        Using db As New TestDatabase
            Dim frm As frmMain = TestDatabase.Form
            frm.Show()
            db.Scalar("INSERT INTO Instruments (Name, Code) VALUES ('DEED', 'D')")
            Dim cboLists As ComboBox() = {frm.cboDepartments, frm.cboDeptImageList, frm.cboInstruments}
            ' The lists are cleared first, so items left from an earlier use of the shared form
            ' can't satisfy the asserts.
            Array.ForEach(cboLists, Sub(c) c.Items.Clear())
            frm.txtDestSql.Text = TestDatabase.Server
            frm.txtDestDatabase.Text = String.Empty
            Press(frm.ButtonRefreshConnection)
            ' With a blank database name, refreshing must leave all three lists empty.
            Assert.All(cboLists, Sub(c) Assert.Empty(c.Items))
            frm.txtDestDatabase.Text = db.Name
            Press(frm.ButtonRefreshConnection)
            ' The expected lists contain rows already in the test database besides the DEED
            ' inserted above, in exactly this order.
            Assert.Equal({"MARRIAGE", "RECORDER"}, frm.cboDepartments.Items.Cast(Of String))
            Assert.Equal({"MARRIAGE", "RECORDER"}, frm.cboDeptImageList.Items.Cast(Of String))
            Assert.Equal({"CONVERSION", "DEED"}, frm.cboInstruments.Items.Cast(Of String))
        End Using
    End Sub

    ''' <summary>Each Browse button puts the folder or file chosen in its dialog into its box.</summary>
    <Fact>
    Public Sub BrowseButtonsFillTheirBoxes()
        Dim frm As frmMain = TestDatabase.Form
        frm.Show()
        Dim sFolder As String = NewFolder()
        File.WriteAllText(Path.Combine(sFolder, "data.txt"), String.Empty)
        ' The shared dialogs are preset, so the choice Answer confirms is known in advance.
        frm.dlgFolder.SelectedPath = sFolder
        frm.dlgFile.FileName = Path.Combine(sFolder, "data.txt")
        For Each browse As Tuple(Of Button, TextBox, String) In {Tuple.Create(frm.btnImageBrowse, frm.txtSrcImages, sFolder), Tuple.Create(frm.btnLog, frm.txtLogFolder, sFolder),
                                                              Tuple.Create(frm.btnDestImage, frm.txtDestImages, sFolder), Tuple.Create(frm.btnFile, frm.txtDataFile, "data.txt")}
            browse.Item2.Text = String.Empty
            ' Each Browse click must open exactly one dialog.
            Assert.Single(Answer(Sub() Press(browse.Item1)))
            Assert.Equal(browse.Item3, browse.Item2.Text)
        Next
    End Sub

    ''' <summary>In database mode Convert logs the OLE DB failure to the log file, says so and runs no area.</summary>
    <Fact>
    Public Sub ConvertFromDatabaseReportsOleDbFailure()
        ' Saves every static modMain field that is neither Const nor ReadOnly, so the Finally
        ' block can restore what Convert changes.
        Dim aFields As Reflection.FieldInfo() = GetType(modMain).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Where(Function(f) Not f.IsLiteral AndAlso Not f.IsInitOnly).ToArray
        Dim aSaved As Object() = aFields.Select(Function(f) f.GetValue(Nothing)).ToArray
        Try
            Using db As New TestDatabase
                Dim frm As frmMain = TestDatabase.Form
                frm.Show()
                frm.txtDestSql.Text = TestDatabase.Server
                frm.txtDestDatabase.Text = db.Name
                frm.txtLogFolder.Text = NewFolder()
                frm.radDb.Checked = True
                frm.chkInst.Checked = True
                ' CheckBoxCancel is ticked beforehand, so the assert below shows that Convert
                ' clears it.
                frm.CheckBoxCancel.Checked = True
                Dim lstShown As List(Of String) = Answer(Sub() frm.btnConvert.PerformClick())
                Dim sMessage As String = "Could not open the source: OleDb is not implemented."
                ' The same message must appear in the single dialog, at the end of the log file
                ' and in the status label.
                Assert.Equal({sMessage}, lstShown)
                Assert.EndsWith(" " & sMessage, File.ReadAllText(Path.Combine(frm.txtLogFolder.Text, "ConversionLog.txt")).TrimEnd)
                Assert.Equal(sMessage, frm.lblStatus.Text)
                Assert.Equal(Cursors.Default, frm.Cursor)
                Assert.False(frm.CheckBoxCancel.Checked)
                ' Instruments still holds only its existing row, so no area ran even though
                ' chkInst was ticked.
                Assert.Equal(1, CInt(db.Scalar("SELECT COUNT(*) FROM Instruments")))
                ' Puts the source and area options back for later tests that share the form.
                frm.radTxt.Checked = True
                frm.chkInst.Checked = False
            End Using
        Finally
            For i As Integer = 0 To aFields.Length - 1
                aFields(i).SetValue(Nothing, aSaved(i))
            Next
        End Try
    End Sub

    ''' <summary>View truncate command writes the script to the log folder (a blank folder is refused); Do truncate empties the converted tables.</summary>
    <Fact>
    Public Sub TruncateWritesScriptAndEmptiesTables()
        Using db As New TestDatabase
            Dim frm As frmMain = TestDatabase.Form
            frm.Show()
            frm.txtDestSql.Text = TestDatabase.Server
            frm.txtDestDatabase.Text = db.Name
            ' A single space counts as no folder.
            frm.txtLogFolder.Text = " "
            Assert.Equal({"Please select a log folder destination server."}, Answer(Sub() frm.ToolStripMenuItemViewTruncateCommand.PerformClick()))
            frm.txtLogFolder.Text = NewFolder()
            ' A script named xdg-open, placed first on PATH, writes the path it was given to a
            ' .log file beside it. The test can then check which file was opened without starting
            ' a viewer. The ":" separator assumes a Unix PATH.
            Dim sOpener As String = Path.Combine(NewFolder(), "xdg-open")
            File.WriteAllText(sOpener, "#!/bin/sh" & vbLf & "echo ""$1"" > """ & sOpener & ".log""" & vbLf)
            Process.Start("chmod", "+x " & sOpener).WaitForExit()
            Environment.SetEnvironmentVariable("PATH", Path.GetDirectoryName(sOpener) & ":" & Environment.GetEnvironmentVariable("PATH"))
            Answer(Sub() frm.ToolStripMenuItemViewTruncateCommand.PerformClick())
            Dim sScriptFile As String = Path.Combine(frm.txtLogFolder.Text, "TruncationSQL.txt")
            ' The opener runs as a separate process, so its log is polled for up to 50 × 100 ms =
            ' 5 seconds.
            For i As Integer = 1 To 50
                If File.Exists(sOpener & ".log") Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Equal(sScriptFile, File.ReadAllText(sOpener & ".log").Trim)
            Dim aScript As String() = File.ReadAllLines(sScriptFile).Select(Function(s) s.Trim).ToArray
            Assert.Contains("TRUNCATE TABLE [Documents]", aScript)
            Assert.Contains("DBCC CHECKIDENT('Receipts', RESEED, 0)", aScript)

            ' One batch adds a document, a log row and two receipts, so Receipts' identity has
            ' already reached 2 before truncation.
            db.Scalar("INSERT INTO Documents (DocNumber, DepartmentID, RecordDateTime, CreateDateTime, LastModDateTime) VALUES ('D1', 1, '2001-01-01', '2001-01-01', '2001-01-01') " &
                      "INSERT INTO ConversionLog (DocID, DocNumber, Type) VALUES (1, 'D1', 'Invalid_Date') " &
                      "INSERT INTO Receipts (ReceiptNumber, ReceiptDateTime, CreateDateTime) VALUES ('R1', '2001-01-01', '2001-01-01') " &
                      "INSERT INTO Receipts (ReceiptNumber, ReceiptDateTime, CreateDateTime) VALUES ('R2', '2001-01-01', '2001-01-01')")
            Assert.Equal({"Documents have been truncated"}, Answer(Sub() frm.ToolStripMenuItemDoTruncate.PerformClick()))
            Assert.Equal({0, 0, 0}, {"Documents", "ConversionLog", "Receipts"}.Select(Function(t) CInt(db.Scalar("SELECT COUNT(*) FROM " & t))))
            db.Scalar("INSERT INTO Receipts (ReceiptNumber, ReceiptDateTime, CreateDateTime) VALUES ('R3', '2001-01-01', '2001-01-01')")
            ' The next receipt gets ID 1, showing that the identity was reset and not just the
            ' rows removed.
            Assert.Equal(1, CInt(db.Scalar("SELECT ReceiptID FROM Receipts")))
        End Using
    End Sub
End Class
