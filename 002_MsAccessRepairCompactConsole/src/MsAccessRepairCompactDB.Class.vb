' Checks the inputs of an Access repair-and-compact run and then carries it out. The Shared Check
' methods test the source database, its lock file, the workgroup information file and the backup
' folder. BackupAndCompactDB copies the database into the backup folder, repairs and compacts it
' in place, and can also write a second copy and a zip. The Check methods return 0 when the input
' is usable, -1 for most problems they detect, and Err.Number when they catch an exception, and
' CheckSourceFile can also return 9. Messages go through SSUtils.ShowError or ShowErrorEx with the
' caller's bShowMsg flag. GetIniFilenameFromCL works out the INI name that the constructor
' expects.
Imports Microsoft.Win32
Imports System.Resources
Imports System.IO

''' <summary>
''' The constructor is the only instance member. It hands the INI filename to the MSARCIni base.
''' Every other method is Shared and can be called without an instance.
''' </summary>
Public Class MsAccessRepairCompactDB
    Inherits MSARCIni

#Region "++++++++++++++    Private Constants    ++++++++++++++"
    '* Private Constants
    '-- Error Messages
    Private Const ERR_INVALID_SRC_FILE = "An invalid Source File has been provided.  Please select a valid Source File."
    Private Const ERR_SRC_FILE_BLANK = "The Source File cannot be blank.  Please select a valid Source File."
    ''' <summary>
    ''' Used when the source file is missing and no Alternate Filename Prefix was given.
    ''' </summary>
    Private Const ERR_SRC_FILE_NO_EXIST1 = "The Source File previously selected does not exist anymore.  Please select a valid Source File."
    ''' <summary>
    ''' Used when the source file is missing and the prefix search also matches no .mdb file.
    ''' </summary>
    Private Const ERR_SRC_FILE_NO_EXIST2 = "The Source File does not exist and neither does one based on the Alternate Filename Prefix.  Please select a valid Source File."
    ''' <summary>
    ''' Used by CheckSourceFileLDB when a lock file exists and deleting lock files is not enabled.
    ''' </summary>
    Private Const ERR_SRC_FILE_OPEN = "The Source File is open.  " &
                                      "Please have all users exit the DB, or restart the computer/server.  " &
                                      "Repair & Compact Database cannot be run."
    ''' <summary>
    ''' Used when DeleteLockFile is enabled but File.Delete on the lock file throws.
    ''' </summary>
    Private Const ERR_LOCK_FILE_LOCKED = "Setting DeleteLockFile is enabled, but it is still locked.  " &
                                      "Please have all users exit the DB, or restart the computer/server.  " &
                                      "Repair & Compact Database cannot be run."
    Private Const ERR_WGI_FILE_NO_EXIST = "The Workgroup Information File does not exist.  " &
                                          "Please select a valid file, or disable the Use Workgroup Security option."
    ''' <summary>
    ''' The folder path is appended after this text when the message is shown.
    ''' </summary>
    Private Const ERR_BKUP_FOLDER_NO_EXIST = "The Backup Folder provided, either does not exist, or is not accessible from this computer:"
    '-- Messages
    Private Const MSG_ALT_FILE_FOUND = "The original filename was not found, but one was found based on the Alternate Filename Prefix.  " &
                                       "Please verify this manually."

    ''' <summary>
    ''' Reported through ShowError even though it is a notice, and the check still returns 0.
    ''' </summary>
    Private Const MSG_LOCK_FILE_DELETED = "An unlocked lock file was present and it was deleted."

    '--> Common Const Values
    Public Const S_GUI = "Application"
    Public Const S_CON = "Console"
    '-- INI file Constants
    Public Const MSARC_INI = "MsAccessRepairCompact.INI"
    '-- Commandline Constants
    Public Const MSARC_GUI = "MsAccessRepairCompact"
    Public Const MSARC_GUI_EXE = "MsAccessRepairCompact.exe"
    Public Const MSARC_CON = "MsAccessRepairCompactConsole"
    Public Const MSARC_CON_EXE = "MsAccessRepairCompactConsole.exe"
    ''' <summary>
    ''' Command-line key that GetIniFilenameFromCL reads to find the INI filename.
    ''' </summary>
    Public Const MSARC_EXT_INI = "ini"
    ''' <summary>
    ''' Command-line key for the VirtualUI switch. Only the value "1" turns it on.
    ''' </summary>
    Public Const MSARC_USEVIRTUALUI = "UseVirtualUI"
    '-- Command Line Constants
    Public Const MSARC_EXT_XML = "xml"
    '-- Program Copyrights & Libraries Used
    Public Const SHARP_ZIP_LIB = "File compression by SharpZipLib: http://www.SharpZipLib.com"
    Public Const FAST_ICON_LIB = "Icons by FastIcon.com: http://www.FastIcon.com"
    Public Const LARRY_REBICH_LIB = "Function Library by Larry Rebich: http://www.buygold.net"
    ''' <summary>
    ''' Joins the three credit lines with CRLF so they show as one block of three lines.
    ''' </summary>
    Public Const LIBRARY_REFERENCES = FAST_ICON_LIB & vbCrLf &
                                      SHARP_ZIP_LIB & vbCrLf &
                                      LARRY_REBICH_LIB
    ''' <summary>
    ''' A resource key, not message text. The constructor looks it up in the "en-US" resources to
    ''' get the exception message.
    ''' </summary>
    Public Const INVALID_INI_FILENAME = "INVALID_INI_FILENAME"
    Sub New(sIniFilename As String)
        ' MyBase.New must be the first statement, so the base class receives the filename before
        ' the blank check below runs.
        MyBase.New(sIniFilename)
        '* test for required parameters
        Dim rm = New System.Resources.ResourceManager("en-US", System.Reflection.Assembly.GetExecutingAssembly)
        ' VB string equality treats Nothing as "", so a Nothing filename throws here as well.
        If (sIniFilename = "") Then
            Throw New System.Exception(rm.GetString(INVALID_INI_FILENAME))
        End If
    End Sub 'New
#End Region

#Region "####################   GetIniFilenameFromCL   ####################"
    ''' <summary>
    ''' Reads name/value pairs from the command line into the two ByRef outputs. If the pairs cannot
    ''' be parsed, the code exits early: sFilename falls back to MSARC_INI and bUseVirtualUI keeps
    ''' the value the caller passed in.
    ''' </summary>
    Public Shared Sub GetIniFilenameFromCL(ByRef sFilename As String, ByRef bUseVirtualUI As Boolean)
        Dim Cl = New SSUtilsCLP(enumParseCommandLine.pclNone)
        Dim sValue = ""

        If (Cl.ParseCommandLinePairs() = False) Then
            sFilename = MSARC_INI
            Exit Sub
        End If
        ' If no ini pair is present, the default name is used with no directory.
        If (Cl.GetValue(MSARC_EXT_INI, sFilename) = False) Then
            sFilename = MSARC_INI
        Else
            ' Keeps only the file name part of the supplied value and places it in the data
            ' directory. For example, C:\x\site.ini becomes the data directory followed by
            ' \site.ini.
            sFilename = SSUtils.GetDataDir() & Path.DirectorySeparatorChar &
                        Path.GetFileName(sFilename)
        End If
        If (Cl.GetValue(MSARC_USEVIRTUALUI, sValue)) Then
            ' Only the exact string "1" enables VirtualUI. Values such as "true" or "yes" leave it
            ' False.
            bUseVirtualUI = (sValue = "1")
        Else
            bUseVirtualUI = False
        End If

    End Sub
