<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveServerSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BalancingReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DocCountReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MarriageLicenseReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TitlesReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.miDocsWithoutImages = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConnectionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckSourceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckDestinationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CheckSharedConnectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LogToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewConversionLogToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemTruncateT = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemDoTruncate = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemViewTruncateCommand = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.UnitTestToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ParseAddressToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveServerSettingsToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConnectionsToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckSourceToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckDestinationToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.LogToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewConversionLogToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtSrcServer = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtSrcData = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtSrcFiles = New System.Windows.Forms.TextBox()
        Me.btnSrcBrowse = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtDataFile = New System.Windows.Forms.TextBox()
        Me.btnFile = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtDestSql = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtDestDatabase = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtSharedServer = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtLogFolder = New System.Windows.Forms.TextBox()
        Me.btnLog = New System.Windows.Forms.Button()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtProjectCounty = New System.Windows.Forms.TextBox()
        Me.gbProvider = New System.Windows.Forms.GroupBox()
        Me.radTxt = New System.Windows.Forms.RadioButton()
        Me.radDb = New System.Windows.Forms.RadioButton()
        Me.btnSetTestValues = New System.Windows.Forms.Button()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cboDepartments = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.cboInstruments = New System.Windows.Forms.ComboBox()
        Me.ButtonRefreshConnection = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtStartDoc = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtDate = New System.Windows.Forms.TextBox()
        Me.grpAreas = New System.Windows.Forms.GroupBox()
        Me.chkInst = New System.Windows.Forms.CheckBox()
        Me.chkUpdateInstruments = New System.Windows.Forms.CheckBox()
        Me.chkSubdiv = New System.Windows.Forms.CheckBox()
        Me.chkCust = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkDocs = New System.Windows.Forms.CheckBox()
        Me.chkSubDivLegal = New System.Windows.Forms.CheckBox()
        Me.chkTownshipLegal = New System.Windows.Forms.CheckBox()
        Me.chkPropLegal = New System.Windows.Forms.CheckBox()
        Me.chkLegalRemarks = New System.Windows.Forms.CheckBox()
        Me.chkRelated = New System.Windows.Forms.CheckBox()
        Me.chkNames = New System.Windows.Forms.CheckBox()
        Me.chkSearch = New System.Windows.Forms.CheckBox()
        Me.gbDataMode = New System.Windows.Forms.GroupBox()
        Me.radAddDocs = New System.Windows.Forms.RadioButton()
        Me.radUpdateDocs = New System.Windows.Forms.RadioButton()
        Me.chkDataTable = New System.Windows.Forms.CheckBox()
        Me.CheckBoxFixReturnDates = New System.Windows.Forms.CheckBox()
        Me.CheckBoxFixDuplicates = New System.Windows.Forms.CheckBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.cboDeptImageList = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtImageSource = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtSrcImageServer = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtSrcImages = New System.Windows.Forms.TextBox()
        Me.btnImageBrowse = New System.Windows.Forms.Button()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtDestImages = New System.Windows.Forms.TextBox()
        Me.btnDestImage = New System.Windows.Forms.Button()
        Me.gbImageOptions = New System.Windows.Forms.GroupBox()
        Me.radMove = New System.Windows.Forms.RadioButton()
        Me.radCopySkip = New System.Windows.Forms.RadioButton()
        Me.radCopy = New System.Windows.Forms.RadioButton()
        Me.chkImages = New System.Windows.Forms.CheckBox()
        Me.chkFixImages = New System.Windows.Forms.CheckBox()
        Me.btnConvert = New System.Windows.Forms.Button()
        Me.CheckBoxCancel = New System.Windows.Forms.CheckBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.dlgFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.dlgFile = New System.Windows.Forms.OpenFileDialog()
        Me.MenuStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.gbProvider.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.grpAreas.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.gbDataMode.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.gbImageOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ReportsToolStripMenuItem, Me.ConnectionsToolStripMenuItem, Me.LogToolStripMenuItem, Me.ToolStripMenuItemTruncateT, Me.ToolStripSeparator3, Me.UnitTestToolStripMenuItem, Me.ParseAddressToolStripMenuItem, Me.FileToolStripMenuItem1, Me.ConnectionsToolStripMenuItem1, Me.LogToolStripMenuItem1})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(760, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveServerSettingsToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'SaveServerSettingsToolStripMenuItem
        '
        Me.SaveServerSettingsToolStripMenuItem.Name = "SaveServerSettingsToolStripMenuItem"
        Me.SaveServerSettingsToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.SaveServerSettingsToolStripMenuItem.Text = "&Save server settings"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'ReportsToolStripMenuItem
        '
        Me.ReportsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BalancingReportToolStripMenuItem, Me.DocCountReportToolStripMenuItem, Me.MarriageLicenseReportToolStripMenuItem, Me.TitlesReportToolStripMenuItem, Me.ToolStripSeparator2, Me.miDocsWithoutImages})
        Me.ReportsToolStripMenuItem.Name = "ReportsToolStripMenuItem"
        Me.ReportsToolStripMenuItem.Size = New System.Drawing.Size(59, 20)
        Me.ReportsToolStripMenuItem.Text = "&Reports"
        '
        'BalancingReportToolStripMenuItem
        '
        Me.BalancingReportToolStripMenuItem.Name = "BalancingReportToolStripMenuItem"
        Me.BalancingReportToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.BalancingReportToolStripMenuItem.Text = "Conversion (balancing) report"
        '
        'DocCountReportToolStripMenuItem
        '
        Me.DocCountReportToolStripMenuItem.Name = "DocCountReportToolStripMenuItem"
        Me.DocCountReportToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.DocCountReportToolStripMenuItem.Text = "Doc count report"
        '
        'MarriageLicenseReportToolStripMenuItem
        '
        Me.MarriageLicenseReportToolStripMenuItem.Name = "MarriageLicenseReportToolStripMenuItem"
        Me.MarriageLicenseReportToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.MarriageLicenseReportToolStripMenuItem.Text = "Marriage license report"
        '
        'TitlesReportToolStripMenuItem
        '
        Me.TitlesReportToolStripMenuItem.Name = "TitlesReportToolStripMenuItem"
        Me.TitlesReportToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.TitlesReportToolStripMenuItem.Text = "Titles report"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(237, 6)
        '
        'miDocsWithoutImages
        '
        Me.miDocsWithoutImages.Name = "miDocsWithoutImages"
        Me.miDocsWithoutImages.Size = New System.Drawing.Size(240, 22)
        Me.miDocsWithoutImages.Text = "Docs without images"
        '
        'ConnectionsToolStripMenuItem
        '
        Me.ConnectionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CheckSourceToolStripMenuItem, Me.CheckDestinationToolStripMenuItem, Me.ToolStripSeparator1, Me.CheckSharedConnectionToolStripMenuItem})
        Me.ConnectionsToolStripMenuItem.Name = "ConnectionsToolStripMenuItem"
        Me.ConnectionsToolStripMenuItem.Size = New System.Drawing.Size(81, 20)
        Me.ConnectionsToolStripMenuItem.Text = "&Connections"
        '
        'CheckSourceToolStripMenuItem
        '
        Me.CheckSourceToolStripMenuItem.Name = "CheckSourceToolStripMenuItem"
        Me.CheckSourceToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.CheckSourceToolStripMenuItem.Text = "Check &source"
        '
        'CheckDestinationToolStripMenuItem
        '
        Me.CheckDestinationToolStripMenuItem.Name = "CheckDestinationToolStripMenuItem"
        Me.CheckDestinationToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.CheckDestinationToolStripMenuItem.Text = "Check &destination"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(197, 6)
        '
        'CheckSharedConnectionToolStripMenuItem
        '
        Me.CheckSharedConnectionToolStripMenuItem.Name = "CheckSharedConnectionToolStripMenuItem"
        Me.CheckSharedConnectionToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.CheckSharedConnectionToolStripMenuItem.Text = "Check shared connection"
        '
        'LogToolStripMenuItem
        '
        Me.LogToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ViewConversionLogToolStripMenuItem})
        Me.LogToolStripMenuItem.Name = "LogToolStripMenuItem"
        Me.LogToolStripMenuItem.Size = New System.Drawing.Size(39, 20)
        Me.LogToolStripMenuItem.Text = "&Log"
        '
        'ViewConversionLogToolStripMenuItem
        '
        Me.ViewConversionLogToolStripMenuItem.Name = "ViewConversionLogToolStripMenuItem"
        Me.ViewConversionLogToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.ViewConversionLogToolStripMenuItem.Text = "View conversion log"
        '
        'ToolStripMenuItemTruncateT
        '
        Me.ToolStripMenuItemTruncateT.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemDoTruncate, Me.ToolStripMenuItemViewTruncateCommand})
        Me.ToolStripMenuItemTruncateT.Name = "ToolStripMenuItemTruncateT"
        Me.ToolStripMenuItemTruncateT.Size = New System.Drawing.Size(62, 20)
        Me.ToolStripMenuItemTruncateT.Text = "&Truncate"
        '
        'ToolStripMenuItemDoTruncate
        '
        Me.ToolStripMenuItemDoTruncate.Name = "ToolStripMenuItemDoTruncate"
        Me.ToolStripMenuItemDoTruncate.Size = New System.Drawing.Size(200, 22)
        Me.ToolStripMenuItemDoTruncate.Text = "Do truncate"
        '
        'ToolStripMenuItemViewTruncateCommand
        '
        Me.ToolStripMenuItemViewTruncateCommand.Name = "ToolStripMenuItemViewTruncateCommand"
        Me.ToolStripMenuItemViewTruncateCommand.Size = New System.Drawing.Size(200, 22)
        Me.ToolStripMenuItemViewTruncateCommand.Text = "View truncate command"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 20)
        '
        'UnitTestToolStripMenuItem
        '
        Me.UnitTestToolStripMenuItem.Name = "UnitTestToolStripMenuItem"
        Me.UnitTestToolStripMenuItem.Size = New System.Drawing.Size(64, 20)
        Me.UnitTestToolStripMenuItem.Text = "Unit test"
        '
        'ParseAddressToolStripMenuItem
        '
        Me.ParseAddressToolStripMenuItem.Name = "ParseAddressToolStripMenuItem"
        Me.ParseAddressToolStripMenuItem.Size = New System.Drawing.Size(90, 20)
        Me.ParseAddressToolStripMenuItem.Text = "Parse address"
        '
        'FileToolStripMenuItem1
        '
        Me.FileToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveServerSettingsToolStripMenuItem1, Me.ExitToolStripMenuItem1})
        Me.FileToolStripMenuItem1.Name = "FileToolStripMenuItem1"
        Me.FileToolStripMenuItem1.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem1.Text = "File"
        '
        'SaveServerSettingsToolStripMenuItem1
        '
        Me.SaveServerSettingsToolStripMenuItem1.Name = "SaveServerSettingsToolStripMenuItem1"
        Me.SaveServerSettingsToolStripMenuItem1.Size = New System.Drawing.Size(180, 22)
        Me.SaveServerSettingsToolStripMenuItem1.Text = "Save server settings"
        '
        'ExitToolStripMenuItem1
        '
        Me.ExitToolStripMenuItem1.Name = "ExitToolStripMenuItem1"
        Me.ExitToolStripMenuItem1.Size = New System.Drawing.Size(180, 22)
        Me.ExitToolStripMenuItem1.Text = "Exit"
        '
        'ConnectionsToolStripMenuItem1
        '
        Me.ConnectionsToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CheckSourceToolStripMenuItem1, Me.CheckDestinationToolStripMenuItem1})
        Me.ConnectionsToolStripMenuItem1.Name = "ConnectionsToolStripMenuItem1"
        Me.ConnectionsToolStripMenuItem1.Size = New System.Drawing.Size(81, 20)
        Me.ConnectionsToolStripMenuItem1.Text = "Connections"
        '
        'CheckSourceToolStripMenuItem1
        '
        Me.CheckSourceToolStripMenuItem1.Name = "CheckSourceToolStripMenuItem1"
        Me.CheckSourceToolStripMenuItem1.Size = New System.Drawing.Size(180, 22)
        Me.CheckSourceToolStripMenuItem1.Text = "Check source"
        '
        'CheckDestinationToolStripMenuItem1
        '
        Me.CheckDestinationToolStripMenuItem1.Name = "CheckDestinationToolStripMenuItem1"
        Me.CheckDestinationToolStripMenuItem1.Size = New System.Drawing.Size(180, 22)
        Me.CheckDestinationToolStripMenuItem1.Text = "Check destination"
        '
        'LogToolStripMenuItem1
        '
        Me.LogToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ViewConversionLogToolStripMenuItem1})
        Me.LogToolStripMenuItem1.Name = "LogToolStripMenuItem1"
        Me.LogToolStripMenuItem1.Size = New System.Drawing.Size(39, 20)
        Me.LogToolStripMenuItem1.Text = "Log"
        '
        'ViewConversionLogToolStripMenuItem1
        '
        Me.ViewConversionLogToolStripMenuItem1.Name = "ViewConversionLogToolStripMenuItem1"
        Me.ViewConversionLogToolStripMenuItem1.Size = New System.Drawing.Size(180, 22)
        Me.ViewConversionLogToolStripMenuItem1.Text = "View conversion log"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(12, 31)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(736, 360)
        Me.TabControl1.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Controls.Add(Me.txtSrcServer)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.txtSrcData)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.txtSrcFiles)
        Me.TabPage1.Controls.Add(Me.btnSrcBrowse)
        Me.TabPage1.Controls.Add(Me.Label11)
        Me.TabPage1.Controls.Add(Me.txtDataFile)
        Me.TabPage1.Controls.Add(Me.btnFile)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.txtDestSql)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.txtDestDatabase)
        Me.TabPage1.Controls.Add(Me.Label12)
        Me.TabPage1.Controls.Add(Me.txtSharedServer)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.txtLogFolder)
        Me.TabPage1.Controls.Add(Me.btnLog)
        Me.TabPage1.Controls.Add(Me.Label13)
        Me.TabPage1.Controls.Add(Me.txtProjectCounty)
        Me.TabPage1.Controls.Add(Me.gbProvider)
        Me.TabPage1.Controls.Add(Me.btnSetTestValues)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(728, 334)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Connections"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 18)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(73, 13)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Source server"
        '
        'txtSrcServer
        '
        Me.txtSrcServer.Location = New System.Drawing.Point(160, 15)
        Me.txtSrcServer.Name = "txtSrcServer"
        Me.txtSrcServer.Size = New System.Drawing.Size(400, 20)
        Me.txtSrcServer.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(86, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Source database"
        '
        'txtSrcData
        '
        Me.txtSrcData.Location = New System.Drawing.Point(160, 43)
        Me.txtSrcData.Name = "txtSrcData"
        Me.txtSrcData.Size = New System.Drawing.Size(400, 20)
        Me.txtSrcData.TabIndex = 3
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 74)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(64, 13)
        Me.Label9.TabIndex = 4
        Me.Label9.Text = "Source files"
        '
        'txtSrcFiles
        '
        Me.txtSrcFiles.Location = New System.Drawing.Point(160, 71)
        Me.txtSrcFiles.Name = "txtSrcFiles"
        Me.txtSrcFiles.Size = New System.Drawing.Size(400, 20)
        Me.txtSrcFiles.TabIndex = 5
        '
        'btnSrcBrowse
        '
        Me.btnSrcBrowse.Location = New System.Drawing.Point(570, 69)
        Me.btnSrcBrowse.Name = "btnSrcBrowse"
        Me.btnSrcBrowse.Size = New System.Drawing.Size(75, 23)
        Me.btnSrcBrowse.TabIndex = 6
        Me.btnSrcBrowse.Text = "Browse"
        Me.btnSrcBrowse.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(12, 102)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(48, 13)
        Me.Label11.TabIndex = 7
        Me.Label11.Text = "Data file"
        '
        'txtDataFile
        '
        Me.txtDataFile.Location = New System.Drawing.Point(160, 99)
        Me.txtDataFile.Name = "txtDataFile"
        Me.txtDataFile.Size = New System.Drawing.Size(400, 20)
        Me.txtDataFile.TabIndex = 8
        '
        'btnFile
        '
        Me.btnFile.Location = New System.Drawing.Point(570, 97)
        Me.btnFile.Name = "btnFile"
        Me.btnFile.Size = New System.Drawing.Size(75, 23)
        Me.btnFile.TabIndex = 9
        Me.btnFile.Text = "Browse"
        Me.btnFile.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 130)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(96, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Destination server"
        '
        'txtDestSql
        '
        Me.txtDestSql.Location = New System.Drawing.Point(160, 127)
        Me.txtDestSql.Name = "txtDestSql"
        Me.txtDestSql.Size = New System.Drawing.Size(400, 20)
        Me.txtDestSql.TabIndex = 11
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 158)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(109, 13)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Destination database"
        '
        'txtDestDatabase
        '
        Me.txtDestDatabase.Location = New System.Drawing.Point(160, 155)
        Me.txtDestDatabase.Name = "txtDestDatabase"
        Me.txtDestDatabase.Size = New System.Drawing.Size(400, 20)
        Me.txtDestDatabase.TabIndex = 13
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(12, 186)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(74, 13)
        Me.Label12.TabIndex = 14
        Me.Label12.Text = "Shared server"
        '
        'txtSharedServer
        '
        Me.txtSharedServer.Location = New System.Drawing.Point(160, 183)
        Me.txtSharedServer.Name = "txtSharedServer"
        Me.txtSharedServer.Size = New System.Drawing.Size(400, 20)
        Me.txtSharedServer.TabIndex = 15
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 214)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(54, 13)
        Me.Label2.TabIndex = 16
        Me.Label2.Text = "Log folder"
        '
        'txtLogFolder
        '
        Me.txtLogFolder.Location = New System.Drawing.Point(160, 211)
        Me.txtLogFolder.Name = "txtLogFolder"
        Me.txtLogFolder.Size = New System.Drawing.Size(400, 20)
        Me.txtLogFolder.TabIndex = 17
        '
        'btnLog
        '
        Me.btnLog.Location = New System.Drawing.Point(570, 209)
        Me.btnLog.Name = "btnLog"
        Me.btnLog.Size = New System.Drawing.Size(75, 23)
        Me.btnLog.TabIndex = 18
        Me.btnLog.Text = "Browse"
        Me.btnLog.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(12, 242)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(77, 13)
        Me.Label13.TabIndex = 19
        Me.Label13.Text = "Project county"
        '
        'txtProjectCounty
        '
        Me.txtProjectCounty.Location = New System.Drawing.Point(160, 239)
        Me.txtProjectCounty.Name = "txtProjectCounty"
        Me.txtProjectCounty.Size = New System.Drawing.Size(400, 20)
        Me.txtProjectCounty.TabIndex = 20
        '
        'gbProvider
        '
        Me.gbProvider.Controls.Add(Me.radTxt)
        Me.gbProvider.Controls.Add(Me.radDb)
        Me.gbProvider.Location = New System.Drawing.Point(160, 272)
        Me.gbProvider.Name = "gbProvider"
        Me.gbProvider.Size = New System.Drawing.Size(260, 52)
        Me.gbProvider.TabIndex = 21
        Me.gbProvider.TabStop = False
        Me.gbProvider.Text = "Source provider"
        '
        'radTxt
        '
        Me.radTxt.AutoSize = True
        Me.radTxt.Location = New System.Drawing.Point(15, 22)
        Me.radTxt.Name = "radTxt"
        Me.radTxt.Size = New System.Drawing.Size(69, 17)
        Me.radTxt.TabIndex = 0
        Me.radTxt.TabStop = True
        Me.radTxt.Text = "Text files"
        Me.radTxt.UseVisualStyleBackColor = True
        '
        'radDb
        '
        Me.radDb.AutoSize = True
        Me.radDb.Location = New System.Drawing.Point(135, 22)
        Me.radDb.Name = "radDb"
        Me.radDb.Size = New System.Drawing.Size(71, 17)
        Me.radDb.TabIndex = 1
        Me.radDb.TabStop = True
        Me.radDb.Text = "Database"
        Me.radDb.UseVisualStyleBackColor = True
        '
        'btnSetTestValues
        '
        Me.btnSetTestValues.Location = New System.Drawing.Point(440, 287)
        Me.btnSetTestValues.Name = "btnSetTestValues"
        Me.btnSetTestValues.Size = New System.Drawing.Size(120, 25)
        Me.btnSetTestValues.TabIndex = 22
        Me.btnSetTestValues.Text = "Set test values"
        Me.btnSetTestValues.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Label5)
        Me.TabPage2.Controls.Add(Me.cboDepartments)
        Me.TabPage2.Controls.Add(Me.Label14)
        Me.TabPage2.Controls.Add(Me.cboInstruments)
        Me.TabPage2.Controls.Add(Me.ButtonRefreshConnection)
        Me.TabPage2.Controls.Add(Me.Label7)
        Me.TabPage2.Controls.Add(Me.txtStartDoc)
        Me.TabPage2.Controls.Add(Me.Label10)
        Me.TabPage2.Controls.Add(Me.txtDate)
        Me.TabPage2.Controls.Add(Me.grpAreas)
        Me.TabPage2.Controls.Add(Me.GroupBox1)
        Me.TabPage2.Controls.Add(Me.gbDataMode)
        Me.TabPage2.Controls.Add(Me.chkDataTable)
        Me.TabPage2.Controls.Add(Me.CheckBoxFixReturnDates)
        Me.TabPage2.Controls.Add(Me.CheckBoxFixDuplicates)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(728, 334)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Conversion"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 18)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(62, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Department"
        '
        'cboDepartments
        '
        Me.cboDepartments.FormattingEnabled = True
        Me.cboDepartments.Location = New System.Drawing.Point(110, 15)
        Me.cboDepartments.Name = "cboDepartments"
        Me.cboDepartments.Size = New System.Drawing.Size(190, 21)
        Me.cboDepartments.TabIndex = 1
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(320, 18)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(56, 13)
        Me.Label14.TabIndex = 2
        Me.Label14.Text = "Instrument"
        '
        'cboInstruments
        '
        Me.cboInstruments.FormattingEnabled = True
        Me.cboInstruments.Location = New System.Drawing.Point(400, 15)
        Me.cboInstruments.Name = "cboInstruments"
        Me.cboInstruments.Size = New System.Drawing.Size(170, 21)
        Me.cboInstruments.TabIndex = 3
        '
        'ButtonRefreshConnection
        '
        Me.ButtonRefreshConnection.Location = New System.Drawing.Point(585, 13)
        Me.ButtonRefreshConnection.Name = "ButtonRefreshConnection"
        Me.ButtonRefreshConnection.Size = New System.Drawing.Size(130, 25)
        Me.ButtonRefreshConnection.TabIndex = 4
        Me.ButtonRefreshConnection.Text = "Refresh connection"
        Me.ButtonRefreshConnection.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 50)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(80, 13)
        Me.Label7.TabIndex = 5
        Me.Label7.Text = "Start document"
        '
        'txtStartDoc
        '
        Me.txtStartDoc.Location = New System.Drawing.Point(110, 47)
        Me.txtStartDoc.Name = "txtStartDoc"
        Me.txtStartDoc.Size = New System.Drawing.Size(190, 20)
        Me.txtStartDoc.TabIndex = 6
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(320, 50)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(30, 13)
        Me.Label10.TabIndex = 7
        Me.Label10.Text = "Date"
        '
        'txtDate
        '
        Me.txtDate.Location = New System.Drawing.Point(400, 47)
        Me.txtDate.Name = "txtDate"
        Me.txtDate.Size = New System.Drawing.Size(170, 20)
        Me.txtDate.TabIndex = 8
        '
        'grpAreas
        '
        Me.grpAreas.Controls.Add(Me.chkInst)
        Me.grpAreas.Controls.Add(Me.chkUpdateInstruments)
        Me.grpAreas.Controls.Add(Me.chkSubdiv)
        Me.grpAreas.Controls.Add(Me.chkCust)
        Me.grpAreas.Location = New System.Drawing.Point(12, 85)
        Me.grpAreas.Name = "grpAreas"
        Me.grpAreas.Size = New System.Drawing.Size(220, 130)
        Me.grpAreas.TabIndex = 9
        Me.grpAreas.TabStop = False
        Me.grpAreas.Text = "Lookup areas"
        '
        'chkInst
        '
        Me.chkInst.AutoSize = True
        Me.chkInst.Location = New System.Drawing.Point(15, 22)
        Me.chkInst.Name = "chkInst"
        Me.chkInst.Size = New System.Drawing.Size(80, 17)
        Me.chkInst.TabIndex = 0
        Me.chkInst.Text = "Instruments"
        Me.chkInst.UseVisualStyleBackColor = True
        '
        'chkUpdateInstruments
        '
        Me.chkUpdateInstruments.AutoSize = True
        Me.chkUpdateInstruments.Location = New System.Drawing.Point(15, 47)
        Me.chkUpdateInstruments.Name = "chkUpdateInstruments"
        Me.chkUpdateInstruments.Size = New System.Drawing.Size(145, 17)
        Me.chkUpdateInstruments.TabIndex = 1
        Me.chkUpdateInstruments.Text = "Update instrument codes"
        Me.chkUpdateInstruments.UseVisualStyleBackColor = True
        '
        'chkSubdiv
        '
        Me.chkSubdiv.AutoSize = True
        Me.chkSubdiv.Location = New System.Drawing.Point(15, 72)
        Me.chkSubdiv.Name = "chkSubdiv"
        Me.chkSubdiv.Size = New System.Drawing.Size(85, 17)
        Me.chkSubdiv.TabIndex = 2
        Me.chkSubdiv.Text = "Subdivisions"
        Me.chkSubdiv.UseVisualStyleBackColor = True
        '
        'chkCust
        '
        Me.chkCust.AutoSize = True
        Me.chkCust.Location = New System.Drawing.Point(15, 97)
        Me.chkCust.Name = "chkCust"
        Me.chkCust.Size = New System.Drawing.Size(75, 17)
        Me.chkCust.TabIndex = 3
        Me.chkCust.Text = "Customers"
        Me.chkCust.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkDocs)
        Me.GroupBox1.Controls.Add(Me.chkSubDivLegal)
        Me.GroupBox1.Controls.Add(Me.chkTownshipLegal)
        Me.GroupBox1.Controls.Add(Me.chkPropLegal)
        Me.GroupBox1.Controls.Add(Me.chkLegalRemarks)
        Me.GroupBox1.Controls.Add(Me.chkRelated)
        Me.GroupBox1.Controls.Add(Me.chkNames)
        Me.GroupBox1.Controls.Add(Me.chkSearch)
        Me.GroupBox1.Location = New System.Drawing.Point(245, 85)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(310, 130)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Document areas"
        '
        'chkDocs
        '
        Me.chkDocs.AutoSize = True
        Me.chkDocs.Location = New System.Drawing.Point(15, 22)
        Me.chkDocs.Name = "chkDocs"
        Me.chkDocs.Size = New System.Drawing.Size(80, 17)
        Me.chkDocs.TabIndex = 0
        Me.chkDocs.Text = "Documents"
        Me.chkDocs.UseVisualStyleBackColor = True
        '
        'chkSubDivLegal
        '
        Me.chkSubDivLegal.AutoSize = True
        Me.chkSubDivLegal.Location = New System.Drawing.Point(15, 47)
        Me.chkSubDivLegal.Name = "chkSubDivLegal"
        Me.chkSubDivLegal.Size = New System.Drawing.Size(110, 17)
        Me.chkSubDivLegal.TabIndex = 1
        Me.chkSubDivLegal.Text = "Subdivision legals"
        Me.chkSubDivLegal.UseVisualStyleBackColor = True
        '
        'chkTownshipLegal
        '
        Me.chkTownshipLegal.AutoSize = True
        Me.chkTownshipLegal.Location = New System.Drawing.Point(15, 72)
        Me.chkTownshipLegal.Name = "chkTownshipLegal"
        Me.chkTownshipLegal.Size = New System.Drawing.Size(100, 17)
        Me.chkTownshipLegal.TabIndex = 2
        Me.chkTownshipLegal.Text = "Township legals"
        Me.chkTownshipLegal.UseVisualStyleBackColor = True
        '
        'chkPropLegal
        '
        Me.chkPropLegal.AutoSize = True
        Me.chkPropLegal.Location = New System.Drawing.Point(15, 97)
        Me.chkPropLegal.Name = "chkPropLegal"
        Me.chkPropLegal.Size = New System.Drawing.Size(97, 17)
        Me.chkPropLegal.TabIndex = 3
        Me.chkPropLegal.Text = "Property legals"
        Me.chkPropLegal.UseVisualStyleBackColor = True
        '
        'chkLegalRemarks
        '
        Me.chkLegalRemarks.AutoSize = True
        Me.chkLegalRemarks.Location = New System.Drawing.Point(165, 22)
        Me.chkLegalRemarks.Name = "chkLegalRemarks"
        Me.chkLegalRemarks.Size = New System.Drawing.Size(93, 17)
        Me.chkLegalRemarks.TabIndex = 4
        Me.chkLegalRemarks.Text = "Legal remarks"
        Me.chkLegalRemarks.UseVisualStyleBackColor = True
        '
        'chkRelated
        '
        Me.chkRelated.AutoSize = True
        Me.chkRelated.Location = New System.Drawing.Point(165, 47)
        Me.chkRelated.Name = "chkRelated"
        Me.chkRelated.Size = New System.Drawing.Size(115, 17)
        Me.chkRelated.TabIndex = 5
        Me.chkRelated.Text = "Related documents"
        Me.chkRelated.UseVisualStyleBackColor = True
        '
        'chkNames
        '
        Me.chkNames.AutoSize = True
        Me.chkNames.Location = New System.Drawing.Point(165, 72)
        Me.chkNames.Name = "chkNames"
        Me.chkNames.Size = New System.Drawing.Size(59, 17)
        Me.chkNames.TabIndex = 6
        Me.chkNames.Text = "Names"
        Me.chkNames.UseVisualStyleBackColor = True
        '
        'chkSearch
        '
        Me.chkSearch.AutoSize = True
        Me.chkSearch.Location = New System.Drawing.Point(165, 97)
        Me.chkSearch.Name = "chkSearch"
        Me.chkSearch.Size = New System.Drawing.Size(60, 17)
        Me.chkSearch.TabIndex = 7
        Me.chkSearch.Text = "Search"
        Me.chkSearch.UseVisualStyleBackColor = True
        '
        'gbDataMode
        '
        Me.gbDataMode.Controls.Add(Me.radAddDocs)
        Me.gbDataMode.Controls.Add(Me.radUpdateDocs)
        Me.gbDataMode.Location = New System.Drawing.Point(565, 85)
        Me.gbDataMode.Name = "gbDataMode"
        Me.gbDataMode.Size = New System.Drawing.Size(155, 80)
        Me.gbDataMode.TabIndex = 11
        Me.gbDataMode.TabStop = False
        Me.gbDataMode.Text = "Data mode"
        '
        'radAddDocs
        '
        Me.radAddDocs.AutoSize = True
        Me.radAddDocs.Location = New System.Drawing.Point(15, 22)
        Me.radAddDocs.Name = "radAddDocs"
        Me.radAddDocs.Size = New System.Drawing.Size(96, 17)
        Me.radAddDocs.TabIndex = 0
        Me.radAddDocs.TabStop = True
        Me.radAddDocs.Text = "Add documents"
        Me.radAddDocs.UseVisualStyleBackColor = True
        '
        'radUpdateDocs
        '
        Me.radUpdateDocs.AutoSize = True
        Me.radUpdateDocs.Location = New System.Drawing.Point(15, 47)
        Me.radUpdateDocs.Name = "radUpdateDocs"
        Me.radUpdateDocs.Size = New System.Drawing.Size(110, 17)
        Me.radUpdateDocs.TabIndex = 1
        Me.radUpdateDocs.TabStop = True
        Me.radUpdateDocs.Text = "Update documents"
        Me.radUpdateDocs.UseVisualStyleBackColor = True
        '
        'chkDataTable
        '
        Me.chkDataTable.AutoSize = True
        Me.chkDataTable.Location = New System.Drawing.Point(12, 232)
        Me.chkDataTable.Name = "chkDataTable"
        Me.chkDataTable.Size = New System.Drawing.Size(95, 17)
        Me.chkDataTable.TabIndex = 12
        Me.chkDataTable.Text = "Use data table"
        Me.chkDataTable.UseVisualStyleBackColor = True
        '
        'CheckBoxFixReturnDates
        '
        Me.CheckBoxFixReturnDates.AutoSize = True
        Me.CheckBoxFixReturnDates.Location = New System.Drawing.Point(160, 232)
        Me.CheckBoxFixReturnDates.Name = "CheckBoxFixReturnDates"
        Me.CheckBoxFixReturnDates.Size = New System.Drawing.Size(102, 17)
        Me.CheckBoxFixReturnDates.TabIndex = 13
        Me.CheckBoxFixReturnDates.Text = "Fix return dates"
        Me.CheckBoxFixReturnDates.UseVisualStyleBackColor = True
        '
        'CheckBoxFixDuplicates
        '
        Me.CheckBoxFixDuplicates.AutoSize = True
        Me.CheckBoxFixDuplicates.Location = New System.Drawing.Point(320, 232)
        Me.CheckBoxFixDuplicates.Name = "CheckBoxFixDuplicates"
        Me.CheckBoxFixDuplicates.Size = New System.Drawing.Size(92, 17)
        Me.CheckBoxFixDuplicates.TabIndex = 14
        Me.CheckBoxFixDuplicates.Text = "Fix duplicates"
        Me.CheckBoxFixDuplicates.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.GroupBox4)
        Me.TabPage3.Controls.Add(Me.gbImageOptions)
        Me.TabPage3.Controls.Add(Me.chkImages)
        Me.TabPage3.Controls.Add(Me.chkFixImages)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(728, 334)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Images"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.cboDeptImageList)
        Me.GroupBox4.Controls.Add(Me.Label15)
        Me.GroupBox4.Controls.Add(Me.txtImageSource)
        Me.GroupBox4.Controls.Add(Me.Label16)
        Me.GroupBox4.Controls.Add(Me.txtSrcImageServer)
        Me.GroupBox4.Controls.Add(Me.Label6)
        Me.GroupBox4.Controls.Add(Me.txtSrcImages)
        Me.GroupBox4.Controls.Add(Me.btnImageBrowse)
        Me.GroupBox4.Controls.Add(Me.Label17)
        Me.GroupBox4.Controls.Add(Me.txtDestImages)
        Me.GroupBox4.Controls.Add(Me.btnDestImage)
        Me.GroupBox4.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(700, 180)
        Me.GroupBox4.TabIndex = 0
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Image department and folders"
        '
        'cboDeptImageList
        '
        Me.cboDeptImageList.FormattingEnabled = True
        Me.cboDeptImageList.Location = New System.Drawing.Point(15, 24)
        Me.cboDeptImageList.Name = "cboDeptImageList"
        Me.cboDeptImageList.Size = New System.Drawing.Size(250, 21)
        Me.cboDeptImageList.TabIndex = 0
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(15, 59)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(70, 13)
        Me.Label15.TabIndex = 1
        Me.Label15.Text = "Image source"
        '
        'txtImageSource
        '
        Me.txtImageSource.Location = New System.Drawing.Point(170, 56)
        Me.txtImageSource.Name = "txtImageSource"
        Me.txtImageSource.Size = New System.Drawing.Size(420, 20)
        Me.txtImageSource.TabIndex = 2
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(15, 87)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(105, 13)
        Me.Label16.TabIndex = 3
        Me.Label16.Text = "Source image server"
        '
        'txtSrcImageServer
        '
        Me.txtSrcImageServer.Location = New System.Drawing.Point(170, 84)
        Me.txtSrcImageServer.Name = "txtSrcImageServer"
        Me.txtSrcImageServer.Size = New System.Drawing.Size(420, 20)
        Me.txtSrcImageServer.TabIndex = 4
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(15, 115)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(76, 13)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Source images"
        '
        'txtSrcImages
        '
        Me.txtSrcImages.Location = New System.Drawing.Point(170, 112)
        Me.txtSrcImages.Name = "txtSrcImages"
        Me.txtSrcImages.Size = New System.Drawing.Size(420, 20)
        Me.txtSrcImages.TabIndex = 6
        '
        'btnImageBrowse
        '
        Me.btnImageBrowse.Location = New System.Drawing.Point(600, 110)
        Me.btnImageBrowse.Name = "btnImageBrowse"
        Me.btnImageBrowse.Size = New System.Drawing.Size(75, 23)
        Me.btnImageBrowse.TabIndex = 7
        Me.btnImageBrowse.Text = "Browse"
        Me.btnImageBrowse.UseVisualStyleBackColor = True
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(15, 143)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(96, 13)
        Me.Label17.TabIndex = 8
        Me.Label17.Text = "Destination images"
        '
        'txtDestImages
        '
        Me.txtDestImages.Location = New System.Drawing.Point(170, 140)
        Me.txtDestImages.Name = "txtDestImages"
        Me.txtDestImages.Size = New System.Drawing.Size(420, 20)
        Me.txtDestImages.TabIndex = 9
        '
        'btnDestImage
        '
        Me.btnDestImage.Location = New System.Drawing.Point(600, 138)
        Me.btnDestImage.Name = "btnDestImage"
        Me.btnDestImage.Size = New System.Drawing.Size(75, 23)
        Me.btnDestImage.TabIndex = 10
        Me.btnDestImage.Text = "Browse"
        Me.btnDestImage.UseVisualStyleBackColor = True
        '
        'gbImageOptions
        '
        Me.gbImageOptions.Controls.Add(Me.radMove)
        Me.gbImageOptions.Controls.Add(Me.radCopySkip)
        Me.gbImageOptions.Controls.Add(Me.radCopy)
        Me.gbImageOptions.Location = New System.Drawing.Point(12, 205)
        Me.gbImageOptions.Name = "gbImageOptions"
        Me.gbImageOptions.Size = New System.Drawing.Size(400, 52)
        Me.gbImageOptions.TabIndex = 1
        Me.gbImageOptions.TabStop = False
        Me.gbImageOptions.Text = "Image options"
        '
        'radMove
        '
        Me.radMove.AutoSize = True
        Me.radMove.Location = New System.Drawing.Point(15, 22)
        Me.radMove.Name = "radMove"
        Me.radMove.Size = New System.Drawing.Size(52, 17)
        Me.radMove.TabIndex = 0
        Me.radMove.TabStop = True
        Me.radMove.Text = "Move"
        Me.radMove.UseVisualStyleBackColor = True
        '
        'radCopySkip
        '
        Me.radCopySkip.AutoSize = True
        Me.radCopySkip.Location = New System.Drawing.Point(110, 22)
        Me.radCopySkip.Name = "radCopySkip"
        Me.radCopySkip.Size = New System.Drawing.Size(118, 17)
        Me.radCopySkip.TabIndex = 1
        Me.radCopySkip.TabStop = True
        Me.radCopySkip.Text = "Copy, skip existing"
        Me.radCopySkip.UseVisualStyleBackColor = True
        '
        'radCopy
        '
        Me.radCopy.AutoSize = True
        Me.radCopy.Location = New System.Drawing.Point(280, 22)
        Me.radCopy.Name = "radCopy"
        Me.radCopy.Size = New System.Drawing.Size(49, 17)
        Me.radCopy.TabIndex = 2
        Me.radCopy.TabStop = True
        Me.radCopy.Text = "Copy"
        Me.radCopy.UseVisualStyleBackColor = True
        '
        'chkImages
        '
        Me.chkImages.AutoSize = True
        Me.chkImages.Location = New System.Drawing.Point(430, 225)
        Me.chkImages.Name = "chkImages"
        Me.chkImages.Size = New System.Drawing.Size(60, 17)
        Me.chkImages.TabIndex = 2
        Me.chkImages.Text = "Images"
        Me.chkImages.UseVisualStyleBackColor = True
        '
        'chkFixImages
        '
        Me.chkFixImages.AutoSize = True
        Me.chkFixImages.Location = New System.Drawing.Point(530, 225)
        Me.chkFixImages.Name = "chkFixImages"
        Me.chkFixImages.Size = New System.Drawing.Size(76, 17)
        Me.chkFixImages.TabIndex = 3
        Me.chkFixImages.Text = "Fix images"
        Me.chkFixImages.UseVisualStyleBackColor = True
        '
        'btnConvert
        '
        Me.btnConvert.Location = New System.Drawing.Point(12, 402)
        Me.btnConvert.Name = "btnConvert"
        Me.btnConvert.Size = New System.Drawing.Size(100, 30)
        Me.btnConvert.TabIndex = 2
        Me.btnConvert.Text = "Convert"
        Me.btnConvert.UseVisualStyleBackColor = True
        '
        'CheckBoxCancel
        '
        Me.CheckBoxCancel.AutoSize = True
        Me.CheckBoxCancel.Location = New System.Drawing.Point(130, 409)
        Me.CheckBoxCancel.Name = "CheckBoxCancel"
        Me.CheckBoxCancel.Size = New System.Drawing.Size(59, 17)
        Me.CheckBoxCancel.TabIndex = 3
        Me.CheckBoxCancel.Text = "Cancel"
        Me.CheckBoxCancel.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblStatus.Location = New System.Drawing.Point(12, 442)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(736, 22)
        Me.lblStatus.TabIndex = 4
        Me.lblStatus.Text = "Ready"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(498, 472)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(250, 18)
        Me.lblVersion.TabIndex = 5
        Me.lblVersion.Text = "Version"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dlgFolder
        '
        Me.dlgFolder.Description = "Select a folder"
        '
        'dlgFile
        '
        Me.dlgFile.Title = "Select the data file"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(760, 500)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.CheckBoxCancel)
        Me.Controls.Add(Me.btnConvert)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.Text = "BeldaVia"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.gbProvider.ResumeLayout(False)
        Me.gbProvider.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.grpAreas.ResumeLayout(False)
        Me.grpAreas.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.gbDataMode.ResumeLayout(False)
        Me.gbDataMode.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.gbImageOptions.ResumeLayout(False)
        Me.gbImageOptions.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub


    Friend WithEvents txtSrcData As System.Windows.Forms.TextBox
    Friend WithEvents btnSrcBrowse As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtDestDatabase As System.Windows.Forms.TextBox
    Friend WithEvents cboDepartments As System.Windows.Forms.ComboBox
    Friend WithEvents txtDestSql As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnConvert As System.Windows.Forms.Button
    Friend WithEvents dlgFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents txtSrcImages As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnImageBrowse As System.Windows.Forms.Button
    Friend WithEvents gbImageOptions As System.Windows.Forms.GroupBox
    Friend WithEvents radMove As System.Windows.Forms.RadioButton
    Friend WithEvents radCopySkip As System.Windows.Forms.RadioButton
    Friend WithEvents radCopy As System.Windows.Forms.RadioButton
    Friend WithEvents txtStartDoc As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtSrcServer As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveServerSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReportsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConnectionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckSourceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckDestinationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LogToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewConversionLogToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtSrcFiles As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtDate As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents FileToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveServerSettingsToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BalancingReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConnectionsToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckSourceToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckDestinationToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LogToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewConversionLogToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dlgFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnFile As System.Windows.Forms.Button
    Friend WithEvents txtDataFile As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents DocCountReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtSharedServer As TextBox
    Friend WithEvents Label12 As Label
    Friend WithEvents MarriageLicenseReportToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TitlesReportToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents CheckSharedConnectionToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents Label2 As Label
    Friend WithEvents btnLog As Button
    Friend WithEvents txtLogFolder As TextBox
    Friend WithEvents txtProjectCounty As TextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents miDocsWithoutImages As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents UnitTestToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ParseAddressToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CheckBoxCancel As CheckBox
    Friend WithEvents gbDataMode As GroupBox
    Friend WithEvents radUpdateDocs As RadioButton
    Friend WithEvents radAddDocs As RadioButton
    Friend WithEvents gbProvider As GroupBox
    Friend WithEvents radTxt As RadioButton
    Friend WithEvents radDb As RadioButton
    Friend WithEvents cboInstruments As ComboBox
    Friend WithEvents Label14 As Label
    Friend WithEvents btnSetTestValues As Button
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents chkDocs As CheckBox
    Friend WithEvents chkRelated As CheckBox
    Friend WithEvents chkPropLegal As CheckBox
    Friend WithEvents chkNames As CheckBox
    Friend WithEvents chkSubDivLegal As CheckBox
    Friend WithEvents chkTownshipLegal As CheckBox
    Friend WithEvents grpAreas As GroupBox
    Friend WithEvents chkCust As CheckBox
    Friend WithEvents chkSubdiv As CheckBox
    Friend WithEvents chkInst As CheckBox
    Friend WithEvents chkImages As CheckBox
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents txtImageSource As TextBox
    Friend WithEvents txtSrcImageServer As TextBox
    Friend WithEvents Label16 As Label
    Friend WithEvents Label15 As Label
    Friend WithEvents chkDataTable As CheckBox
    Friend WithEvents btnDestImage As Button
    Friend WithEvents txtDestImages As TextBox
    Friend WithEvents Label17 As Label
    Friend WithEvents cboDeptImageList As ComboBox
    Friend WithEvents chkSearch As CheckBox
    Friend WithEvents chkLegalRemarks As CheckBox
    Friend WithEvents chkFixImages As CheckBox
    Friend WithEvents chkUpdateInstruments As CheckBox
    Friend WithEvents ButtonRefreshConnection As Button
    Friend WithEvents CheckBoxFixReturnDates As CheckBox
    Friend WithEvents ToolStripMenuItemTruncateT As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemDoTruncate As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemViewTruncateCommand As ToolStripMenuItem
    Friend WithEvents CheckBoxFixDuplicates As CheckBox
End Class
