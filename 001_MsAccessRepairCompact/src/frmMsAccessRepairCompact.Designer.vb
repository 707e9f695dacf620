<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMsAccessRepairCompact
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMsAccessRepairCompact))
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkCreateZipAfter = New System.Windows.Forms.CheckBox()
        Me.chkCreateBkupAfter = New System.Windows.Forms.CheckBox()
        Me.btnFolderOutput = New System.Windows.Forms.Button()
        Me.txtDestinationFolder = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkDateOnPrefix = New System.Windows.Forms.CheckBox()
        Me.chkDeleteLockFile = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtAltFilenamePrefix = New System.Windows.Forms.TextBox()
        Me.btnSourceFile = New System.Windows.Forms.Button()
        Me.txtSourceFilename = New System.Windows.Forms.TextBox()
        Me.fbdOutput = New System.Windows.Forms.FolderBrowserDialog()
        Me.ofdSource = New System.Windows.Forms.OpenFileDialog()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.btnWrkgrpInfoFile = New System.Windows.Forms.Button()
        Me.txtDBUserPasswordVerify = New System.Windows.Forms.TextBox()
        Me.lblDBUserPasswordVerify = New System.Windows.Forms.Label()
        Me.txtDBUserPassword = New System.Windows.Forms.TextBox()
        Me.lblDBUserPassword = New System.Windows.Forms.Label()
        Me.txtWkgrpInfoFile = New System.Windows.Forms.TextBox()
        Me.chkUseWkgrpSecurity = New System.Windows.Forms.CheckBox()
        Me.lblWkgrpInfoFile = New System.Windows.Forms.Label()
        Me.txtDBUsername = New System.Windows.Forms.TextBox()
        Me.lblDBUsername = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkUseDBPassword = New System.Windows.Forms.CheckBox()
        Me.txtDBPasswordVerify = New System.Windows.Forms.TextBox()
        Me.lblDBPasswordVerify = New System.Windows.Forms.Label()
        Me.txtDBPassword = New System.Windows.Forms.TextBox()
        Me.lblDBPassword = New System.Windows.Forms.Label()
        Me.sfdINI = New System.Windows.Forms.SaveFileDialog()
        Me.msMain = New System.Windows.Forms.MenuStrip()
        Me.mnFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnFileRC = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnSettingsClearAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnSettingsOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnSettingsSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnSettingsSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnSettingsCreateDesktopShortcuts = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnSettingsCopyConsoleCL = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnSettingsCreateTaskSchedulerImportFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnLogFiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnLogFilesApplicationLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnLogFilesConsoleLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnHelpUserGuide = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnHelpReleaseNotes = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuHelpCheckForAccess2007 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnRepairCompactDB = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.msMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkCreateZipAfter)
        Me.GroupBox2.Controls.Add(Me.chkCreateBkupAfter)
        Me.GroupBox2.Controls.Add(Me.btnFolderOutput)
        Me.GroupBox2.Controls.Add(Me.txtDestinationFolder)
        Me.GroupBox2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.GroupBox2.Location = New System.Drawing.Point(12, 155)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(667, 94)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Backup Folder (Backup filenames are automatically generated)"
        '
        'chkCreateZipAfter
        '
        Me.chkCreateZipAfter.AutoSize = True
        Me.chkCreateZipAfter.Location = New System.Drawing.Point(500, 71)
        Me.chkCreateZipAfter.Name = "chkCreateZipAfter"
        Me.chkCreateZipAfter.Size = New System.Drawing.Size(135, 17)
        Me.chkCreateZipAfter.TabIndex = 14
        Me.chkCreateZipAfter.Text = "Create ZIP file after RC"
        Me.chkCreateZipAfter.UseVisualStyleBackColor = True
        '
        'chkCreateBkupAfter
        '
        Me.chkCreateBkupAfter.AutoSize = True
        Me.chkCreateBkupAfter.Location = New System.Drawing.Point(500, 48)
        Me.chkCreateBkupAfter.Name = "chkCreateBkupAfter"
        Me.chkCreateBkupAfter.Size = New System.Drawing.Size(154, 17)
        Me.chkCreateBkupAfter.TabIndex = 13
        Me.chkCreateBkupAfter.Text = "Create backup file after RC"
        Me.chkCreateBkupAfter.UseVisualStyleBackColor = True
        '
        'btnFolderOutput
        '
        Me.btnFolderOutput.Location = New System.Drawing.Point(500, 19)
        Me.btnFolderOutput.Name = "btnFolderOutput"
        Me.btnFolderOutput.Size = New System.Drawing.Size(160, 23)
        Me.btnFolderOutput.TabIndex = 12
        Me.btnFolderOutput.Text = "&Browse..."
        Me.btnFolderOutput.UseVisualStyleBackColor = True
        '
        'txtDestinationFolder
        '
        Me.txtDestinationFolder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDestinationFolder.Location = New System.Drawing.Point(6, 19)
        Me.txtDestinationFolder.Multiline = True
        Me.txtDestinationFolder.Name = "txtDestinationFolder"
        Me.txtDestinationFolder.ReadOnly = True
        Me.txtDestinationFolder.Size = New System.Drawing.Size(488, 69)
        Me.txtDestinationFolder.TabIndex = 0
        Me.txtDestinationFolder.TabStop = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.chkDateOnPrefix)
        Me.GroupBox1.Controls.Add(Me.chkDeleteLockFile)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txtAltFilenamePrefix)
        Me.GroupBox1.Controls.Add(Me.btnSourceFile)
        Me.GroupBox1.Controls.Add(Me.txtSourceFilename)
        Me.GroupBox1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.GroupBox1.Location = New System.Drawing.Point(12, 23)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(667, 132)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "MS Access Source Files"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(6, 18)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(488, 16)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Single or Front End DB Filename (Required)"
        '
        'chkDateOnPrefix
        '
        Me.chkDateOnPrefix.AutoSize = True
        Me.chkDateOnPrefix.Location = New System.Drawing.Point(500, 108)
        Me.chkDateOnPrefix.Name = "chkDateOnPrefix"
        Me.chkDateOnPrefix.Size = New System.Drawing.Size(115, 17)
        Me.chkDateOnPrefix.TabIndex = 11
        Me.chkDateOnPrefix.Text = "Prefix backup date"
        Me.chkDateOnPrefix.UseVisualStyleBackColor = True
        '
        'chkDeleteLockFile
        '
        Me.chkDeleteLockFile.AutoSize = True
        Me.chkDeleteLockFile.Location = New System.Drawing.Point(500, 64)
        Me.chkDeleteLockFile.Name = "chkDeleteLockFile"
        Me.chkDeleteLockFile.Size = New System.Drawing.Size(129, 17)
        Me.chkDeleteLockFile.TabIndex = 8
        Me.chkDeleteLockFile.Text = "Try to delete lock files"
        Me.chkDeleteLockFile.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(6, 91)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(654, 16)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "&Alternate Filename Prefix  (Please check documentation for usage instructions. Le" & _
    "ave blank to ignore.)"
        '
        'txtAltFilenamePrefix
        '
        Me.txtAltFilenamePrefix.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAltFilenamePrefix.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtAltFilenamePrefix.Location = New System.Drawing.Point(6, 108)
        Me.txtAltFilenamePrefix.Name = "txtAltFilenamePrefix"
        Me.txtAltFilenamePrefix.Size = New System.Drawing.Size(488, 20)
        Me.txtAltFilenamePrefix.TabIndex = 10
        '
        'btnSourceFile
        '
        Me.btnSourceFile.Location = New System.Drawing.Point(500, 35)
        Me.btnSourceFile.Name = "btnSourceFile"
        Me.btnSourceFile.Size = New System.Drawing.Size(160, 23)
        Me.btnSourceFile.TabIndex = 7
        Me.btnSourceFile.Text = "B&rowse..."
        Me.btnSourceFile.UseVisualStyleBackColor = True
        '
        'txtSourceFilename
        '
        Me.txtSourceFilename.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSourceFilename.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSourceFilename.Location = New System.Drawing.Point(6, 35)
        Me.txtSourceFilename.Multiline = True
        Me.txtSourceFilename.Name = "txtSourceFilename"
        Me.txtSourceFilename.ReadOnly = True
        Me.txtSourceFilename.Size = New System.Drawing.Size(488, 46)
        Me.txtSourceFilename.TabIndex = 0
        Me.txtSourceFilename.TabStop = False
        '
        'ofdSource
        '
        Me.ofdSource.FileName = "OpenFileDialog1"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.btnWrkgrpInfoFile)
        Me.GroupBox3.Controls.Add(Me.txtDBUserPasswordVerify)
        Me.GroupBox3.Controls.Add(Me.lblDBUserPasswordVerify)
        Me.GroupBox3.Controls.Add(Me.txtDBUserPassword)
        Me.GroupBox3.Controls.Add(Me.lblDBUserPassword)
        Me.GroupBox3.Controls.Add(Me.txtWkgrpInfoFile)
        Me.GroupBox3.Controls.Add(Me.chkUseWkgrpSecurity)
        Me.GroupBox3.Controls.Add(Me.lblWkgrpInfoFile)
        Me.GroupBox3.Controls.Add(Me.txtDBUsername)
        Me.GroupBox3.Controls.Add(Me.lblDBUsername)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.chkUseDBPassword)
        Me.GroupBox3.Controls.Add(Me.txtDBPasswordVerify)
        Me.GroupBox3.Controls.Add(Me.lblDBPasswordVerify)
        Me.GroupBox3.Controls.Add(Me.txtDBPassword)
        Me.GroupBox3.Controls.Add(Me.lblDBPassword)
        Me.GroupBox3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.GroupBox3.Location = New System.Drawing.Point(12, 255)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(667, 230)
        Me.GroupBox3.TabIndex = 3
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Passwords"
        '
        'btnWrkgrpInfoFile
        '
        Me.btnWrkgrpInfoFile.Location = New System.Drawing.Point(500, 175)
        Me.btnWrkgrpInfoFile.Name = "btnWrkgrpInfoFile"
        Me.btnWrkgrpInfoFile.Size = New System.Drawing.Size(160, 23)
        Me.btnWrkgrpInfoFile.TabIndex = 19
        Me.btnWrkgrpInfoFile.Text = "Brow&se..."
        Me.btnWrkgrpInfoFile.UseVisualStyleBackColor = True
        '
        'txtDBUserPasswordVerify
        '
        Me.txtDBUserPasswordVerify.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDBUserPasswordVerify.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDBUserPasswordVerify.Location = New System.Drawing.Point(143, 149)
        Me.txtDBUserPasswordVerify.Name = "txtDBUserPasswordVerify"
        Me.txtDBUserPasswordVerify.Size = New System.Drawing.Size(155, 20)
        Me.txtDBUserPasswordVerify.TabIndex = 18
        Me.txtDBUserPasswordVerify.UseSystemPasswordChar = True
        '
        'lblDBUserPasswordVerify
        '
        Me.lblDBUserPasswordVerify.AutoSize = True
        Me.lblDBUserPasswordVerify.Location = New System.Drawing.Point(27, 151)
        Me.lblDBUserPasswordVerify.Name = "lblDBUserPasswordVerify"
        Me.lblDBUserPasswordVerify.Size = New System.Drawing.Size(110, 13)
        Me.lblDBUserPasswordVerify.TabIndex = 6
        Me.lblDBUserPasswordVerify.Text = "Verify User Password:"
        '
        'txtDBUserPassword
        '
        Me.txtDBUserPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDBUserPassword.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDBUserPassword.Location = New System.Drawing.Point(143, 124)
        Me.txtDBUserPassword.Name = "txtDBUserPassword"
        Me.txtDBUserPassword.Size = New System.Drawing.Size(155, 20)
        Me.txtDBUserPassword.TabIndex = 17
        Me.txtDBUserPassword.UseSystemPasswordChar = True
        '
        'lblDBUserPassword
        '
        Me.lblDBUserPassword.AutoSize = True
        Me.lblDBUserPassword.Location = New System.Drawing.Point(56, 124)
        Me.lblDBUserPassword.Name = "lblDBUserPassword"
        Me.lblDBUserPassword.Size = New System.Drawing.Size(81, 13)
        Me.lblDBUserPassword.TabIndex = 4
        Me.lblDBUserPassword.Text = "User Password:"
        '
        'txtWkgrpInfoFile
        '
        Me.txtWkgrpInfoFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWkgrpInfoFile.Location = New System.Drawing.Point(143, 175)
        Me.txtWkgrpInfoFile.Multiline = True
        Me.txtWkgrpInfoFile.Name = "txtWkgrpInfoFile"
        Me.txtWkgrpInfoFile.ReadOnly = True
        Me.txtWkgrpInfoFile.Size = New System.Drawing.Size(351, 46)
        Me.txtWkgrpInfoFile.TabIndex = 0
        Me.txtWkgrpInfoFile.TabStop = False
        '
        'chkUseWkgrpSecurity
        '
        Me.chkUseWkgrpSecurity.AutoSize = True
        Me.chkUseWkgrpSecurity.Location = New System.Drawing.Point(9, 77)
        Me.chkUseWkgrpSecurity.Name = "chkUseWkgrpSecurity"
        Me.chkUseWkgrpSecurity.Size = New System.Drawing.Size(142, 17)
        Me.chkUseWkgrpSecurity.TabIndex = 15
        Me.chkUseWkgrpSecurity.Text = "Use Work&group Security"
        Me.chkUseWkgrpSecurity.UseVisualStyleBackColor = True
        '
        'lblWkgrpInfoFile
        '
        Me.lblWkgrpInfoFile.AutoSize = True
        Me.lblWkgrpInfoFile.Location = New System.Drawing.Point(3, 176)
        Me.lblWkgrpInfoFile.Name = "lblWkgrpInfoFile"
        Me.lblWkgrpInfoFile.Size = New System.Drawing.Size(134, 13)
        Me.lblWkgrpInfoFile.TabIndex = 8
        Me.lblWkgrpInfoFile.Text = "WorkgroupInformation File:"
        '
        'txtDBUsername
        '
        Me.txtDBUsername.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDBUsername.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDBUsername.Location = New System.Drawing.Point(143, 97)
        Me.txtDBUsername.Name = "txtDBUsername"
        Me.txtDBUsername.Size = New System.Drawing.Size(155, 20)
        Me.txtDBUsername.TabIndex = 16
        '
        'lblDBUsername
        '
        Me.lblDBUsername.AutoSize = True
        Me.lblDBUsername.Location = New System.Drawing.Point(79, 101)
        Me.lblDBUsername.Name = "lblDBUsername"
        Me.lblDBUsername.Size = New System.Drawing.Size(58, 13)
        Me.lblDBUsername.TabIndex = 2
        Me.lblDBUsername.Text = "Username:"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(6, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(654, 59)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = resources.GetString("Label1.Text")
        '
        'chkUseDBPassword
        '
        Me.chkUseDBPassword.AutoSize = True
        Me.chkUseDBPassword.Location = New System.Drawing.Point(398, 77)
        Me.chkUseDBPassword.Name = "chkUseDBPassword"
        Me.chkUseDBPassword.Size = New System.Drawing.Size(143, 17)
        Me.chkUseDBPassword.TabIndex = 20
        Me.chkUseDBPassword.Text = "Use Database &Password"
        Me.chkUseDBPassword.UseVisualStyleBackColor = True
        '
        'txtDBPasswordVerify
        '
        Me.txtDBPasswordVerify.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDBPasswordVerify.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDBPasswordVerify.Location = New System.Drawing.Point(504, 124)
        Me.txtDBPasswordVerify.Name = "txtDBPasswordVerify"
        Me.txtDBPasswordVerify.Size = New System.Drawing.Size(156, 20)
        Me.txtDBPasswordVerify.TabIndex = 22
        Me.txtDBPasswordVerify.UseSystemPasswordChar = True
        '
        'lblDBPasswordVerify
        '
        Me.lblDBPasswordVerify.AutoSize = True
        Me.lblDBPasswordVerify.Location = New System.Drawing.Point(395, 124)
        Me.lblDBPasswordVerify.Name = "lblDBPasswordVerify"
        Me.lblDBPasswordVerify.Size = New System.Drawing.Size(103, 13)
        Me.lblDBPasswordVerify.TabIndex = 13
        Me.lblDBPasswordVerify.Text = "Verify DB Password:"
        '
        'txtDBPassword
        '
        Me.txtDBPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDBPassword.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDBPassword.Location = New System.Drawing.Point(504, 97)
        Me.txtDBPassword.Name = "txtDBPassword"
        Me.txtDBPassword.Size = New System.Drawing.Size(156, 20)
        Me.txtDBPassword.TabIndex = 21
        Me.txtDBPassword.UseSystemPasswordChar = True
        '
        'lblDBPassword
        '
        Me.lblDBPassword.AutoSize = True
        Me.lblDBPassword.Location = New System.Drawing.Point(424, 101)
        Me.lblDBPassword.Name = "lblDBPassword"
        Me.lblDBPassword.Size = New System.Drawing.Size(74, 13)
        Me.lblDBPassword.TabIndex = 11
        Me.lblDBPassword.Text = "DB Password:"
        '
        'msMain
        '
        Me.msMain.BackColor = System.Drawing.SystemColors.Control
        Me.msMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnFile, Me.mnSettings, Me.mnLogFiles, Me.mnHelp})
        Me.msMain.Location = New System.Drawing.Point(0, 0)
        Me.msMain.Name = "msMain"
        Me.msMain.Size = New System.Drawing.Size(691, 24)
        Me.msMain.TabIndex = 0
        Me.msMain.Text = "mnMain"
        '
        'mnFile
        '
        Me.mnFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnFileRC, Me.ToolStripSeparator3, Me.mnFileExit})
        Me.mnFile.Name = "mnFile"
        Me.mnFile.Size = New System.Drawing.Size(37, 20)
        Me.mnFile.Text = "&File"
        '
        'mnFileRC
        '
        Me.mnFileRC.Name = "mnFileRC"
        Me.mnFileRC.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.mnFileRC.Size = New System.Drawing.Size(264, 22)
        Me.mnFileRC.Text = "&Repair && Compact Database"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(261, 6)
        '
        'mnFileExit
        '
        Me.mnFileExit.Name = "mnFileExit"
        Me.mnFileExit.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
        Me.mnFileExit.Size = New System.Drawing.Size(264, 22)
        Me.mnFileExit.Text = "E&xit..."
        '
        'mnSettings
        '
        Me.mnSettings.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnSettingsClearAll, Me.ToolStripSeparator1, Me.mnSettingsOpen, Me.mnSettingsSave, Me.mnSettingsSaveAs, Me.ToolStripSeparator2, Me.mnSettingsCreateDesktopShortcuts, Me.mnSettingsCopyConsoleCL, Me.mnSettingsCreateTaskSchedulerImportFile})
        Me.mnSettings.Name = "mnSettings"
        Me.mnSettings.Size = New System.Drawing.Size(61, 20)
        Me.mnSettings.Text = "&Settings"
        '
        'mnSettingsClearAll
        '
        Me.mnSettingsClearAll.Name = "mnSettingsClearAll"
        Me.mnSettingsClearAll.Size = New System.Drawing.Size(302, 22)
        Me.mnSettingsClearAll.Text = "&Clear All..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(299, 6)
        '
        'mnSettingsOpen
        '
        Me.mnSettingsOpen.Name = "mnSettingsOpen"
        Me.mnSettingsOpen.Size = New System.Drawing.Size(302, 22)
        Me.mnSettingsOpen.Text = "&Open INI File..."
        '
        'mnSettingsSave
        '
        Me.mnSettingsSave.Name = "mnSettingsSave"
        Me.mnSettingsSave.Size = New System.Drawing.Size(302, 22)
        Me.mnSettingsSave.Text = "&Save INI File"
        '
        'mnSettingsSaveAs
        '
        Me.mnSettingsSaveAs.Name = "mnSettingsSaveAs"
        Me.mnSettingsSaveAs.Size = New System.Drawing.Size(302, 22)
        Me.mnSettingsSaveAs.Text = "Save INI File &As..."
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(299, 6)
        '
        'mnSettingsCreateDesktopShortcuts
        '
        Me.mnSettingsCreateDesktopShortcuts.Name = "mnSettingsCreateDesktopShortcuts"
        Me.mnSettingsCreateDesktopShortcuts.Size = New System.Drawing.Size(302, 22)
        Me.mnSettingsCreateDesktopShortcuts.Text = "Create &Desktop Shortcuts"
        '
        'mnSettingsCopyConsoleCL
        '
        Me.mnSettingsCopyConsoleCL.Name = "mnSettingsCopyConsoleCL"
        Me.mnSettingsCopyConsoleCL.Size = New System.Drawing.Size(302, 22)
        Me.mnSettingsCopyConsoleCL.Text = "Copy Console Command &Line to Clipboard"
        '
        'mnSettingsCreateTaskSchedulerImportFile
        '
        Me.mnSettingsCreateTaskSchedulerImportFile.Name = "mnSettingsCreateTaskSchedulerImportFile"
        Me.mnSettingsCreateTaskSchedulerImportFile.Size = New System.Drawing.Size(302, 22)
        Me.mnSettingsCreateTaskSchedulerImportFile.Text = "Create Task Scheduler &Import File"
        '
        'mnLogFiles
        '
        Me.mnLogFiles.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnLogFilesApplicationLog, Me.mnLogFilesConsoleLog})
        Me.mnLogFiles.Name = "mnLogFiles"
        Me.mnLogFiles.Size = New System.Drawing.Size(44, 20)
        Me.mnLogFiles.Text = "&Logs"
        '
        'mnLogFilesApplicationLog
        '
        Me.mnLogFilesApplicationLog.Name = "mnLogFilesApplicationLog"
        Me.mnLogFilesApplicationLog.Size = New System.Drawing.Size(195, 22)
        Me.mnLogFilesApplicationLog.Text = "View &Application Log..."
        '
        'mnLogFilesConsoleLog
        '
        Me.mnLogFilesConsoleLog.Name = "mnLogFilesConsoleLog"
        Me.mnLogFilesConsoleLog.Size = New System.Drawing.Size(195, 22)
        Me.mnLogFilesConsoleLog.Text = "View &Console Log..."
        '
        'mnHelp
        '
        Me.mnHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnHelpUserGuide, Me.mnHelpReleaseNotes, Me.ToolStripSeparator4, Me.mnuHelpCheckForAccess2007, Me.ToolStripMenuItem1, Me.mnHelpAbout})
        Me.mnHelp.Name = "mnHelp"
        Me.mnHelp.Size = New System.Drawing.Size(44, 20)
        Me.mnHelp.Text = "&Help"
        '
        'mnHelpUserGuide
        '
        Me.mnHelpUserGuide.Name = "mnHelpUserGuide"
        Me.mnHelpUserGuide.ShortcutKeys = System.Windows.Forms.Keys.F1
        Me.mnHelpUserGuide.Size = New System.Drawing.Size(191, 22)
        Me.mnHelpUserGuide.Text = "&User Guide..."
        '
        'mnHelpReleaseNotes
        '
        Me.mnHelpReleaseNotes.Name = "mnHelpReleaseNotes"
        Me.mnHelpReleaseNotes.Size = New System.Drawing.Size(191, 22)
        Me.mnHelpReleaseNotes.Text = "&Release Notes..."
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(188, 6)
        '
        'mnuHelpCheckForAccess2007
        '
        Me.mnuHelpCheckForAccess2007.Name = "mnuHelpCheckForAccess2007"
        Me.mnuHelpCheckForAccess2007.Size = New System.Drawing.Size(191, 22)
        Me.mnuHelpCheckForAccess2007.Text = "Check for Access 2007"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(188, 6)
        '
        'mnHelpAbout
        '
        Me.mnHelpAbout.Name = "mnHelpAbout"
        Me.mnHelpAbout.Size = New System.Drawing.Size(191, 22)
        Me.mnHelpAbout.Text = "&About..."
        '
        'btnRepairCompactDB
        '
        Me.btnRepairCompactDB.Location = New System.Drawing.Point(18, 493)
        Me.btnRepairCompactDB.Name = "btnRepairCompactDB"
        Me.btnRepairCompactDB.Size = New System.Drawing.Size(160, 23)
        Me.btnRepairCompactDB.TabIndex = 5
        Me.btnRepairCompactDB.Text = "Repair && Compact &Database"
        Me.btnRepairCompactDB.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(512, 493)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(160, 23)
        Me.btnExit.TabIndex = 6
        Me.btnExit.Text = "E&xit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'frmMsAccessRepairCompact
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(691, 527)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnRepairCompactDB)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.msMain)
        Me.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.msMain
        Me.MaximizeBox = False
        Me.Name = "frmMsAccessRepairCompact"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Example Software: MsAccessRepairAndCompact"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.msMain.ResumeLayout(False)
        Me.msMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnFolderOutput As System.Windows.Forms.Button
    Friend WithEvents txtDestinationFolder As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnSourceFile As System.Windows.Forms.Button
    Friend WithEvents txtSourceFilename As System.Windows.Forms.TextBox
    Friend WithEvents fbdOutput As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ofdSource As System.Windows.Forms.OpenFileDialog
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents txtDBPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblDBPassword As System.Windows.Forms.Label
    Friend WithEvents txtDBPasswordVerify As System.Windows.Forms.TextBox
    Friend WithEvents lblDBPasswordVerify As System.Windows.Forms.Label
    Friend WithEvents chkUseDBPassword As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtAltFilenamePrefix As System.Windows.Forms.TextBox
    Friend WithEvents txtDBUserPasswordVerify As System.Windows.Forms.TextBox
    Friend WithEvents lblDBUserPasswordVerify As System.Windows.Forms.Label
    Friend WithEvents txtDBUserPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblDBUserPassword As System.Windows.Forms.Label
    Friend WithEvents txtWkgrpInfoFile As System.Windows.Forms.TextBox
    Friend WithEvents chkUseWkgrpSecurity As System.Windows.Forms.CheckBox
    Friend WithEvents lblWkgrpInfoFile As System.Windows.Forms.Label
    Friend WithEvents txtDBUsername As System.Windows.Forms.TextBox
    Friend WithEvents lblDBUsername As System.Windows.Forms.Label
    Friend WithEvents btnWrkgrpInfoFile As System.Windows.Forms.Button
    Friend WithEvents chkCreateBkupAfter As System.Windows.Forms.CheckBox
    Friend WithEvents sfdINI As System.Windows.Forms.SaveFileDialog
    Friend WithEvents msMain As System.Windows.Forms.MenuStrip
    Friend WithEvents mnFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnFileRC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnSettingsClearAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnLogFiles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnLogFilesApplicationLog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnLogFilesConsoleLog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnHelpAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnSettingsOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnSettingsSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnSettingsSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnSettingsCreateDesktopShortcuts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnSettingsCopyConsoleCL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnHelpUserGuide As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnHelpReleaseNotes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkCreateZipAfter As System.Windows.Forms.CheckBox
    Friend WithEvents btnRepairCompactDB As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents mnuHelpCheckForAccess2007 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents chkDeleteLockFile As System.Windows.Forms.CheckBox
    Friend WithEvents chkDateOnPrefix As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As Label
    Friend WithEvents mnSettingsCreateTaskSchedulerImportFile As System.Windows.Forms.ToolStripMenuItem

End Class
