''' <summary>
''' The main window itself: the controls that frmMain.vb and frmMain.MappingsAndMenus.vb do not
''' declare, the layout, the wiring of the handlers (the other parts have no Handles clauses) and
''' the members the conversion code calls (SetFormState, WriteLogEntry, SaveSettings and the log
''' file fields).
''' </summary>
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ' Containers. Each group of radio buttons sits in its own group box so the groups do not
    ' uncheck each other.
    Friend WithEvents grpSource As System.Windows.Forms.GroupBox
    Friend WithEvents grpDest As System.Windows.Forms.GroupBox
    Friend WithEvents grpFolders As System.Windows.Forms.GroupBox
    Friend WithEvents grpSections As System.Windows.Forms.GroupBox
    Friend WithEvents grpDocuments As System.Windows.Forms.GroupBox
    Friend WithEvents grpImages As System.Windows.Forms.GroupBox

    Friend WithEvents lblSrcServer As System.Windows.Forms.Label
    Friend WithEvents lblSrcData As System.Windows.Forms.Label
    Friend WithEvents lblSrcFiles As System.Windows.Forms.Label
    Friend WithEvents lblDestSql As System.Windows.Forms.Label
    Friend WithEvents lblDestDatabase As System.Windows.Forms.Label
    Friend WithEvents lblLogFolder As System.Windows.Forms.Label
    Friend WithEvents lblSrcImages As System.Windows.Forms.Label
    Friend WithEvents lblDepartment As System.Windows.Forms.Label
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents lblDeptImageList As System.Windows.Forms.Label

    Friend WithEvents radSrc As System.Windows.Forms.RadioButton
    Friend WithEvents btnImageBrowse As System.Windows.Forms.Button
    Friend WithEvents chkDataTable As System.Windows.Forms.CheckBox
    Friend WithEvents radAddDocs As System.Windows.Forms.RadioButton
    Friend WithEvents radUpdateDocs As System.Windows.Forms.RadioButton
    Friend WithEvents cboDepartments As System.Windows.Forms.ComboBox
    Friend WithEvents cboDeptImageList As System.Windows.Forms.ComboBox
    Friend WithEvents radMove As System.Windows.Forms.RadioButton
    Friend WithEvents radCopySkip As System.Windows.Forms.RadioButton
    Friend WithEvents radCopyOverwrite As System.Windows.Forms.RadioButton
    Friend WithEvents btnTest As System.Windows.Forms.Button
    Friend WithEvents btnConvert As System.Windows.Forms.Button

    Friend WithEvents stsMain As System.Windows.Forms.StatusStrip
    Friend WithEvents lblStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents prgStatus As System.Windows.Forms.ToolStripProgressBar

    Friend WithEvents mnuMain As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveServerSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConnectionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckSourceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckDestinationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewConversionLogToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewConversionLogToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReportsMenuToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReportsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DocCountReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MarriageLicenseReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TitlesReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FindDocsWithoutImagesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' The stream under ConversionLog.txt in the log folder, opened by Convert.
    ''' </summary>
    Friend mLogFileFileStream As IO.FileStream
    ''' <summary>
    ''' The writer WriteLogEntry writes through; Convert opens it and closes it at the end of a run.
    ''' </summary>
    Friend mLogFileStreemWriter As IO.StreamWriter

    ''' <summary>
    ''' The key under which SaveSettings keeps the boxes (VB's SaveSetting/GetSetting).
    ''' </summary>
    Private Const SETTINGS_APP As String = "ZenmeLix"
    Private Const SETTINGS_SECTION As String = "Settings"

    ''' <summary>
    ''' The default instance (My.Forms.frmMain) needs this parameterless constructor.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Creates, places and wires every control of the window.
    ''' </summary>
    Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveServerSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConnectionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckSourceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckDestinationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewConversionLogToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewConversionLogToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportsMenuToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DocCountReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MarriageLicenseReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TitlesReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FindDocsWithoutImagesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()

        Me.grpSource = New System.Windows.Forms.GroupBox()
        Me.radDb = New System.Windows.Forms.RadioButton()
        Me.lblSrcServer = New System.Windows.Forms.Label()
        Me.txtSrcServer = New System.Windows.Forms.TextBox()
        Me.lblSrcData = New System.Windows.Forms.Label()
        Me.txtSrcData = New System.Windows.Forms.TextBox()
        Me.radSrc = New System.Windows.Forms.RadioButton()
        Me.lblSrcFiles = New System.Windows.Forms.Label()
        Me.txtSrcFiles = New System.Windows.Forms.TextBox()

        Me.grpDest = New System.Windows.Forms.GroupBox()
        Me.lblDestSql = New System.Windows.Forms.Label()
        Me.txtDestSql = New System.Windows.Forms.TextBox()
        Me.lblDestDatabase = New System.Windows.Forms.Label()
        Me.txtDestDatabase = New System.Windows.Forms.TextBox()

        Me.grpFolders = New System.Windows.Forms.GroupBox()
        Me.lblLogFolder = New System.Windows.Forms.Label()
        Me.txtLogFolder = New System.Windows.Forms.TextBox()
        Me.lblSrcImages = New System.Windows.Forms.Label()
        Me.txtSrcImages = New System.Windows.Forms.TextBox()
        Me.btnImageBrowse = New System.Windows.Forms.Button()
        Me.dlgFolder = New System.Windows.Forms.FolderBrowserDialog()

        Me.grpSections = New System.Windows.Forms.GroupBox()
        Me.chkInst = New System.Windows.Forms.CheckBox()
        Me.chkSubdiv = New System.Windows.Forms.CheckBox()
        Me.chkCust = New System.Windows.Forms.CheckBox()
        Me.chkDocs = New System.Windows.Forms.CheckBox()
        Me.chkNames = New System.Windows.Forms.CheckBox()
        Me.chkLegal = New System.Windows.Forms.CheckBox()
        Me.chkPartyAddress = New System.Windows.Forms.CheckBox()
        Me.chkRelated = New System.Windows.Forms.CheckBox()
        Me.chkParcel = New System.Windows.Forms.CheckBox()
        Me.chkImages = New System.Windows.Forms.CheckBox()
        Me.chkDataTable = New System.Windows.Forms.CheckBox()

        Me.grpDocuments = New System.Windows.Forms.GroupBox()
        Me.radAddDocs = New System.Windows.Forms.RadioButton()
        Me.radUpdateDocs = New System.Windows.Forms.RadioButton()
        Me.lblDepartment = New System.Windows.Forms.Label()
        Me.cboDepartments = New System.Windows.Forms.ComboBox()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.txtDate = New System.Windows.Forms.TextBox()

        Me.grpImages = New System.Windows.Forms.GroupBox()
        Me.lblDeptImageList = New System.Windows.Forms.Label()
        Me.cboDeptImageList = New System.Windows.Forms.ComboBox()
        Me.radMove = New System.Windows.Forms.RadioButton()
        Me.radCopySkip = New System.Windows.Forms.RadioButton()
        Me.radCopyOverwrite = New System.Windows.Forms.RadioButton()

        Me.btnTest = New System.Windows.Forms.Button()
        Me.btnConvert = New System.Windows.Forms.Button()

        Me.stsMain = New System.Windows.Forms.StatusStrip()
        Me.lblStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.prgStatus = New System.Windows.Forms.ToolStripProgressBar()

        Me.mnuMain.SuspendLayout()
        Me.grpSource.SuspendLayout()
        Me.grpDest.SuspendLayout()
        Me.grpFolders.SuspendLayout()
        Me.grpSections.SuspendLayout()
        Me.grpDocuments.SuspendLayout()
        Me.grpImages.SuspendLayout()
        Me.stsMain.SuspendLayout()
        Me.SuspendLayout()

        '
        ' Menus
        '
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Text = "&File"
        Me.SaveServerSettingsToolStripMenuItem.Name = "SaveServerSettingsToolStripMenuItem"
        Me.SaveServerSettingsToolStripMenuItem.Text = "&Save server settings"
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Text = "E&xit"
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveServerSettingsToolStripMenuItem, Me.ExitToolStripMenuItem})

        Me.ConnectionsToolStripMenuItem.Name = "ConnectionsToolStripMenuItem"
        Me.ConnectionsToolStripMenuItem.Text = "&Connections"
        Me.CheckSourceToolStripMenuItem.Name = "CheckSourceToolStripMenuItem"
        Me.CheckSourceToolStripMenuItem.Text = "Check &source"
        Me.CheckDestinationToolStripMenuItem.Name = "CheckDestinationToolStripMenuItem"
        Me.CheckDestinationToolStripMenuItem.Text = "Check &destination"
        Me.ConnectionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CheckSourceToolStripMenuItem, Me.CheckDestinationToolStripMenuItem})

        Me.ViewToolStripMenuItem.Name = "ViewToolStripMenuItem"
        Me.ViewToolStripMenuItem.Text = "&View"
        Me.ViewConversionLogToolStripMenuItem.Name = "ViewConversionLogToolStripMenuItem"
        Me.ViewConversionLogToolStripMenuItem.Text = "View conversion &log"
        Me.ViewConversionLogToolStripMenuItem1.Name = "ViewConversionLogToolStripMenuItem1"
        Me.ViewConversionLogToolStripMenuItem1.Text = "View conversion log (shared connection)"
        Me.ViewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ViewConversionLogToolStripMenuItem, Me.ViewConversionLogToolStripMenuItem1})

        Me.ReportsMenuToolStripMenuItem.Name = "ReportsMenuToolStripMenuItem"
        Me.ReportsMenuToolStripMenuItem.Text = "&Reports"
        Me.ReportsToolStripMenuItem.Name = "ReportsToolStripMenuItem"
        Me.ReportsToolStripMenuItem.Text = "&Conversion report"
        Me.DocCountReportToolStripMenuItem.Name = "DocCountReportToolStripMenuItem"
        Me.DocCountReportToolStripMenuItem.Text = "&Doc count report"
        Me.MarriageLicenseReportToolStripMenuItem.Name = "MarriageLicenseReportToolStripMenuItem"
        Me.MarriageLicenseReportToolStripMenuItem.Text = "&Marriage license balance report"
        Me.TitlesReportToolStripMenuItem.Name = "TitlesReportToolStripMenuItem"
        Me.TitlesReportToolStripMenuItem.Text = "&Titles balancing report"
        Me.FindDocsWithoutImagesToolStripMenuItem.Name = "FindDocsWithoutImagesToolStripMenuItem"
        Me.FindDocsWithoutImagesToolStripMenuItem.Text = "&Find documents without images"
        Me.ReportsMenuToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReportsToolStripMenuItem, Me.DocCountReportToolStripMenuItem, Me.MarriageLicenseReportToolStripMenuItem, Me.TitlesReportToolStripMenuItem, Me.FindDocsWithoutImagesToolStripMenuItem})

        Me.mnuMain.Name = "mnuMain"
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ConnectionsToolStripMenuItem, Me.ViewToolStripMenuItem, Me.ReportsMenuToolStripMenuItem})

        '
        ' Source
        '
        Me.grpSource.Name = "grpSource"
        Me.grpSource.Text = "Source"
        Me.grpSource.Location = New System.Drawing.Point(12, 32)
        Me.grpSource.Size = New System.Drawing.Size(360, 166)
        Me.radDb.Name = "radDb"
        Me.radDb.Text = "OLE DB database"
        Me.radDb.Location = New System.Drawing.Point(10, 18)
        Me.radDb.Size = New System.Drawing.Size(200, 22)
        Me.radDb.Checked = True
        Me.lblSrcServer.Name = "lblSrcServer"
        Me.lblSrcServer.Text = "Server"
        Me.lblSrcServer.Location = New System.Drawing.Point(28, 46)
        Me.lblSrcServer.Size = New System.Drawing.Size(76, 20)
        Me.txtSrcServer.Name = "txtSrcServer"
        Me.txtSrcServer.Location = New System.Drawing.Point(110, 43)
        Me.txtSrcServer.Size = New System.Drawing.Size(238, 20)
        Me.lblSrcData.Name = "lblSrcData"
        Me.lblSrcData.Text = "Database"
        Me.lblSrcData.Location = New System.Drawing.Point(28, 73)
        Me.lblSrcData.Size = New System.Drawing.Size(76, 20)
        Me.txtSrcData.Name = "txtSrcData"
        Me.txtSrcData.Location = New System.Drawing.Point(110, 70)
        Me.txtSrcData.Size = New System.Drawing.Size(238, 20)
        Me.radSrc.Name = "radSrc"
        Me.radSrc.Text = "Text files (ODBC)"
        Me.radSrc.Location = New System.Drawing.Point(10, 100)
        Me.radSrc.Size = New System.Drawing.Size(200, 22)
        Me.lblSrcFiles.Name = "lblSrcFiles"
        Me.lblSrcFiles.Text = "Folder"
        Me.lblSrcFiles.Location = New System.Drawing.Point(28, 130)
        Me.lblSrcFiles.Size = New System.Drawing.Size(76, 20)
        Me.txtSrcFiles.Name = "txtSrcFiles"
        Me.txtSrcFiles.Location = New System.Drawing.Point(110, 127)
        Me.txtSrcFiles.Size = New System.Drawing.Size(238, 20)
        Me.grpSource.Controls.AddRange(New System.Windows.Forms.Control() {Me.radDb, Me.lblSrcServer, Me.txtSrcServer, Me.lblSrcData, Me.txtSrcData, Me.radSrc, Me.lblSrcFiles, Me.txtSrcFiles})

        '
        ' Destination
        '
        Me.grpDest.Name = "grpDest"
        Me.grpDest.Text = "Destination"
        Me.grpDest.Location = New System.Drawing.Point(384, 32)
        Me.grpDest.Size = New System.Drawing.Size(360, 80)
        Me.lblDestSql.Name = "lblDestSql"
        Me.lblDestSql.Text = "SQL Server"
        Me.lblDestSql.Location = New System.Drawing.Point(10, 22)
        Me.lblDestSql.Size = New System.Drawing.Size(94, 20)
        Me.txtDestSql.Name = "txtDestSql"
        Me.txtDestSql.Location = New System.Drawing.Point(110, 19)
        Me.txtDestSql.Size = New System.Drawing.Size(238, 20)
        Me.lblDestDatabase.Name = "lblDestDatabase"
        Me.lblDestDatabase.Text = "Database"
        Me.lblDestDatabase.Location = New System.Drawing.Point(10, 49)
        Me.lblDestDatabase.Size = New System.Drawing.Size(94, 20)
        Me.txtDestDatabase.Name = "txtDestDatabase"
        Me.txtDestDatabase.Location = New System.Drawing.Point(110, 46)
        Me.txtDestDatabase.Size = New System.Drawing.Size(238, 20)
        Me.grpDest.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblDestSql, Me.txtDestSql, Me.lblDestDatabase, Me.txtDestDatabase})

        '
        ' Folders
        '
        Me.grpFolders.Name = "grpFolders"
        Me.grpFolders.Text = "Folders"
        Me.grpFolders.Location = New System.Drawing.Point(384, 118)
        Me.grpFolders.Size = New System.Drawing.Size(360, 80)
        Me.lblLogFolder.Name = "lblLogFolder"
        Me.lblLogFolder.Text = "Log folder"
        Me.lblLogFolder.Location = New System.Drawing.Point(10, 22)
        Me.lblLogFolder.Size = New System.Drawing.Size(94, 20)
        Me.txtLogFolder.Name = "txtLogFolder"
        Me.txtLogFolder.Location = New System.Drawing.Point(110, 19)
        Me.txtLogFolder.Size = New System.Drawing.Size(238, 20)
        Me.lblSrcImages.Name = "lblSrcImages"
        Me.lblSrcImages.Text = "Image folder"
        Me.lblSrcImages.Location = New System.Drawing.Point(10, 50)
        Me.lblSrcImages.Size = New System.Drawing.Size(94, 20)
        Me.txtSrcImages.Name = "txtSrcImages"
        Me.txtSrcImages.Location = New System.Drawing.Point(110, 47)
        Me.txtSrcImages.Size = New System.Drawing.Size(158, 20)
        Me.btnImageBrowse.Name = "btnImageBrowse"
        Me.btnImageBrowse.Text = "Browse..."
        Me.btnImageBrowse.Location = New System.Drawing.Point(274, 45)
        Me.btnImageBrowse.Size = New System.Drawing.Size(74, 24)
        Me.grpFolders.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblLogFolder, Me.txtLogFolder, Me.lblSrcImages, Me.txtSrcImages, Me.btnImageBrowse})
        Me.dlgFolder.Description = "Choose the folder that holds the source images"

        '
        ' Sections
        '
        Me.grpSections.Name = "grpSections"
        Me.grpSections.Text = "Sections"
        Me.grpSections.Location = New System.Drawing.Point(12, 204)
        Me.grpSections.Size = New System.Drawing.Size(360, 200)
        Me.SetCheckBox(Me.chkInst, "chkInst", "Instruments", 10, 20)
        Me.SetCheckBox(Me.chkSubdiv, "chkSubdiv", "Subdivisions", 10, 44)
        Me.SetCheckBox(Me.chkCust, "chkCust", "Customers", 10, 68)
        Me.SetCheckBox(Me.chkDocs, "chkDocs", "Documents", 10, 92)
        Me.SetCheckBox(Me.chkNames, "chkNames", "Names (parties)", 10, 116)
        Me.SetCheckBox(Me.chkLegal, "chkLegal", "Legals", 10, 140)
        Me.SetCheckBox(Me.chkPartyAddress, "chkPartyAddress", "Party addresses", 180, 20)
        Me.SetCheckBox(Me.chkRelated, "chkRelated", "Related documents", 180, 44)
        Me.SetCheckBox(Me.chkParcel, "chkParcel", "Parcels", 180, 68)
        Me.SetCheckBox(Me.chkImages, "chkImages", "Images", 180, 92)
        Me.SetCheckBox(Me.chkDataTable, "chkDataTable", "Count documents with a data table", 10, 170)
        Me.chkDataTable.Size = New System.Drawing.Size(330, 22)
        Me.grpSections.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkInst, Me.chkSubdiv, Me.chkCust, Me.chkDocs, Me.chkNames, Me.chkLegal, Me.chkPartyAddress, Me.chkRelated, Me.chkParcel, Me.chkImages, Me.chkDataTable})

        '
        ' Documents
        '
        Me.grpDocuments.Name = "grpDocuments"
        Me.grpDocuments.Text = "Documents"
        Me.grpDocuments.Location = New System.Drawing.Point(384, 204)
        Me.grpDocuments.Size = New System.Drawing.Size(360, 110)
        Me.radAddDocs.Name = "radAddDocs"
        Me.radAddDocs.Text = "Add new documents"
        Me.radAddDocs.Location = New System.Drawing.Point(10, 18)
        Me.radAddDocs.Size = New System.Drawing.Size(160, 22)
        Me.radAddDocs.Checked = True
        Me.radUpdateDocs.Name = "radUpdateDocs"
        Me.radUpdateDocs.Text = "Update existing documents"
        Me.radUpdateDocs.Location = New System.Drawing.Point(172, 18)
        Me.radUpdateDocs.Size = New System.Drawing.Size(180, 22)
        Me.lblDepartment.Name = "lblDepartment"
        Me.lblDepartment.Text = "Department"
        Me.lblDepartment.Location = New System.Drawing.Point(10, 50)
        Me.lblDepartment.Size = New System.Drawing.Size(94, 20)
        Me.cboDepartments.Name = "cboDepartments"
        Me.cboDepartments.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.cboDepartments.Location = New System.Drawing.Point(110, 47)
        Me.cboDepartments.Size = New System.Drawing.Size(238, 21)
        Me.cboDepartments.Items.AddRange(New Object() {modMain.LAND_DEPT, modMain.MARRIAGE_DEPT, modMain.MARRIAGE_APP_DEPT, modMain.UCC_DEPT, modMain.VITALS_DEPT, modMain.BIRTH_DEPT, modMain.DEATH_DEPT, modMain.MILITART_DISCH_DEPT})
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Text = "Date"
        Me.lblDate.Location = New System.Drawing.Point(10, 78)
        Me.lblDate.Size = New System.Drawing.Size(94, 20)
        Me.txtDate.Name = "txtDate"
        Me.txtDate.Location = New System.Drawing.Point(110, 75)
        Me.txtDate.Size = New System.Drawing.Size(120, 20)
        Me.grpDocuments.Controls.AddRange(New System.Windows.Forms.Control() {Me.radAddDocs, Me.radUpdateDocs, Me.lblDepartment, Me.cboDepartments, Me.lblDate, Me.txtDate})

        '
        ' Images
        '
        Me.grpImages.Name = "grpImages"
        Me.grpImages.Text = "Images"
        Me.grpImages.Location = New System.Drawing.Point(384, 320)
        Me.grpImages.Size = New System.Drawing.Size(360, 84)
        Me.lblDeptImageList.Name = "lblDeptImageList"
        Me.lblDeptImageList.Text = "Department"
        Me.lblDeptImageList.Location = New System.Drawing.Point(10, 22)
        Me.lblDeptImageList.Size = New System.Drawing.Size(94, 20)
        Me.cboDeptImageList.Name = "cboDeptImageList"
        Me.cboDeptImageList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.cboDeptImageList.Location = New System.Drawing.Point(110, 19)
        Me.cboDeptImageList.Size = New System.Drawing.Size(238, 21)
        Me.cboDeptImageList.Items.AddRange(New Object() {modMain.LAND_DEPT, modMain.MARRIAGE_DEPT, modMain.MARRIAGE_APP_DEPT, modMain.BIRTH_DEPT, modMain.DEATH_DEPT})
        Me.radMove.Name = "radMove"
        Me.radMove.Text = "Move"
        Me.radMove.Location = New System.Drawing.Point(10, 52)
        Me.radMove.Size = New System.Drawing.Size(70, 22)
        Me.radCopySkip.Name = "radCopySkip"
        Me.radCopySkip.Text = "Copy, skip existing"
        Me.radCopySkip.Location = New System.Drawing.Point(82, 52)
        Me.radCopySkip.Size = New System.Drawing.Size(140, 22)
        Me.radCopySkip.Checked = True
        Me.radCopyOverwrite.Name = "radCopyOverwrite"
        Me.radCopyOverwrite.Text = "Copy, overwrite"
        Me.radCopyOverwrite.Location = New System.Drawing.Point(226, 52)
        Me.radCopyOverwrite.Size = New System.Drawing.Size(126, 22)
        Me.grpImages.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblDeptImageList, Me.cboDeptImageList, Me.radMove, Me.radCopySkip, Me.radCopyOverwrite})

        '
        ' Buttons
        '
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Text = "Load test mapping"
        Me.btnTest.Location = New System.Drawing.Point(12, 414)
        Me.btnTest.Size = New System.Drawing.Size(140, 28)
        Me.btnConvert.Name = "btnConvert"
        Me.btnConvert.Text = "Convert"
        Me.btnConvert.Location = New System.Drawing.Point(644, 414)
        Me.btnConvert.Size = New System.Drawing.Size(100, 28)

        '
        ' Status line
        '
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Spring = True
        Me.lblStatus.Text = "Ready"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.prgStatus.Name = "prgStatus"
        Me.prgStatus.Size = New System.Drawing.Size(200, 16)
        Me.stsMain.Name = "stsMain"
        Me.stsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblStatus, Me.prgStatus})

        '
        ' frmMain
        '
        Me.Name = "frmMain"
        Me.Text = "ZenmeLix"
        Me.ClientSize = New System.Drawing.Size(756, 476)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.grpSource, Me.grpDest, Me.grpFolders, Me.grpSections, Me.grpDocuments, Me.grpImages, Me.btnTest, Me.btnConvert, Me.stsMain, Me.mnuMain})
        Me.MainMenuStrip = Me.mnuMain

        '
        ' Handlers (the other parts of frmMain have no Handles clauses)
        '
        AddHandler Me.Load, AddressOf Me.frmMain_Load
        AddHandler Me.txtDestDatabase.Leave, AddressOf Me.txtDestDatabase_Leave
        AddHandler Me.btnImageBrowse.Click, AddressOf Me.btnImageBrowse_Click
        AddHandler Me.radDb.CheckedChanged, AddressOf Me.radDb_CheckedChanged
        AddHandler Me.radSrc.CheckedChanged, AddressOf Me.radSrc_CheckedChanged
        AddHandler Me.btnTest.Click, AddressOf Me.btnTest_Click
        AddHandler Me.btnConvert.Click, AddressOf Me.btnConvert_Click
        AddHandler Me.txtDate.Leave, AddressOf Me.txtDate_Leave
        AddHandler Me.txtDate.TextChanged, AddressOf Me.txtDate_TextChanged
        AddHandler Me.ExitToolStripMenuItem.Click, AddressOf Me.ExitToolStripMenuItem_Click
        AddHandler Me.SaveServerSettingsToolStripMenuItem.Click, AddressOf Me.SaveServerSettingsToolStripMenuItem_Click
        AddHandler Me.CheckSourceToolStripMenuItem.Click, AddressOf Me.CheckSourceToolStripMenuItem_Click
        AddHandler Me.CheckDestinationToolStripMenuItem.Click, AddressOf Me.CheckDestinationToolStripMenuItem_Click
        AddHandler Me.ViewConversionLogToolStripMenuItem.Click, AddressOf Me.ViewConversionLogToolStripMenuItem_Click
        AddHandler Me.ViewConversionLogToolStripMenuItem1.Click, AddressOf Me.ViewConversionLogToolStripMenuItem1_Click
        AddHandler Me.ReportsToolStripMenuItem.Click, AddressOf Me.ReportsToolStripMenuItem_Click
        AddHandler Me.DocCountReportToolStripMenuItem.Click, AddressOf Me.DocCountReportToolStripMenuItem_Click
        AddHandler Me.MarriageLicenseReportToolStripMenuItem.Click, AddressOf Me.MarriageLicenseReportToolStripMenuItem_Click
        AddHandler Me.TitlesReportToolStripMenuItem.Click, AddressOf Me.TitlesReportToolStripMenuItem_Click
        AddHandler Me.FindDocsWithoutImagesToolStripMenuItem.Click, AddressOf Me.FindDocsWithoutImagesToolStripMenuItem_Click

        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        Me.grpSource.ResumeLayout(False)
        Me.grpSource.PerformLayout()
        Me.grpDest.ResumeLayout(False)
        Me.grpDest.PerformLayout()
        Me.grpFolders.ResumeLayout(False)
        Me.grpFolders.PerformLayout()
        Me.grpSections.ResumeLayout(False)
        Me.grpSections.PerformLayout()
        Me.grpDocuments.ResumeLayout(False)
        Me.grpDocuments.PerformLayout()
        Me.grpImages.ResumeLayout(False)
        Me.grpImages.PerformLayout()
        Me.stsMain.ResumeLayout(False)
        Me.stsMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    ''' <summary>
    ''' Names, labels and places one section check box.
    ''' </summary>
    Private Sub SetCheckBox(ByVal box As System.Windows.Forms.CheckBox, ByVal name As String, ByVal text As String, ByVal x As Integer, ByVal y As Integer)
        box.Name = name
        box.Text = text
        box.Location = New System.Drawing.Point(x, y)
        box.Size = New System.Drawing.Size(160, 22)
    End Sub

    ''' <summary>
    ''' Restores the boxes that SaveSettings keeps.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.txtSrcServer.Text = GetSetting(SETTINGS_APP, SETTINGS_SECTION, "SrcServer", "")
        Me.txtSrcData.Text = GetSetting(SETTINGS_APP, SETTINGS_SECTION, "SrcData", "")
        Me.txtSrcFiles.Text = GetSetting(SETTINGS_APP, SETTINGS_SECTION, "SrcFiles", "")
        Me.txtDestSql.Text = GetSetting(SETTINGS_APP, SETTINGS_SECTION, "DestSql", "")
        Me.txtDestDatabase.Text = GetSetting(SETTINGS_APP, SETTINGS_SECTION, "DestDatabase", "")
        Me.txtLogFolder.Text = GetSetting(SETTINGS_APP, SETTINGS_SECTION, "LogFolder", "")
        Me.txtSrcImages.Text = GetSetting(SETTINGS_APP, SETTINGS_SECTION, "SrcImages", "")
    End Sub

    ''' <summary>
    ''' Saves the server, database and folder boxes; the window's Load restores them.
    ''' </summary>
    Public Sub SaveSettings()
        SaveSetting(SETTINGS_APP, SETTINGS_SECTION, "SrcServer", Me.txtSrcServer.Text)
        SaveSetting(SETTINGS_APP, SETTINGS_SECTION, "SrcData", Me.txtSrcData.Text)
        SaveSetting(SETTINGS_APP, SETTINGS_SECTION, "SrcFiles", Me.txtSrcFiles.Text)
        SaveSetting(SETTINGS_APP, SETTINGS_SECTION, "DestSql", Me.txtDestSql.Text)
        SaveSetting(SETTINGS_APP, SETTINGS_SECTION, "DestDatabase", Me.txtDestDatabase.Text)
        SaveSetting(SETTINGS_APP, SETTINGS_SECTION, "LogFolder", Me.txtLogFolder.Text)
        SaveSetting(SETTINGS_APP, SETTINGS_SECTION, "SrcImages", Me.txtSrcImages.Text)
    End Sub

    ''' <summary>
    ''' Enables or disables the input: the group boxes, the menu and the buttons. The status line
    ''' stays as it is so a run's progress keeps showing.
    ''' </summary>
    Public Sub SetFormState(ByVal enabled As Boolean)
        Me.grpSource.Enabled = enabled
        Me.grpDest.Enabled = enabled
        Me.grpFolders.Enabled = enabled
        Me.grpSections.Enabled = enabled
        Me.grpDocuments.Enabled = enabled
        Me.grpImages.Enabled = enabled
        Me.mnuMain.Enabled = enabled
        Me.btnTest.Enabled = enabled
        Me.btnConvert.Enabled = enabled
    End Sub

    ''' <summary>
    ''' Writes one line into ConversionLog.txt, which Convert opens for the run.
    ''' </summary>
    Public Sub WriteLogEntry(ByVal text As String)
        mLogFileStreemWriter.WriteLine(text)
    End Sub

    Private Sub btnConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Convert()
    End Sub

    Private Sub DocCountReportToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CreateDocCountReport()
    End Sub

    Private Sub MarriageLicenseReportToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CreateMarriageLicenseReport()
    End Sub

    Private Sub TitlesReportToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CreateTitlesReport()
    End Sub

    Private Sub FindDocsWithoutImagesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        FindDocsWithoutImages()
    End Sub
End Class