#End Region

#Region "???????????   CheckSourceFile & CheckWkgrpInfoFile   ???????????"
    '========================================================================================
    Public Shared Function CheckSourceFile(ByRef sSrcFilename As String,
                                           sAltFilenamePrefix As String,
                                           Optional bShowMsg As Boolean = True) As Long
        '----------------------------------------------------------------------------------------
        Dim lMyRetVal As Long = 0
        ' The result is 0 when the file exists and -1 when the name is blank, or missing with no
        ' prefix. When the prefix search matches nothing, the result is FindOne's not-found code.
        ' When it finds a file, sSrcFilename is replaced through ByRef and the result is 9.
        Dim sSrcFileDirectory As String = ""
        '----------------------------------------------------------------------------------------
        '* test for valid filename
        Try
            ' Only checks that the path is well formed; the result is discarded. A blank name is
            ' reported as blank below.
            If sSrcFilename <> "" Then
                Dim sFileDrive As String = Path.GetFullPath(sSrcFilename)
            End If
        Catch xMyEx As Exception
            ' Reached when Path.GetFullPath throws, for example on illegal path characters.
            ' Nothing after this point runs.
            SSUtils.ShowError(
                ERR_INVALID_SRC_FILE & vbCrLf & vbCrLf &
                "Source Filename:" & vbCrLf &
                "[" & sSrcFilename & "]",
                bShowMsg)
            ' Inside a Catch, Err.Number holds the caught exception's VB error number, so the
            ' caller gets a non-zero code.
            CheckSourceFile = Err.Number
            Exit Function
        End Try
        '----------------------------------------------------------------------------------------
        Try
            ' File finder for the alternate-prefix search. osfInfo receives the matched file's
            ' details, including m_Name.
            Dim osFiles As New classFindFiles
            Dim osfInfo As New classFindFilesInfo
            '-- get Source file directory
            If sSrcFilename <> "" Then sSrcFileDirectory = Path.GetDirectoryName(sSrcFilename)
            '* test for file existence
            If (Not File.Exists(sSrcFilename)) Then
                ' A blank name lands here because File.Exists returns False for an empty path.
                If (sSrcFilename = "") Then
                    SSUtils.ShowError(
                        ERR_SRC_FILE_BLANK & vbCrLf & vbCrLf &
                        "Source Filename:" & vbCrLf &
                        "[" & sSrcFilename & "]",
                        bShowMsg,
                        False)
                    ' -1 stops the caller without trying the prefix search, because there is no
                    ' directory to search.
                    lMyRetVal = -1
                ElseIf (sAltFilenamePrefix = "") Then
                    ' With no prefix there is no fallback, so the missing file is final.
                    SSUtils.ShowError(
                        ERR_SRC_FILE_NO_EXIST1 & vbCrLf & vbCrLf &
                        "Source Filename:" & vbCrLf &
                        "[" & sSrcFilename & "]",
                        bShowMsg,
                        False)
                    lMyRetVal = -1
                Else
                    '-- use Alt Filename Prefix to find filename
                    lMyRetVal = osFiles.FindOne(sSrcFileDirectory,
                                                osfInfo,
                                                sAltFilenamePrefix & "*.mdb")
                    ' FindOne returns EX_FILE_NOT_FOUND (9) when nothing matches the prefix. Only
                    ' .mdb names are searched.
                    If (lMyRetVal = enumSSUtils.EX_FILE_NOT_FOUND) Then
                        '-- No file(s) found
                        SSUtils.ShowError(
                            ERR_SRC_FILE_NO_EXIST2 & vbCrLf & vbCrLf &
                            "Source Filename:" & vbCrLf &
                            "[" & sSrcFilename & "]",
                            bShowMsg,
                            False)
                    Else
                        '-- file(s) were found
                        '-- reset orig Source Filename with new one
                        sSrcFilename = sSrcFileDirectory & "\" & osfInfo.m_Name
                        '-- show error
                        SSUtils.ShowError(
                            MSG_ALT_FILE_FOUND & vbCrLf & vbCrLf &
                            "Source Filename:" & vbCrLf &
                            "[" & sSrcFilename & "]",
                            bShowMsg,
                            False)
                        ' The result is non-zero even though a file was found, so the substituted
                        ' name is reported for manual checking. For example, if D:\db\Sales.mdb is
                        ' missing and the prefix Sales_ matches Sales_2.mdb, sSrcFilename becomes
                        ' D:\db\Sales_2.mdb. The path is joined with a literal backslash.
                        lMyRetVal = 9
                    End If
                End If
            End If
        Catch xMyEx As Exception
            SSUtils.ShowErrorEx(xMyEx,
                "An error occurred in CheckSourceFile." & vbCrLf & vbCrLf &
                "Source Filename:" & vbCrLf &
                "[" & sSrcFilename & "]",
                bShowMsg)
            ' Any unexpected failure while searching or building the name ends up as its VB error
            ' number.
            lMyRetVal = Err.Number
        End Try
        '----------------------------------------------------------------------------------------
        CheckSourceFile = lMyRetVal
        '----------------------------------------------------------------------------------------
    End Function

    '========================================================================================
    Public Shared Function CheckWkgrpInfoFile(ByRef sWkgrpInfoFile As String,
                                              Optional bShowMsg As Boolean = True) As Long
        '----------------------------------------------------------------------------------------
        Dim lMyRetVal As Long = 0
        '----------------------------------------------------------------------------------------
        Try
            '* test for file existence
            If (Not File.Exists(sWkgrpInfoFile)) Then
                ' File.Exists returns False for a blank or Nothing name, so these also report a
                ' missing file and return -1. The ByRef argument is never modified.
                SSUtils.ShowError(
                    ERR_WGI_FILE_NO_EXIST & vbCrLf & vbCrLf &
                    "Workgroup Info Filename:" & vbCrLf &
                    "[" & sWkgrpInfoFile & "]",
                    bShowMsg,
                    False)
                ' -1 marks a missing workgroup file, as opposed to a positive Err.Number from the
                ' Catch below.
                lMyRetVal = -1
            End If
        Catch xMyEx As Exception
            SSUtils.ShowErrorEx(xMyEx,
                "An error occurred in CheckWkgrpInfoFile." & vbCrLf & vbCrLf &
                "Workgroup Info Filename:" & vbCrLf &
                "[" & sWkgrpInfoFile & "]",
                bShowMsg)
            lMyRetVal = Err.Number
        End Try
        '----------------------------------------------------------------------------------------
        CheckWkgrpInfoFile = lMyRetVal
    End Function

    '========================================================================================
    Public Shared Function CheckDestinationFolder(sDstFolder As String,
                                                  Optional bShowMsg As Boolean = True) As Long
        '----------------------------------------------------------------------------------------
        Dim lMyRetVal As Long = 0
        '----------------------------------------------------------------------------------------
        Try
            '* test for folder existence
            If (Not Directory.Exists(sDstFolder)) Then
                ' Directory.Exists also returns False when the caller lacks permission for the
                ' path, which is why the message says "or is not accessible".
                SSUtils.ShowError(
                    ERR_BKUP_FOLDER_NO_EXIST & vbCrLf & vbCrLf &
                    "Destination Filename:" & vbCrLf &
                    "[" & sDstFolder & "]",
                    bShowMsg)
                ' The destination is only tested for existence. Whether it is writable is not
                ' checked here.
                lMyRetVal = -1
            End If
        Catch xMyEx As Exception
            SSUtils.ShowErrorEx(xMyEx,
                "An error occurred in CheckDestinationFolder" & vbCrLf & vbCrLf &
                "Destination Filename:" & vbCrLf &
                "[" & sDstFolder & "]",
                bShowMsg)
            lMyRetVal = Err.Number
        End Try
        '----------------------------------------------------------------------------------------
        CheckDestinationFolder = lMyRetVal
        '----------------------------------------------------------------------------------------
    End Function
