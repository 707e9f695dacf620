' Round-trips settings through MSARCIni to confirm that encrypted credentials survive a write
' followed by a read. A first IniWrite stores a DB password, username and user password, and the
' locals are then blanked so the values compared after IniRead can only have come from the file. A
' second pass writes an empty DB password with its flag off and expects it back blank, while the
' username and user password must still match. Any mismatch is reported with a message box rather
' than an exception.
Imports MsAccessRepairCompactConsole.SSUtils

Module Test_MSARCIni

    Public Sub Test_MSARCIni_Main()
        ' The INI file sits in the data directory, and each IniWrite replaces its values, so the
        ' test leaves the second pass's settings behind.
        Dim oMSARCIni As New MSARCIni(GetDataDir() & "\" & "Test_MSARCIni.ini")
        Dim sDBPassword As String = "I am a DB password>..."
        Dim sDBPasswordVerify As String = "I am a DB password>..."
        Dim sWGUsername As String = "I am a WG username.<.."
        Dim sWGPassword As String = "I am a WG password.. "
        Dim sWKPasswordVerify As String = "I am a WG password.. "
        ' Expected values for the checks: copies taken before the working variables are cleared
        ' and refilled.
        Dim sWKUsername As String = sWGUsername
        Dim sWKPassword As String = sWGPassword
        ' IniRead also overwrites sDBPasswordVerify, so the written DB password is kept here too.
        Dim sDBPasswordOrig As String = sDBPassword

        Dim sSrcFilename As String = ""
        Dim sAltFilenamePrefix As String = ""
        Dim sDstFolder As String = ""

        Dim bDeleteLockFile As Boolean
        Dim bCreateBackupAfter As Boolean
        Dim bCreateZipAfter As Boolean
        Dim bDateOnPrefix As Boolean

        Dim bUseDBPassword As Boolean = False
        Dim bUseWkgrpSecurity As Boolean = False
        Dim sWkgrpInfoFile As String = ""
        Dim bCheckDAO As Boolean = True

        With oMSARCIni
            .IniWrite("SrcFilename", _
                      "MyAltFilenamePrefix", _
                      "C:\Temp", _
                      False, _
                      False, _
                      True, _
                      True, _
                      True, _
                      sDBPassword, _
                      True, _
                      sWGUsername, _
                      sWGPassword, _
                      "C:\MyFile Application\MyFile01.mdw", _
                      bCheckDAO)
            ' IniWrite takes these strings by value, so they still hold plain text here; clearing
            ' them shows that the later values are decrypted from the file.
            sDBPassword = ""
            sWGUsername = ""
            sWGPassword = ""

            .IniRead(sSrcFilename, _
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
                     sWGUsername, _
                     sWGPassword, _
                     sWKPasswordVerify, _
                     sWkgrpInfoFile, _
                     bCheckDAO)

            ' A decryption failure shows its own error and returns a blank, which would also
            ' surface here as a mismatch.
            If sDBPassword <> sDBPasswordOrig Then _
                MsgBox("sDBPassword do not match!")
            If sWGUsername <> sWKUsername Then _
                MsgBox("sWGUsername do not match!")
            If sWGPassword <> sWKPassword Then _
                MsgBox("sWGPassword do not match!")

            ' Reuses sWGUsername and sWGPassword as decrypted by the first read; the empty DB
            ' password is written as-is because IniWrite encrypts only non-empty values.
            .IniWrite("SrcFilename", "", "C:\Temp", True, True, True, True, False, "", True, sWGUsername, sWGPassword, "C:\MyFile Application\MyFile01.mdw", bCheckDAO)

            sDBPassword = ""
            sWGUsername = ""
            sWGPassword = ""

            .IniRead(sSrcFilename, _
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
                     sWGUsername, _
                     sWGPassword, _
                     sWKPasswordVerify, _
                     sWkgrpInfoFile, _
                     bCheckDAO)

            ' IniRead skips decryption for an empty stored value, so the blank DB password must
            ' come back blank.
            If sDBPassword <> "" Then _
                MsgBox("sDBPassword is not blank!")
            If sWGUsername <> sWKUsername Then _
                MsgBox("sWGUsername do not match!")
            If sWGPassword <> sWKPassword Then _
                MsgBox("sWGPassword do not match!")
        End With
    End Sub

End Module
