' Runs one unattended repair-and-compact pass on an Access database from the console. Main takes
' the INI path and the VirtualUI switch from the command line, loads every setting through IniRead
' and logs the non-secret ones. It then runs the source, lock-file, destination and workgroup
' checks before BackupAndCompactDB. Each check returns 0 on success and the chain is joined with
' AndAlso, so the first failure skips every later step. Both outcomes end with a timed pause so
' the console output can be read before Main returns.
Imports System.IO                        'for "Path"
Imports System.Reflection

Imports System.Threading

imports ADODB 'Import Preferred ADO library
imports ADOX 'Import Preferred ADOX library

Imports MsAccessRepairCompactConsole.SSUtils
Imports MsAccessRepairCompactConsole.SSUtilsADO

Module MsAccessRepairCompactConsole

	''' <summary>
	''' Appended after the final output on both the success path and the error path.
	''' </summary>
	Const MSG_DISPLAY_PRTSCRN As String = vbCrLf & vbCrLf & _
		"Please use Alt + Prnt Scrn to copy results to the clipboard."

	Sub Main()
		Dim bHasErrors As Boolean = False

		Dim sSrcFilename As String = ""
		Dim sAltFilenamePrefix As String = ""
		Dim sDstFolder As String = ""

		Dim bDeleteLockFile As Boolean = False
		Dim bDateOnPrefix As Boolean = False
		Dim bCreateBackupAfter As Boolean = False
		Dim bCreateZipAfter As Boolean = False

		Dim bUseDBPassword As Boolean = False
		Dim sDBPassword As String = ""
		Dim sDBPasswordVerify As String = ""
		Dim bUseWkgrpSecurity As Boolean = False
		Dim sWkgrpInfoFile As String = ""
		Dim sDBUsername As String = ""
		Dim sDBUserPassword As String = ""
		Dim sDBUserPasswordVerify As String = ""

		Dim sFilename1 As String = ""
		Dim sFilename2 As String = ""
		Dim sZipFilename As String = ""

		Dim bUseVirtualUI As Boolean = False

		Dim sINIFilename As String = ""

		Dim bCheckDAO As Boolean = False

		' Must run first: it supplies sINIFilename and bUseVirtualUI, and both the VirtualUI check
		' and the settings object below depend on them.
		MsAccessRepairCompactDB.GetIniFilenameFromCL(sINIFilename, bUseVirtualUI)

		'Start Cloud/VPS Administration Use
		If bUseVirtualUI = True Then
			CheckVirtualUI(False)
		End If 'If bUseVirtualUI = True Then
		'End Cloud/VPS Administration Use

		Console.WriteLine()
		Console.WriteLine()
		Console.SetWindowPosition(0, 0)
		' The window is moved to the origin before it is enlarged to the largest size the current
		' display allows.
		Console.SetWindowSize(Console.LargestWindowWidth, Console.LargestWindowHeight)

		Console.WriteLine(GetAppNameAndVersion(True))
		Console.WriteLine(GetSSRightsReserved())
		Console.WriteLine("Icons by FastIcon.com: http://www.FastIcon.com" & vbCrLf & _
			"File compression by SharpZipLib: http://www.SharpZipLib.com" & vbCrLf & _
			"Function Library by Jane Sample: http://www.janesample.example" & vbCrLf)

		Dim oMSARCDB As MsAccessRepairCompactDB

		oMSARCDB = New MsAccessRepairCompactDB(sINIFilename)

		LogFileWrite(MSARCIni.USING_INI_FILE & Bracketed(sINIFilename), True, True, True, True, "", True, False)

		' Fills the settings declared above from the INI file; the logging, the checks and the
		' compact step below use them as returned.
		oMSARCDB.IniRead(sSrcFilename, _
												sAltFilenamePrefix, _
												sDstFolder, _
												bDeleteLockFile, _
												bDateOnPrefix, _
												bCreateBackupAfter, _
												bCreateZipAfter, _
												bUseDBPassword, _
												sDBPassword, _
												sDBPasswordVerify, _
												bUseWkgrpSecurity, _
												sDBUsername, _
												sDBUserPassword, _
												sDBUserPasswordVerify, _
												sWkgrpInfoFile, _
												bCheckDAO)

		' Only file paths and on/off flags are logged; the database password, username and user
		' password go to BackupAndCompactDB but are never written to the log.
		LogFileWrite("Source Filename: [" & sSrcFilename & "]", True, True, True, True, "", True, False)
		LogFileWrite("Destination Folder: [" & sDstFolder & "]", True, True, True, True, "", True, False)
		If sAltFilenamePrefix <> "" Then
			LogFileWrite("Alternate Filename Prefix: [" & sAltFilenamePrefix & "]", True, True, True, True, "", True, False)
		End If 'If sAltFilenamePrefix <> "" Then

		LogFileWrite(MSARCIni.DELETELOCKFILE & " " & CStr(bDeleteLockFile), True, True, True, True, "", True, False)
		LogFileWrite(MSARCIni.DATEONPREFIX & " " & CStr(bDateOnPrefix), True, True, True, True, "", True, False)
		LogFileWrite(MSARCIni.CREATEBACKUPAFTER & " " & CStr(bCreateBackupAfter), True, True, True, True, "", True, False)
		LogFileWrite(MSARCIni.CREATEZIPAFTER & " " & CStr(bCreateZipAfter), True, True, True, True, "", True, False)
		LogFileWrite(MSARCIni.USEDBPASSWORD & " " & CStr(bUseDBPassword), True, True, True, True, "", True, False)
		LogFileWrite(MSARCIni.USEWKGRPSECURITY & " " & CStr(bUseWkgrpSecurity), True, True, True, True, "", True, False)
		LogFileWrite(MSARCIni.USEVIRTUALUI & " " & CStr(bUseVirtualUI), True, True, True, True, "", True, False)
		' The workgroup file path is logged only when workgroup security is enabled, matching the
		' check below that inspects it only in that case.
		If bUseWkgrpSecurity = True Then
			LogFileWrite(MSARCIni.WKGRPINFOFILE & " [" & sWkgrpInfoFile & "]", True, True, True, True, "", True, False)
		End If 'If bUseWkgrpSecurity = True Then

    ' Go for it.
    ' Checks for existence of files and in the case of WG security, use it or not.
    If (MsAccessRepairCompactDB.CheckSourceFile(sSrcFilename, sAltFilenamePrefix, bHasErrors) = 0) AndAlso _
      (MsAccessRepairCompactDB.CheckSourceFileLDB(sSrcFilename, bDeleteLockFile, bHasErrors) = 0) AndAlso _
      (MsAccessRepairCompactDB.CheckDestinationFolder(sDstFolder, bHasErrors) = 0) AndAlso _
      ((bUseWkgrpSecurity = False) OrElse (MsAccessRepairCompactDB.CheckWkgrpInfoFile(sWkgrpInfoFile, bHasErrors) = 0)) AndAlso _
      (MsAccessRepairCompactDB.BackupAndCompactDB(sSrcFilename, _
                              sDstFolder, _
                              bCreateBackupAfter, _
                              bCreateZipAfter, _
                              bUseDBPassword, _
                              sDBPassword, _
                              bUseWkgrpSecurity, _
                              sWkgrpInfoFile, _
                              sDBUsername, _
                              sDBUserPassword, _
                              sFilename1, _
                              sFilename2, _
                              sZipFilename, _
                              bDateOnPrefix, _
                              bHasErrors) = True) Then

      ' Reached only when every check returned 0 and BackupAndCompactDB returned True; the three
      ' filenames started empty and were handed to BackupAndCompactDB before being shown here.
      ShowRepairCompactMsg(sFilename1, sFilename2, sZipFilename, bHasErrors)
      Console.Write(MSG_DISPLAY_PRTSCRN)
      ' Ten-second pause before Return ends Main, giving time to read or capture the results.
      Thread.Sleep(10000)

      Return

    End If

    'An Error condition occurred!

    Console.Write(MSG_DISPLAY_PRTSCRN)
    ' The error path waits thirty seconds, three times the success pause, before Main ends.
    Thread.Sleep(30000)
  End Sub

End Module
