' A Windows Forms front end that edits, saves and runs the settings for backing up, repairing and
' compacting one MS Access database, and sets up ways to rerun those settings unattended. Settings
' live in the INI file named by IniFilename. IniSettingsLoad and IniSettingsSave move values
' between that file and the controls through MsAccessRepairCompactDB, and IniSettingsClear resets
' the controls to defaults. Every settings control raises DirtyTrue, and SaveOnDirty offers to
' save before opening, clearing or exiting would throw changes away. The run handler checks the
' source, lock file, destination, passwords and workgroup settings in a fixed order before calling
' BackupAndCompactDB, and the shortcut, command-line and scheduled-task items all require a saved
' INI file.
Option Compare Text

Imports System.ComponentModel
Imports System.IO
Imports SSUtils
Imports SSUtilsADO
Imports SSUtilsTaskScheduler
Imports SSUtilsSysMgmt
Imports SSUtilsWSH
Imports SSUtilsForms

''' <summary>
''' The form holds the current settings state itself. Each operation creates its own short-lived
''' MsAccessRepairCompactDB bound to the current IniFilename rather than keeping one.
''' </summary>
Public Class frmMsAccessRepairCompact
    ''' <summary>
    ''' Messages for the validation helpers below. ERR_DB_PASSWORD_BLANK is the message for a blank
    ''' entry whether the DB pair or the workgroup pair is being checked.
    ''' </summary>
    Private Const ERR_DB_PASSWORD_NO_MATCH As String = "The DB passwords do not match.  Please enter the same text for both passwords."
    Private Const ERR_DB_PASSWORD_BLANK As String = "The passwords cannot be blank.  Please enter the same text for both passwords."
    Private Const ERR_DB_USER_PASSWORD_NO_MATCH As String = "The Workgroup passwords do not match.  Please enter the same text for both passwords."
    Private Const ERR_DB_USER_NAME_EMPTY As String = "The DB Username name is blank.  Please enter a valid user name, or disable the Use Workgroup Security option."

    Private Const ERR_OPEN_DB_FILE As String = "Error opening MS Access DB file!"
    Private Const ERR_OPEN_WKGRPINFO_FILE As String = "Error opening MS Access Workgroup Information File!"
    Private Const ERR_ALL_FILES_EMPTY As String = "At the minimum, please select an existing MS Access Source File and a Backup Folder."

    Private Const ERR_LOG_FILE_APP As String = "Unable to locate the Application log file:"
    Private Const ERR_LOG_FILE_CON As String = "Unable to locate the Console log file:"
    Private Const ERR_DOC_MSARC_USERGUIDE As String = "Unable to locate the User Guide:"
    Private Const ERR_DOC_MSARC_RELEASENOTES As String = "Unable to locate the Release Notes:"

    Private Const ERR_INI_FILENAME_EMPTY As String = "Please save the settings to an INI file before using this option."

    Private Const MSG_CL_COPY_CONSOLE As String = "MSARC Console application command line has been copied to clipboard. Please paste this before using the clipboard again!"

    Private Const MSG_SETTINGS_SAVE_OPEN As String = "The current settings have changed. Do you want to save them before opening the new INI file? [Cancel] to return to the current settings."
    Private Const MSG_SETTINGS_SAVE_EXIT As String = "The current settings have changed. Do you want to save them before exiting? [Cancel] to return to the current settings."
    Private Const MSG_SETTINGS_SAVE_CLEAR As String = "The current settings have changed. Do you want to save them before clearing? [Cancel] to return to the current settings."

    Private Const MSG_DESKTOP_SHORCUTS_SUCCESS As String = "Desktop shortcuts were created successfully!  Shortcut names:"
    Private Const MSG_DESKTOP_SHORCUTS_FAIL As String = "Creation of Desktop shortcut failed!  Shortcut name:"
    Private Const MSG_TASK_SCHEDULER_IMPORT_FILE_FAIL As String = "Creation of Task Scheduer import file failed!  Filename:"

    ''' <summary>
    ''' Placeholder tokens that appear literally inside XML_TS_FULL, so String.Replace can swap each
    ''' one for a task value without touching the rest of the template.
    ''' </summary>
    Private Const XML_TS_DATE_CREATE As String = "MsarcDateCreated"
    Private Const XML_TS_MACHINE_NAME As String = "MsarcMachineName"
    Private Const XML_TS_USER_NAME As String = "MsarcUserName"
    Private Const XML_TS_USERID As String = "MsarcUserID"
    Private Const XML_TS_URI As String = "MsarcURI"
    Private Const XML_TS_DESC As String = "MsarcDesc"
    Private Const XML_TS_DATE_START As String = "MsarcDateStart"
    Private Const XML_TS_MSARC_CL As String = "MsarcCL"
    Private Const XML_TS_MSARC_INI_FILENAME As String = "MsarcIniFilename"

    ''' <summary>
    ''' Task Scheduler task-definition template: a calendar trigger repeating every day from the
    ''' start boundary, a password logon at the highest available run level, new instances ignored
    ''' while one runs, a one-hour execution limit (PT1H), and an action that starts the console
    ''' executable with an /ini= argument. The XML_TS_ tokens mark the values to fill in.
    ''' </summary>
    Private Const XML_TS_FULL As String = "<?xml version=""1.0"" encoding=""UTF-16""?>" & vbLf &
                                          " <Task version=""1.2"" xmlns=""http//schemas.microsoft.com/windows/2004/02/mit/task"">" & vbLf &
                                          "  <RegistrationInfo>" & vbLf &
                                          "    <Date>" & XML_TS_DATE_CREATE & "</Date>" & vbLf &
                                          "    <Author>" & XML_TS_MACHINE_NAME & "\" & XML_TS_USER_NAME & "</Author>" & vbLf &
                                          "    <Description>" & XML_TS_DESC & "</Description>" & vbLf &
                                          "    <URI>\" & XML_TS_URI & "</URI>" & vbLf &
                                          "  </RegistrationInfo>" & vbLf &
                                          "  <Triggers>" & vbLf &
                                          "    <CalendarTrigger>" & vbLf &
                                          "      <StartBoundary>" & XML_TS_DATE_START & "</StartBoundary>" & vbLf &
                                          "      <Enabled>true</Enabled>" & vbLf &
                                          "      <ScheduleByDay>" & vbLf &
                                          "        <DaysInterval>1</DaysInterval>" & vbLf &
                                          "      </ScheduleByDay>" & vbLf &
                                          "    </CalendarTrigger>" & vbLf &
                                          "  </Triggers>" & vbLf &
                                          "  <Principals>" & vbLf &
                                          "    <Principal id=""Author"">" & vbLf &
                                          "      <UserId>" & XML_TS_USERID & "</UserId>" & vbLf &
                                          "      <LogonType>Password</LogonType>" & vbLf &
                                          "      <RunLevel>HighestAvailable</RunLevel>" & vbLf &
                                          "    </Principal>" & vbLf &
                                          "  </Principals>" & vbLf &
                                          "  <Settings>" & vbLf &
                                          "    <MultipleInstancesPolicy>IgnoreNew</MultipleInstancesPolicy>" & vbLf &
                                          "    <DisallowStartIfOnBatteries>false</DisallowStartIfOnBatteries>" & vbLf &
                                          "    <StopIfGoingOnBatteries>true</StopIfGoingOnBatteries>" & vbLf &
                                          "    <AllowHardTerminate>true</AllowHardTerminate>" & vbLf &
                                          "    <StartWhenAvailable>true</StartWhenAvailable>" & vbLf &
                                          "    <RunOnlyIfNetworkAvailable>false</RunOnlyIfNetworkAvailable>" & vbLf &
                                          "    <IdleSettings>" & vbLf &
                                          "      <StopOnIdleEnd>true</StopOnIdleEnd>" & vbLf &
                                          "      <RestartOnIdle>false</RestartOnIdle>" & vbLf &
                                          "    </IdleSettings>" & vbLf &
                                          "    <AllowStartOnDemand>true</AllowStartOnDemand>" & vbLf &
                                          "    <Enabled>true</Enabled>" & vbLf &
                                          "    <Hidden>false</Hidden>" & vbLf &
                                          "    <RunOnlyIfIdle>false</RunOnlyIfIdle>" & vbLf &
                                          "    <WakeToRun>false</WakeToRun>" & vbLf &
                                          "    <ExecutionTimeLimit>PT1H</ExecutionTimeLimit>" & vbLf &
                                          "    <Priority>7</Priority>" & vbLf &
                                          "  </Settings>" & vbLf &
                                          "  <Actions Context=""Author"">" & vbLf &
                                          "    <Exec>" & vbLf &
                                          "      <Command>""C:\Program Files (x86)\Example Software\MS Access Repair &amp; Compact\MsAccessRepairCompactConsole.exe""</Command>" & vbLf &
                                          "      <Arguments>/ini=""" & XML_TS_MSARC_INI_FILENAME & """</Arguments>" & vbLf &
                                          "      <WorkingDirectory>C:\Program Files (x86)\Example Software\MS Access Repair &amp; Compact\</WorkingDirectory>" & vbLf &
                                          "    </Exec>" & vbLf &
                                          "  </Actions>" & vbLf &
                                          "</Task>" & vbLf

    ''' <summary>
    ''' Full path of the settings file in use. Empty means no INI file has been chosen or saved yet,
    ''' and the shortcut, command-line and task menu items refuse to act until it is set.
    ''' </summary>
    Private IniFilename As String = ""
    ''' <summary>
    ''' Set from the command line in the Load handler, and otherwise only read there and in the run
    ''' log.
    ''' </summary>
    Private UseVirtualUI As Boolean = False
    ''' <summary>
    ''' True once any settings control changes. Saving, loading and clearing reset it, so
    ''' SaveOnDirty only prompts for edits that have not been saved.
    ''' </summary>
    Private Dirty As Boolean = False
    ''' <summary>
    ''' Whether the DAO check still has to run at startup. IniSettingsLoad fills it from the INI,
    ''' IniSettingsClear resets it to True, and IniSettingsSave writes it back. After the Load
    ''' handler clears it, a later save therefore records False for the next load of that INI.
    ''' </summary>
    Private CheckDAO As Boolean = True

    Private Sub chkUseDBPassword_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUseDBPassword.CheckedChanged
        UseDBPassword()
    End Sub

    Private Sub chkUseWkgrpSecurity_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUseWkgrpSecurity.CheckedChanged
        UseWkgrpSecurity()
    End Sub

    ''' <summary>
    ''' Enables the DB password fields only while the option is on. Turning the option off blanks
    ''' both fields, so a password typed earlier is neither written by IniSettingsSave nor checked
    ''' by the run handler.
    ''' </summary>
    Private Sub UseDBPassword()
        lblDBPassword.Enabled = chkUseDBPassword.Checked
        lblDBPasswordVerify.Enabled = chkUseDBPassword.Checked
        txtDBPassword.Enabled = chkUseDBPassword.Checked
        txtDBPasswordVerify.Enabled = chkUseDBPassword.Checked

        If False = chkUseDBPassword.Checked Then
            txtDBPassword.Text = ""
            txtDBPasswordVerify.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for workgroup security: the user name, both passwords, the .mdw path and its
    ''' browse button follow the check box. Unchecking it blanks all four text boxes.
    ''' </summary>
    Private Sub UseWkgrpSecurity()
        lblDBUserPassword.Enabled = chkUseWkgrpSecurity.Checked
        lblDBUserPasswordVerify.Enabled = chkUseWkgrpSecurity.Checked
        lblDBUsername.Enabled = chkUseWkgrpSecurity.Checked
        lblWkgrpInfoFile.Enabled = chkUseWkgrpSecurity.Checked
        txtDBUserPassword.Enabled = chkUseWkgrpSecurity.Checked
        txtDBUserPasswordVerify.Enabled = chkUseWkgrpSecurity.Checked
        txtDBUsername.Enabled = chkUseWkgrpSecurity.Checked
        txtWkgrpInfoFile.Enabled = chkUseWkgrpSecurity.Checked
        btnWrkgrpInfoFile.Enabled = chkUseWkgrpSecurity.Checked

        If False = chkUseWkgrpSecurity.Checked Then
            txtDBUserPassword.Text = ""
            txtDBUserPasswordVerify.Text = ""
            txtDBUsername.Text = ""
            txtWkgrpInfoFile.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Shared check for both password pairs. Both entries must be non-empty and equal, and a blank
    ''' in either one takes precedence over a mismatch. For example, ("abc", "") shows the
    ''' blank-password message, while ("abc", "abd") shows sMsg. Under Option Compare Text the
    ''' comparison ignores case, so "Secret" and "secret" pass as a match.
    ''' </summary>
    Public Shared Function VerifyPassword(ByVal sPW As String, ByVal sPWVerify As String, ByVal sMsg As String) As Boolean
        VerifyPassword = True

        If "" = sPW Or "" = sPWVerify Then
            ShowError(ERR_DB_PASSWORD_BLANK, True, False, False, MsgBoxStyle.Critical)
            VerifyPassword = False
        ElseIf sPW <> sPWVerify Then
            ShowError(sMsg, True, False, False, MsgBoxStyle.Critical)
            VerifyPassword = False
        End If
    End Function

    ''' <summary>
    ''' Opens the file dialog in the folder of the current source path, and preselects the file when
    ''' that path names an existing file.
    ''' </summary>
    Private Sub btnSourceFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSourceFile.Click
        Dim sDirName As String = ""
        Dim sFilename As String = ""

        If True = File.Exists(txtSourceFilename.Text) Then
            ' text is valid filename.  Break it up into directory and filename
            sDirName = Path.GetDirectoryName(txtSourceFilename.Text)
            sFilename = Path.GetFileName(txtSourceFilename.Text)
        Else
            ' The text may be partial or invalid. If Path.GetDirectoryName throws on it, the
            ' dialog starts at C:\ instead, and no file is preselected in either case.
            Try
                sDirName = Path.GetDirectoryName(txtSourceFilename.Text)
            Catch ex As Exception
                sDirName = "C:\"
            Finally
                sFilename = ""
            End Try
        End If

        ' sFilename is handed to OpenFile and then read back as the chosen file. The text box
        ' changes only when the dialog returns OK.
        If DialogResult.OK = OpenFile(ofdSource, sDirName, sFilename, "*.mdb;*.accdb", "MS Access Files (*.mdb, *.accdb)|*.mdb;*.accdb", ERR_OPEN_DB_FILE, "", True) Then
            ' Remove the mapped network drive prefix (if it exists) and replace it with the UNC path.  
            ' This is crucial for running this application under a different account
            txtSourceFilename.Text = GetUNCPath(sFilename, True, False, False)
        End If
    End Sub

    ''' <summary>
    ''' With no destination set yet, the folder dialog starts in the source database's folder.
    ''' Otherwise it starts at the current destination text.
    ''' </summary>
    Private Sub btnFolderOutput_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFolderOutput.Click
        If "" = txtDestinationFolder.Text And "" <> txtSourceFilename.Text Then
            ' set the default directory to that of the database 
            fbdOutput.SelectedPath = Path.GetDirectoryName(txtSourceFilename.Text)
        Else
            fbdOutput.SelectedPath = txtDestinationFolder.Text
        End If

        If DialogResult.OK = fbdOutput.ShowDialog() Then
            ' Like the source file, the chosen folder is stored in UNC form, so a mapped-drive
            ' prefix is not kept.
            txtDestinationFolder.Text = GetUNCPath(fbdOutput.SelectedPath, True, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Same browse logic as the source file, except the fallback file name is the *.mdw wildcard
    ''' and the result is stored as returned, without UNC conversion.
    ''' </summary>
    Private Sub btnWrkgrpInfoFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnWrkgrpInfoFile.Click
        Dim sDirName As String = ""
        Dim sFilename As String = ""

        If True = File.Exists(txtWkgrpInfoFile.Text) Then
            ' text is valid filename.  Break it up into directory and filename
            sDirName = Path.GetDirectoryName(txtWkgrpInfoFile.Text)
            sFilename = Path.GetFileName(txtWkgrpInfoFile.Text)
        Else
            Try
                sDirName = Path.GetDirectoryName(txtWkgrpInfoFile.Text)
            Catch ex As Exception
                sDirName = "C:\"
            Finally
                sFilename = "*.mdw"
            End Try
        End If

        If DialogResult.OK = OpenFile(ofdSource, sDirName, sFilename, "*.mdw", "MS Access Workgroup Info Files (*.mdw)|*.mdw", ERR_OPEN_WKGRPINFO_FILE, "", True) Then
            txtWkgrpInfoFile.Text = sFilename
        End If
    End Sub

    ''' <summary>
    ''' Returns False only when workgroup security is on and the user name is blank. With the option
    ''' off, any user name passes, including none.
    ''' </summary>
    Private Function CheckDBUsername(ByVal bShowMsg As Boolean) As Boolean
        CheckDBUsername = True

        If True = chkUseWkgrpSecurity.Checked And "" = txtDBUsername.Text Then
            ShowError(ERR_DB_USER_NAME_EMPTY, bShowMsg, False, True, MsgBoxStyle.Critical)
            CheckDBUsername = False
        End If
    End Function

    ''' <summary>
    ''' Writes the controls to IniFilename and returns True only when the write happened. If no INI
    ''' file has been chosen yet, the user is asked for one first, and cancelling that dialog
    ''' returns False without writing. The DB pair is verified only when it is in use, and the
    ''' workgroup pair only after the DB pair passed, so at most one password error is shown per
    ''' attempt. Any exception is reported and returns False, and Dirty is cleared only on success.
    ''' </summary>
    Private Function IniSettingsSave() As Boolean
        Dim MSARC As MsAccessRepairCompactDB
        Dim bCheckDBPassword As Boolean = False
        Dim bCheckWkgrpPassword As Boolean = False

        IniSettingsSave = False

        Try
            If "" = IniFilename Then
                If DialogResult.Cancel = OpenFile(ofdSource, GetDataDir(), IniFilename, "*.ini", "INI Settings Files (*.ini)|*.ini", "Error in IniSettingsSave()", "", True) Then Exit Function
            End If

            ' Created only once IniFilename is known, because the helper is bound to that file.
            MSARC = New MsAccessRepairCompactDB(IniFilename)

            ' check database PW
            If False = chkUseDBPassword.Checked Then
                bCheckDBPassword = True
            Else
                bCheckDBPassword = VerifyPassword(txtDBPassword.Text, txtDBPasswordVerify.Text, ERR_DB_PASSWORD_NO_MATCH)
            End If


            If True = bCheckDBPassword Then
                ' check user workgroup PW
                If False = chkUseWkgrpSecurity.Checked Then
                    bCheckWkgrpPassword = True
                Else
                    bCheckWkgrpPassword = VerifyPassword(txtDBUserPassword.Text, txtDBUserPasswordVerify.Text, ERR_DB_USER_PASSWORD_NO_MATCH)
                End If
            End If

            If True = bCheckDBPassword And True = bCheckWkgrpPassword Then
                ' Only the first box of each password pair is saved. CheckDAO is saved too, so the
                ' startup DAO check state stays with the settings.
                MSARC.IniWrite(txtSourceFilename.Text, txtAltFilenamePrefix.Text, txtDestinationFolder.Text, chkDeleteLockFile.Checked, chkDateOnPrefix.Checked, chkCreateBkupAfter.Checked, chkCreateZipAfter.Checked, chkUseDBPassword.Checked,
                               txtDBPassword.Text, chkUseWkgrpSecurity.Checked, txtDBUsername.Text, txtDBUserPassword.Text, txtWkgrpInfoFile.Text, CheckDAO)

                IniSettingsSave = True
                Dirty = False
            End If
        Catch ex As Exception
            ShowErrorEx(ex, "Error in IniSettingsSave()", True, True, False)
        Finally
            MSARC = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Resets every settings control to its default (backup-after on, everything else off or empty)
    ''' and can optionally forget the INI file. Assigning the controls raises DirtyTrue, so Dirty is
    ''' cleared last. UseDBPassword and UseWkgrpSecurity are called directly because setting Checked
    ''' to the value it already has raises no CheckedChanged event. Without these calls, the enabled
    ''' state of the dependent fields could be left out of step.
    ''' </summary>
    Private Sub IniSettingsClear(Optional ByVal bResetIniFilename As Boolean = False)
        If True = bResetIniFilename Then IniFilename = ""
        txtSourceFilename.Text = ""
        txtAltFilenamePrefix.Text = ""
        txtDestinationFolder.Text = ""
        chkDeleteLockFile.Checked = False
        chkDateOnPrefix.Checked = False
        chkCreateBkupAfter.Checked = True
        chkCreateZipAfter.Checked = False
        chkUseWkgrpSecurity.Checked = False
        txtDBUsername.Text = ""
        txtDBUserPassword.Text = ""
        txtDBUserPasswordVerify.Text = ""
        txtWkgrpInfoFile.Text = ""
        chkUseDBPassword.Checked = False
        txtDBPassword.Text = ""
        txtDBPasswordVerify.Text = ""    ' defaults
        CheckDAO = True

        UseDBPassword()
        UseWkgrpSecurity()
        Dirty = False
    End Sub

    ''' <summary>
    ''' Reads IniFilename into the form and then warns about problems with the loaded paths. The
    ''' title shows the INI file name, and the controls are cleared first, so fields that IniRead
    ''' leaves alone keep their defaults. The controls are passed straight to IniRead, which is how
    ''' the loaded values reach them. If the source, destination and workgroup paths are all empty,
    ''' one error is shown instead of the individual checks. Any exception is reported and the form
    ''' is reset with the INI file forgotten.
    ''' </summary>
    Private Sub IniSettingsLoad()
        Dim MSARC As New MsAccessRepairCompactDB(IniFilename)

        Try
            Me.Text = SSUtils.GetAppNameAndVersion(False) & ", " & Path.GetFileName(IniFilename)
            LogFileWrite("*****  Using INI file: " & Bracketed(IniFilename), True, True, True, True, "", True, False)
            IniSettingsClear()

            MSARC.IniRead(txtSourceFilename.Text, txtAltFilenamePrefix.Text, txtDestinationFolder.Text, chkDeleteLockFile.Checked, chkDateOnPrefix.Checked, chkCreateBkupAfter.Checked, chkCreateZipAfter.Checked, chkUseDBPassword.Checked,
                               txtDBPassword.Text, txtDBPasswordVerify.Text, chkUseWkgrpSecurity.Checked, txtDBUsername.Text, txtDBUserPassword.Text, txtDBUserPasswordVerify.Text, txtWkgrpInfoFile.Text, CheckDAO)

            ' Remove the mapped network drive prefix (if it exists) and replace it with the UNC path.  
            ' This is crucial for running this application under a different account
            If "" = txtSourceFilename.Text And "" = txtDestinationFolder.Text And "" = txtWkgrpInfoFile.Text Then
                ShowError(ERR_ALL_FILES_EMPTY, True, False, False, MsgBoxStyle.Critical)
            Else
                ' The check results are ignored here, so these calls only warn about the loaded
                ' settings. The run handler repeats the same checks and acts on their results.
                MsAccessRepairCompactDB.CheckSourceFile(txtSourceFilename.Text, txtAltFilenamePrefix.Text, True)
                MsAccessRepairCompactDB.CheckSourceFileLDB(txtSourceFilename.Text, chkDeleteLockFile.Checked, True)
                MsAccessRepairCompactDB.CheckDestinationFolder(txtDestinationFolder.Text, True)

                If True = chkUseWkgrpSecurity.Checked Then MsAccessRepairCompactDB.CheckWkgrpInfoFile(txtWkgrpInfoFile.Text, True)
            End If
        Catch ex As Exception
            ShowErrorEx(ex, "Error in IniSettingsLoad()", True, True, False)
            IniSettingsClear(True)
        Finally
            MSARC = Nothing
            ' Filling the controls fires the change handlers, so Dirty is reset here on every
            ' path.
            Dirty = False
        End Try
    End Sub

    ''' <summary>
    ''' Startup order matters here. The command line can name an INI file and request VirtualUI, so
    ''' it is read before IniSettingsLoad. The JRO check comes next, and the DAO check runs only if
    ''' the loaded settings still ask for it, after which CheckDAO is cleared.
    ''' </summary>
    Private Sub frmMsAccessRepairCompact_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Console.WriteLine("MSARC ProgramData Folder: " & GetDataDir())

        MsAccessRepairCompactDB.GetIniFilenameFromCL(IniFilename, UseVirtualUI)
        If UseVirtualUI Then ThinfinityVirtualUI.CheckVirtualUI(True)

        IniSettingsLoad()
        CheckJRO(True, False, False)

        If CheckDAO Then
            SSUtilsADO.CheckDAO(True, False, False)
            CheckDAO = False
        End If
    End Sub

    ''' <summary>
    ''' Puts keyboard focus on the run button as soon as the form appears.
    ''' </summary>
    Private Sub frmMsAccessRepairCompact_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        btnRepairCompactDB.Focus()
    End Sub

    ''' <summary>
    ''' Shared change handler for every settings control. Any edit marks the settings unsaved,
    ''' including edits made by code while loading or clearing.
    ''' </summary>
    Private Sub DirtyTrue(sender As Object, e As EventArgs) Handles txtSourceFilename.TextChanged, txtAltFilenamePrefix.TextChanged, txtDestinationFolder.TextChanged,
            chkDeleteLockFile.CheckedChanged, chkDateOnPrefix.CheckedChanged, chkCreateBkupAfter.CheckedChanged, chkCreateZipAfter.CheckedChanged, chkUseDBPassword.CheckedChanged,
            txtDBPassword.TextChanged, txtDBPasswordVerify.TextChanged, chkUseWkgrpSecurity.CheckedChanged, txtDBUsername.TextChanged, txtDBUserPassword.TextChanged,
            txtDBUserPasswordVerify.TextChanged, txtWkgrpInfoFile.TextChanged
        Dirty = True
    End Sub

    ''' <summary>
    ''' Returns the answer the caller should act on. When nothing is unsaved, it returns Yes without
    ''' asking. Cancel means stay put, and No means continue without saving. Yes saves, and turns
    ''' into Cancel if the save fails or its file dialog is cancelled, so callers never discard
    ''' changes the user chose to keep. Other results pass through unchanged.
    ''' </summary>
    Private Function SaveOnDirty(ByVal sMsg As String, Optional ByVal nStyle As MsgBoxStyle = MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question) As MsgBoxResult
        Dim Ret As MsgBoxResult = MsgBoxResult.Yes

        If True = Dirty Then
            Ret = MsgBox(sMsg, nStyle)

            Select Case Ret
                Case MsgBoxResult.Cancel
                Case MsgBoxResult.Yes
                    If False = IniSettingsSave() Then Ret = MsgBoxResult.Cancel
                Case MsgBoxResult.No
                Case Else
            End Select
        End If

        SaveOnDirty = Ret
    End Function

    ''' <summary>
    ''' Runs one backup and compact using the settings as shown on the form, which may differ from
    ''' the INI file. The form is disabled with a wait cursor while it runs, and each setting is
    ''' logged. The checks are nested so the first failure stops the rest, in this order: source
    ''' file, lock file, destination folder, DB password, then workgroup user name, password and
    ''' information file. Each Check function signals success with 0.
    ''' </summary>
    Private Sub mnFileRC_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnFileRC.Click, btnRepairCompactDB.Click
        Dim sFilename1 As String = ""
        Dim sFilename2 As String = ""
        Dim sZipFilename As String = ""
        Dim bShowMessages As Boolean = True

        Me.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        ' Bound to the current IniFilename, which is empty when nothing has been saved yet.
        Dim MSARC As New MsAccessRepairCompactDB(IniFilename)

        LogFileWrite("Source Filename: [" & txtSourceFilename.Text & "]", True, True, True, True, "", True, False)
        LogFileWrite("Destination Folder: [" & txtDestinationFolder.Text & "]", True, True, True, True, "", True, False)
        If "" <> txtAltFilenamePrefix.Text Then LogFileWrite("Alternate Filename Prefix: [" & txtAltFilenamePrefix.Text & "]", True, True, True, True, "", True, False)
        LogFileWrite("Delete Lock File: " & chkDeleteLockFile.Checked, True, True, True, True, "", True, False)
        LogFileWrite("Date on Prefix: " & chkDateOnPrefix.Checked, True, True, True, True, "", True, False)
        LogFileWrite("Create Backup After: " & chkCreateBkupAfter.Checked, True, True, True, True, "", True, False)
        LogFileWrite("Create ZIP After: " & chkCreateZipAfter.Checked, True, True, True, True, "", True, False)
        LogFileWrite("Use DB Password: " & chkUseDBPassword.Checked, True, True, True, True, "", True, False)
        LogFileWrite("Use Workgroup Security: " & chkUseWkgrpSecurity.Checked, True, True, True, True, "", True, False)
        LogFileWrite("UseVirtualUI: " & UseVirtualUI, True, True, True, True, "", True, False)
        If chkUseWkgrpSecurity.Checked Then LogFileWrite("Workgroup Information File: [" & txtWkgrpInfoFile.Text & "]", True, True, True, True, "", True, False)

        ' Perform some basic checks before continuing
        If 0 = MsAccessRepairCompactDB.CheckSourceFile(txtSourceFilename.Text, txtAltFilenamePrefix.Text, bShowMessages) Then
            If 0 = MsAccessRepairCompactDB.CheckSourceFileLDB(txtSourceFilename.Text, chkDeleteLockFile.Checked, bShowMessages) Then
                If 0 = MsAccessRepairCompactDB.CheckDestinationFolder(txtDestinationFolder.Text, bShowMessages) Then
                    ' NOTE: the checked perms are "adequate" for backup
                    If False = chkUseDBPassword.Checked OrElse True = VerifyPassword(txtDBPassword.Text, txtDBPasswordVerify.Text, ERR_DB_PASSWORD_NO_MATCH) Then
                        Dim bContinue As Boolean = True

                        ' The workgroup checks stop at the first failure, and each failing check
                        ' has already shown its own message.
                        If True = chkUseWkgrpSecurity.Checked Then
                            If False = CheckDBUsername(bShowMessages) Then
                                bContinue = False
                            ElseIf False = VerifyPassword(txtDBUserPassword.Text, txtDBUserPasswordVerify.Text, ERR_DB_USER_PASSWORD_NO_MATCH) Then
                                bContinue = False
                            ElseIf 0 <> MsAccessRepairCompactDB.CheckWkgrpInfoFile(txtWkgrpInfoFile.Text, bShowMessages) Then
                                bContinue = False
                            End If
                        End If


                        ' AndAlso keeps BackupAndCompactDB from running after a failed workgroup
                        ' check. The result message is shown only when it returns True.
                        If True = bContinue AndAlso True = MSARC.BackupAndCompactDB(txtSourceFilename.Text, txtDestinationFolder.Text, chkCreateBkupAfter.Checked, chkCreateZipAfter.Checked, chkUseDBPassword.Checked,
                                               txtDBPassword.Text, chkUseWkgrpSecurity.Checked, txtWkgrpInfoFile.Text, txtDBUsername.Text, txtDBUserPassword.Text,
                                               sFilename1, sFilename2, sZipFilename, chkDateOnPrefix.Checked, bShowMessages) Then
                            ' sFilename1, sFilename2 and sZipFilename start out empty and are
                            ' handed on to the result message as BackupAndCompactDB left them.
                            ShowRepairCompactMsg(sFilename1, sFilename2, sZipFilename, bShowMessages)
                        End If
                    End If
                End If
            End If
        End If

        ' Reached on every path through the checks, because each failure simply falls through to
        ' here.
        Me.Cursor = Cursors.Default
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' True when the user chose Cancel, or when a save they asked for failed. False when closing
    ''' may go ahead, including when nothing is unsaved.
    ''' </summary>
    Private Function CancelCloseForm() As Boolean
        CancelCloseForm = MsgBoxResult.Cancel = SaveOnDirty(MSG_SETTINGS_SAVE_EXIT)
    End Function


    ''' <summary>
    ''' Covers every way of closing, including btnExit and the window's close box.
    ''' </summary>
    Private Sub frmMsAccessRepairCompact_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        e.Cancel = CancelCloseForm()
    End Sub

    Private Sub mnFileExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnFileExit.Click
        ' Dirty is cleared once answered, so FormClosing doesn't ask again.
        If Not CancelCloseForm() Then
            Dirty = False
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Relies on FormClosing for the unsaved-changes prompt.
    ''' </summary>
    Private Sub btnExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Clears only after any save the user wanted has succeeded. Clearing also forgets the INI
    ''' file, so the next save asks for a new file name.
    ''' </summary>
    Private Sub mnSettingsClearAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnSettingsClearAll.Click
        If MsgBoxResult.Cancel = SaveOnDirty(MSG_SETTINGS_SAVE_CLEAR) Then Exit Sub
        IniSettingsClear(True)
    End Sub

    Private Sub mnSettingsOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnSettingsOpen.Click
        If MsgBoxResult.Cancel = SaveOnDirty(MSG_SETTINGS_SAVE_OPEN) Then Exit Sub
        ' The unsaved-changes prompt comes first, so the old settings can still be written to the
        ' old file. IniFilename is handed to the dialog, and the settings are reloaded only on OK.
        If DialogResult.OK = OpenFile(ofdSource, GetDataDir(), IniFilename, "*.ini", "INI Settings Files (*.ini)|*.ini", "Error in btnSettingsOpen_Click()", "", True) Then IniSettingsLoad()
    End Sub

    Private Sub mnSettingsSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnSettingsSave.Click
        ' Reloading after a successful save refreshes the title, reruns the path checks and leaves
        ' Dirty False.
        If True = IniSettingsSave() Then IniSettingsLoad()
    End Sub

    ''' <summary>
    ''' IniSettingsSave writes to whatever IniFilename holds, so the new name is put there first. If
    ''' the save fails, the old name is restored, so the form keeps pointing at the last file
    ''' actually written. For example, saving nightly.ini as weekly.ini with mismatched passwords
    ''' leaves nightly.ini as the current file.
    ''' </summary>
    Private Sub mnSettingsSaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnSettingsSaveAs.Click
        Dim sSrcFilename As String = IniFilename
        Dim sDestFilename As String = IniFilename

        If DialogResult.OK = SaveFile(sfdINI, GetDataDir(), sDestFilename, "*.ini", "INI Settings Files (*.ini)|*.ini", False, "Error in btnSettingsSaveAs_Click()", "", True) Then
            IniFilename = sDestFilename

            If False = IniSettingsSave() Then
                IniFilename = sSrcFilename
            Else
                IniFilename = sDestFilename
                IniSettingsLoad()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates two desktop shortcuts, one for this program and one for the console executable, each
    ''' passing /ini= with just the INI file name. The shortcut names and descriptions embed the INI
    ''' file name, so each INI file gets its own pair. The console path is this executable's path
    ''' with the file name swapped, so the console is expected in the same folder. The ", 0" suffix
    ''' selects the first icon in each executable.
    ''' </summary>
    Private Sub mnSettingsCreateDesktopShortcuts_Click(sender As Object, e As EventArgs) Handles mnSettingsCreateDesktopShortcuts.Click
        Dim sShortcutNames As String = ""

        If "" = IniFilename Then
            MsgBox(ERR_INI_FILENAME_EMPTY)
        Else
            Try
                Dim sAppShortcutName As String = My.Application.Info.ProductName & " Application " & Path.GetFileName(IniFilename)
                Dim sConsoleShortcutName As String = My.Application.Info.ProductName & " Console " & Path.GetFileName(IniFilename)
                Dim sDescrApp As String = My.Application.Info.CompanyName & ": " & My.Application.Info.Title & " Using " & Path.GetFileName(IniFilename)
                Dim sDescrConsole As String = My.Application.Info.CompanyName & ": " & My.Application.Info.Title.Replace("Application", "Console") & " Using " & Path.GetFileName(IniFilename)
                Dim sAppFullPath As String = SSUtils.GetAppFullPath()
                Dim sConsoleFullPath As String = SSUtils.GetAppFullPath().Replace("MsAccessRepairCompact.exe", "MsAccessRepairCompactConsole.exe")
                Dim sWorkDir As String = Path.GetDirectoryName(SSUtils.GetAppFullPath())
                Dim sAppIcon As String = sAppFullPath & ", 0"
                Dim sConsoleIcon As String = sConsoleFullPath & ", 0"
                Dim sCL As String = "/ini=""" & Path.GetFileName(IniFilename) & """"

                ' sShortcutNames names the shortcut currently being created, so a failure message
                ' points at the one that failed. After both are created, it lists both.
                sShortcutNames = vbCrLf & vbCrLf & "[" & sAppShortcutName & "]"
                CreateShortCutOnDesktop(sAppShortcutName, sDescrApp, sAppFullPath, sWorkDir, sAppIcon, "", 1, sCL)

                sShortcutNames = vbCrLf & vbCrLf & "[" & sConsoleShortcutName & "]"
                CreateShortCutOnDesktop(sConsoleShortcutName, sDescrConsole, sConsoleFullPath, sWorkDir, sConsoleIcon, "", 1, sCL)


                sShortcutNames = vbCrLf & vbCrLf & "[" & sAppShortcutName & "]" & vbCrLf & "[" & sConsoleShortcutName & "]"
                MsgBox(MSG_DESKTOP_SHORCUTS_SUCCESS & sShortcutNames, vbInformation)
            Catch ex As Exception
                ShowErrorEx(ex, MSG_DESKTOP_SHORCUTS_FAIL & sShortcutNames, True, False, False)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Builds the same console command the console shortcut uses: the quoted path of this program
    ''' with the console executable's name swapped in, followed by /ini= and the INI file name only,
    ''' e.g. "...\MsAccessRepairCompactConsole.exe" /ini="nightly.ini".
    ''' </summary>
    Private Sub mnSettingsCopyConsoleCL_Click(sender As Object, e As EventArgs) Handles mnSettingsCopyConsoleCL.Click
        Dim sCL As String = ""

        If "" = IniFilename Then
            MsgBox(ERR_INI_FILENAME_EMPTY)
        Else
            sCL = """" & SSUtils.GetAppFullPath() & """ /ini=""" & Path.GetFileName(IniFilename) & """"
            sCL = sCL.Replace("MsAccessRepairCompact.exe", "MsAccessRepairCompactConsole.exe")

            Clipboard.Clear()
            ' The True argument keeps the text on the clipboard after this program exits.
            Clipboard.SetDataObject(sCL, True)

            MsgBox(MSG_CL_COPY_CONSOLE & vbNewLine & vbNewLine & sCL)
        End If
    End Sub

    ''' <summary>
    ''' Collects the account, start time and task details through the TaskSchedulerEntry dialog,
    ''' then registers a daily task that runs the console executable with this INI file. The dialog
    ''' is prefilled with the current user, machine, SID and time. Its task name and description are
    ''' locked to values derived from the INI file.
    ''' </summary>
    Private Sub mnSettingsCreateTaskSchedulerImportFile_Click(sender As Object, e As EventArgs) Handles mnSettingsCreateTaskSchedulerImportFile.Click
        Dim sFilename As String = ""
        Dim sFilename2 As String = ""

        If "" = IniFilename Then
            MsgBox(ERR_INI_FILENAME_EMPTY)
        Else
            ' Strips the data folder from the INI path, so the task name and argument hold a name
            ' relative to it. For example, with a data folder of D:\Data, D:\Data\nightly.ini
            ' becomes nightly.ini and the task is named "MSARC nightly.ini". An INI file stored
            ' outside the data folder keeps its full path.
            sFilename2 = IniFilename.Replace(GetDataDir() & Path.DirectorySeparatorChar, "")
            Dim oTaskSchedulerEntry As New TaskSchedulerEntry

            Try
                Dim sUsername As String
                Dim sPassword As String
                Dim sUserID As String
                Dim dtStartTime As Date
                Dim sStartTime As String
                Dim sDateCreated As String
                Dim sMsacCL As String
                Dim sMachineName As String
                Dim sTaskName As String
                Dim sTaskDescr As String
                Dim sTaskWorkDir As String
                Dim sTaskArguments As String

                ' init the form
                oTaskSchedulerEntry.Username = GetUserName(True)
                oTaskSchedulerEntry.MachineName = Environment.MachineName
                oTaskSchedulerEntry.UserID = GetUserSID()
                oTaskSchedulerEntry.StartTime = Date.Now
                oTaskSchedulerEntry.TaskName = "MSARC " & sFilename2
                oTaskSchedulerEntry.TaskDescription = "MSARC Console backup using " & Bracketed(sFilename2) & "."
                oTaskSchedulerEntry.AllowTaskName = False
                oTaskSchedulerEntry.AllowTaskDescription = False

                If DialogResult.OK = oTaskSchedulerEntry.ShowDialog() Then
                    sUsername = oTaskSchedulerEntry.Username
                    sPassword = oTaskSchedulerEntry.Password
                    sUserID = oTaskSchedulerEntry.UserID
                    dtStartTime = oTaskSchedulerEntry.StartTime
                    ' The literal T joins the date and time parts, and the seconds of the start
                    ' time are fixed at 00.
                    sStartTime = dtStartTime.ToString("yyyy-MM-ddTHH:mm:00")        ' 2015-10-01T00:00:00
                    sDateCreated = Date.Now.ToString("yyyy-MM-ddTHH:mm:ss.0000000")    ' 2015-09-01T08:45:04.851488 
                    ' The task runs the console executable from this program's own folder.
                    sMsacCL = GetAppDir() & Path.DirectorySeparatorChar & "MsAccessRepairCompactConsole.exe"
                    sMachineName = oTaskSchedulerEntry.MachineName
                    sTaskName = oTaskSchedulerEntry.TaskName
                    sTaskDescr = oTaskSchedulerEntry.TaskDescription

                    sFilename = SSUtils.GetAppFullPath().Replace("MsAccessRepairCompact.exe", IniFilename.Replace("ini", "xml"))
                    XML_TS_FULL.Replace(XML_TS_DATE_CREATE, sDateCreated).Replace(XML_TS_MACHINE_NAME, sMachineName).Replace(XML_TS_USER_NAME, sUsername).
                        Replace(XML_TS_USERID, sUserID).Replace(XML_TS_URI, sTaskName).Replace(XML_TS_DESC, sTaskDescr).Replace(XML_TS_DATE_START, sStartTime).
                        Replace(XML_TS_MSARC_CL, sMsacCL).Replace(XML_TS_MSARC_INI_FILENAME, sFilename2)

                    ' Create the Task Scheduler Task
                    sTaskWorkDir = SSUtilsForms.GetAppFullPath().Replace("MsAccessRepairCompact.exe", "")
                    ' The argument carries the same relative or full INI name that the task name
                    ' uses.
                    sTaskArguments = "/ini=""" & sFilename2 & """"

                    ' Registers the task with an exec action, a daily trigger, a password logon
                    ' and new instances ignored while one is running. Create-or-update means that
                    ' rerunning this for the same task name replaces the existing task.
                    SSUtilsTaskScheduler.TaskSchedulerCreate(sUsername, sPassword, sMachineName, sTaskName, sTaskDescr, dtStartTime, sMsacCL, sTaskWorkDir, sTaskArguments, 1, "\", True,
                                                             TaskScheduler._TASK_ACTION_TYPE.TASK_ACTION_EXEC, TaskScheduler._TASK_LOGON_TYPE.TASK_LOGON_PASSWORD,
                                                             TaskScheduler._TASK_TRIGGER_TYPE2.TASK_TRIGGER_DAILY, TaskScheduler._TASK_INSTANCES_POLICY.TASK_INSTANCES_IGNORE_NEW,
                                                             TaskScheduler._TASK_CREATION.TASK_CREATE_OR_UPDATE, TaskScheduler._TASK_LOGON_TYPE.TASK_LOGON_INTERACTIVE_TOKEN_OR_PASSWORD,
                                                             True, False, False)
                End If    ' task scheduler dialog result OK
            Catch ex As Exception
                ShowErrorEx(ex, MSG_TASK_SCHEDULER_IMPORT_FILE_FAIL & sFilename, True, False, False)
            End Try

            ' Reached whether or not the task was created, because exceptions are caught above.
            oTaskSchedulerEntry.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Opens the application log with the default viewer, or shows the expected path when the file
    ''' does not exist.
    ''' </summary>
    Private Sub mnLogFilesApplicationLog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnLogFilesApplicationLog.Click
        Dim sLogFilename As String = SSUtils.GetAppLogFilename(False, False)

        If True = File.Exists(sLogFilename) Then
            OpenLocFile(sLogFilename)
        Else
            ShowError(ERR_LOG_FILE_APP & vbCrLf & vbCrLf & "Filename:" & vbCrLf & "[" & sLogFilename & "]", True, False, False, MsgBoxStyle.Critical)
        End If
    End Sub

    ''' <summary>
    ''' The console log path comes from a MsAccessRepairCompactDB bound to the current IniFilename,
    ''' not from SSUtils like the application log.
    ''' </summary>
    Private Sub mnLogFilesConsoleLog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnLogFilesConsoleLog.Click
        Dim sLogFilename As String
        Dim Msarc As New MsAccessRepairCompactDB(IniFilename)

        sLogFilename = Msarc.GetAppLogFilename(False)

        If True = File.Exists(sLogFilename) Then
            OpenLocFile(sLogFilename)
        Else
            ShowError(ERR_LOG_FILE_CON & vbCrLf & vbCrLf & "Filename:" & vbCrLf & "[" & sLogFilename & "]", True, False, False, MsgBoxStyle.Critical)
        End If
    End Sub

    ''' <summary>
    ''' Both help documents are looked up as PDFs in the program's own folder.
    ''' </summary>
    Private Sub mnHelpUserGuide_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnHelpUserGuide.Click
        Dim sUserGuide As String = GetAppDir() & "\MsAccessRepairCompact_UserGuide.pdf"

        If File.Exists(sUserGuide) Then
            OpenLocFile(sUserGuide)
        Else
            ShowError(ERR_DOC_MSARC_USERGUIDE & vbCrLf & vbCrLf & "Filename:" & vbCrLf & "[" & sUserGuide & "]", True, False, False, MsgBoxStyle.Critical)
        End If
    End Sub

    Private Sub mnHelpReleaseNotes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnHelpReleaseNotes.Click
        Dim sReleaseNotes As String = GetAppDir() & "\MsAccessRepairCompact_ReleaseNotes.pdf"

        If File.Exists(sReleaseNotes) Then
            OpenLocFile(sReleaseNotes)
        Else
            ShowError(ERR_DOC_MSARC_RELEASENOTES & vbCrLf & vbCrLf & "Filename:" & vbCrLf & "[" & sReleaseNotes & "]", True, False, False, MsgBoxStyle.Critical)
        End If
    End Sub

    Private Sub mnHelpAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnHelpAbout.Click
        MsAccessRepairCompactAboutBox.ShowDialog()
    End Sub

    ''' <summary>
    ''' CheckDAO returns 0 when the check passes, and the confirmation is shown only then.
    ''' </summary>
    Private Sub mnuHelpCheckForAccess2007_Click(sender As Object, e As EventArgs) Handles mnuHelpCheckForAccess2007.Click
        If 0 = SSUtilsADO.CheckDAO(True, False, False) Then ShowError("Access 2007 or greater is installed correctly and can be used by MSARC!", True, False, True, MsgBoxStyle.Information)
    End Sub
End Class