#End Region

#Region "------------    File now may be using ldb or laccdb  ------------"
    '========================================================================================
    Public Shared Function CheckSourceFileLDB(ByRef sSrcFilename As String,
                                              bDeleteLockFile As Boolean,
                                              Optional bShowMsg As Boolean = True) As Long
        '----------------------------------------------------------------------------------------
        Dim lMyRetVal As Long = 0
        ' Path of the lock file Access keeps next to an open database. It is built from the source
        ' name below.
        Dim sSrcLDBFilename As String = ""
        ' The source name must have an extension. For a bare name such as "Sales", GetExtension
        ' returns "" and Remove(0,1) throws, and because this line runs before the Try, the
        ' exception reaches the caller.
        Dim sMDBExt As String = Path.GetExtension(sSrcFilename).Remove(0, 1)
        '----------------------------------------------------------------------------------------
        Try
            '-- look for LDB on original filename
            sMDBExt = "." & IIf(sMDBExt.ToLower() = "mdb", "ldb", "laccdb")
            ' Replaces the database extension with the lock extension in the same folder. For
            ' example, D:\db\Sales.mdb gives D:\db\Sales.ldb, and D:\db\Sales.accdb gives
            ' D:\db\Sales.laccdb. Any extension other than mdb, in any case, maps to laccdb.
            sSrcLDBFilename = Path.GetDirectoryName(sSrcFilename) & "\" &
                              Path.GetFileNameWithoutExtension(sSrcFilename) &
                              sMDBExt
            ' A lock file is taken to mean the database may be open. If there is no lock file the
            ' check passes and returns 0.
            If (File.Exists(sSrcLDBFilename)) Then
                '-- lock file exists
                If (bDeleteLockFile) Then
                    '-- try deleting file & issue a notice if successful
                    Try
                        ' The delete fails while another process still holds the lock file. That
                        ' failure is caught just below and turned into -1.
                        File.Delete(sSrcLDBFilename)
                        ' A successful delete is reported as a notice, and the result stays 0 so
                        ' the run can continue.
                        SSUtils.ShowError(
                            MSG_LOCK_FILE_DELETED & vbCrLf & vbCrLf &
                            "Source Filename:" & vbCrLf &
                            "[" & sSrcLDBFilename & "]",
                            bShowMsg,
                            False)
                    Catch xMyEx As Exception
                        '-- show error as file is locked
                        SSUtils.ShowError(
                            ERR_LOCK_FILE_LOCKED & vbCrLf & vbCrLf &
                            "Source Filename:" & vbCrLf &
                            "[" & sSrcLDBFilename & "]",
                            bShowMsg,
                            False)
                        ' The lock is still held, so the run must not go ahead.
                        lMyRetVal = -1
                    End Try
                Else
                    '-- File is currently in use, and not configured to delete
                    SSUtils.ShowError(
                        ERR_SRC_FILE_OPEN & vbCrLf & vbCrLf &
                        "Source Filename:" & vbCrLf &
                        "[" & sSrcFilename & "]",
                        bShowMsg,
                        False)
                    ' Lock file present and deletion not allowed, so the database is treated as
                    ' open.
                    lMyRetVal = -1
                End If
            End If
        Catch xMyEx As Exception
            SSUtils.ShowErrorEx(xMyEx,
                "An error occurred in CheckSourceFileLDB." & vbCrLf & vbCrLf &
                "Source Filename:" & vbCrLf &
                "[" & sSrcFilename & "]",
                bShowMsg)
            ' Covers unexpected failures, for example in GetDirectoryName or File.Exists.
            lMyRetVal = Err.Number
        End Try
        '----------------------------------------------------------------------------------------
        CheckSourceFileLDB = lMyRetVal
        '----------------------------------------------------------------------------------------
    End Function
#End Region

#Region "@@@@@@@@@@@@   Application Log File   @@@@@@@@@@@@"
    ''' <summary>
    ''' Keeps only the directory of SSUtils' log path and adds the fixed name
    ''' MsAccessRepairCompactConsole.log. bUseDateStamp affects only the path SSUtils returns, and
    ''' only its directory is used here.
    ''' </summary>
    Public Shared Function GetAppLogFilename(Optional bUseDateStamp As Boolean = False) As String
        Dim sLogFilename As String
        sLogFilename = Path.GetDirectoryName(SSUtils.GetAppLogFilename(bUseDateStamp)) & "\" & "MsAccessRepairCompactConsole.log"
        GetAppLogFilename = sLogFilename
    End Function
#End Region

#Region "$$$$$$$$$$$$$   Backup & Compact DB   $$$$$$$$$$$$$"
    '========================================================================================
    Public Shared Function BackupAndCompactDB(ByVal sSrcFilename As String,
                                              ByVal sDstFolder As String,
                                              ByVal bCreateBkupAfter As Boolean,
                                              ByVal bCreateZipAfter As Boolean,
                                              ByVal bUseDBPassword As Boolean,
                                              ByVal sDBPassword As String,
                                              ByVal bUseWkgrpSecurity As Boolean,
                                              ByVal sWkgrpInfoFile As String,
                                              ByVal sDBUsername As String,
                                              ByVal sDBUserPassword As String,
                                              ByRef sFilename1 As String,
                                              ByRef sFilename2 As String,
                                              ByRef sZipFilename As String,
                                              ByVal bDateOnPrefix As Boolean,
                                              Optional bShowMsg As Boolean = True) As Boolean
        '----------------------------------------------------------------------------------------
        Dim lMyRetVal As Long
        ' Extensions of every file this run may write. The chosen base name is later used with
        ' each of them, for the database copy, .sss and .zip.
        Dim arBkupExts As New ArrayList
        ' Extension without its dot, for example "mdb" from Sales.mdb. As in CheckSourceFileLDB, a
        ' name with no extension makes Remove throw.
        Dim sMDBExt As String = Path.GetExtension(sSrcFilename).Remove(0, 1)
        ' Base name for all outputs, returned by FindHighestFilenameArr. The date stamp goes
        ' before the source name when bDateOnPrefix is True and after it otherwise.
        Dim sDstFilename As String
        '----------------------------------------------------------------------------------------
        '* file extensions for all backup files
        arBkupExts.Add(sMDBExt)
        ' .sss is added only when a copy of the compacted database will be written.
        If (bCreateBkupAfter) Then arBkupExts.Add("sss")
        ' .zip is added only when a zip will be created.
        If (bCreateZipAfter) Then arBkupExts.Add("zip")

        '* setup destination filename based on source filename
        sDstFilename = SSUtils.FindHighestFilenameArr(sDstFolder,
                                             IIf(bDateOnPrefix,
                                                 SSUtils.FmtFileDate("yyyyMMdd", "_", True) & Path.GetFileNameWithoutExtension(sSrcFilename),
                                                 Path.GetFileNameWithoutExtension(sSrcFilename) & SSUtils.FmtFileDate("yyyyMMdd", "_", False)),
                                             arBkupExts,
                                             bDateOnPrefix,
                                             "yyyyMMdd".Length)
        ' No usable base name means no files have been touched yet, so the run stops here.
        If (sDstFilename = "") Then
            '-- problem find new backup filename
            SSUtils.ShowError(
                        "Error creating output files. Process aborted!",
                        bShowMsg,
                        False)
            ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++       
            Return BackupAndCompactDB
            ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++       
        End If

        '* backup Source file
        sFilename1 = sDstFilename & "." & sMDBExt
        ' The backup must finish before the compact, because the compact rewrites sSrcFilename in
        ' place. Without this copy there would be nothing to restore if the compact failed.
        lMyRetVal = SSUtils.BackupFile(sSrcFilename, sDstFolder, sFilename1, sMDBExt, True, bShowMsg)
        If (lMyRetVal <> 0) Then
            ' The function's return variable was never assigned, so this returns False. All the
            ' early Returns in this function return False the same way.
            Return BackupAndCompactDB
        End If

        '* Repair & Compact DB
        lMyRetVal = SSUtilsADO.RepairCompactDB(sSrcFilename,
                                               bUseDBPassword,
                                               sDBPassword,
                                               bUseWkgrpSecurity,
                                               sWkgrpInfoFile,
                                               sDBUsername,
                                               sDBUserPassword,
                                               bShowMsg)
        ' A non-zero code from RepairCompactDB means the source file may be damaged, so the
        ' pre-compact copy is restored over it.
        If (lMyRetVal <> 0) Then
            '* restore the backup file after
            '*   RepairCompact fails
            If (SSUtils.RestoreFile(sFilename1, sSrcFilename) = 0) Then
                ' Logged only when RestoreFile returns 0.
                SSUtils.LogFileWrite("Filename1: [" & sFilename1 & "]")
                SSUtils.LogFileWrite("Restored backup file due to error: " & sFilename1)
            Else
                ' If the restore fails, the user is pointed to the backup copy because the source
                ' path may now hold a bad file.
                SSUtils.ShowError(
                     "Unable to restore backup file due to error." &
                     "  Original source file is still located at: " & vbCrLf & vbCrLf &
                     " [" & sFilename1 & "]",
                     bShowMsg,
                     False)
            End If
            If (bCreateZipAfter) Then
                ' Removes a zip with the chosen base name. File.Delete does not throw when the
                ' file is absent.
                File.Delete(sDstFilename & ".zip")
                SSUtils.LogFileWrite("Deleted unused zip file on fail: " & sDstFilename & ".zip")
            End If

            ' Returns False whether or not the restore succeeded.
            Return BackupAndCompactDB
            ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++       
        End If

        '* backup Compacted DB as a backup
        If (bCreateBkupAfter) Then
            ' sFilename2 and sZipFilename are ByRef and assigned only when their step runs.
            ' Otherwise they keep whatever the caller passed in.
            sFilename2 = sDstFilename & ".sss"
            ' Copies sSrcFilename, which at this point holds the compacted database, not the
            ' original.
            lMyRetVal = SSUtils.BackupFile(sSrcFilename, sDstFolder, sFilename2, "sss", True, bShowMsg)
            If (lMyRetVal <> 0) Then
                ' The compact has already succeeded, so a failure here returns False without
                ' restoring anything.
                Return BackupAndCompactDB
            End If
        End If
        '-- Create Zip file
        If (bCreateZipAfter) Then
            ' Starts at SUCCESS and is overwritten by the ZipFile result.
            Dim lMyZipRetVal As enumSSUtils = enumSSUtils.SUCCESS
            ' 1. Zip filename
            sZipFilename = sDstFilename & ".zip"
            ' The zip's full name is logged before the attempt so it appears in the log even if
            ' zipping fails.
            SSUtils.LogFileWrite("ZIP Filename: [" & sZipFilename & "]")
            ' 2. Add the new compacted Access file to ZIP file.       
            lMyZipRetVal = SSUtilsZip.ZipFile(sZipFilename, sSrcFilename, True, 9, False, bShowMsg, True)
            If (lMyZipRetVal <> enumSSUtils.SUCCESS) Then
                ' SSUtils.Errors converts the zip result code into the text placed in the message.
                SSUtils.ShowError(
                 "Unable to create ZIP file due to """ & SSUtils.Errors(lMyZipRetVal) & """ error:" & vbCrLf & vbCrLf &
                 "[" & sZipFilename & "]",
                 bShowMsg,
                 False)
                Return BackupAndCompactDB
            End If
        End If
        ' Reached only after the backup, the compact and every requested extra copy and zip have
        ' succeeded.
        Return True
    End Function
#End Region

End Class
