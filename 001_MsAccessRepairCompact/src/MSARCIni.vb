' Saves and restores the settings for a repair-and-compact run in the "Windows App" section of an
' INI file. The database password, user name and user password are encrypted on the way out and
' decrypted on the way in. MSARCIni extends IniReader: IniWrite encrypts first and then writes
' every key, while IniRead reads every key and then decrypts. Each credential must therefore use
' the same passphrase and vector pair in both methods. The test module writes known values, clears
' its variables, reads the file back and shows a message box for each mismatch. Option Compare
' Text makes every string comparison here ignore letter case.
Option Compare Text

Imports System.Runtime.InteropServices
Imports MsAccessRepairCompact.Org.Mentalis.Files
Imports System.IO


Public Class MSARCIni
    Inherits IniReader
#Region "INI Filename Constants"
    ''' <summary>
    ''' These are label texts, not the INI key names. The keys read and written below are spelled
    ''' differently, for example "AlternateFilenamePrefix".
    ''' </summary>
    Public Const USING_INI_FILE As String = "*****  Using INI file: "
    Public Const ALTFILENAMEPREFIX As String = "Alternate Filename Prefix:"
    Public Const USEDBPASSWORD As String = "Use DB Password:"
    Public Const USEWKGRPSECURITY As String = "Use Workgroup Security:"
    Public Const WKGRPINFOFILE As String = "Workgroup Information File:"
    Public Const DELETELOCKFILE As String = "Delete Lock File:"
    Public Const DATEONPREFIX As String = "Date on Prefix:"
    Public Const CREATEBACKUPAFTER As String = "Create Backup After:"
    Public Const CREATEZIPAFTER As String = "Create ZIP After:"
    Public Const FILENAME1 As String = "Filename1:"
    Public Const FILENAME2 As String = "Filename2:"
    Public Const USEVIRTUALUI As String = "UseVirtualUI:"
#End Region

    ''' <summary>
    ''' Each credential field has its own passphrase and vector, built once per instance from the
    ''' machine key values. Text written with one pair reads back only with the same pair and the
    ''' same machine values, and only for the user who wrote it (SSUtilsCrypto protects it with that
    ''' user's key as well). Reordering these concatenations makes every stored credential
    ''' unreadable.
    ''' </summary>
    Private INI_PP_UNWG As String = SSUtilsSysMgmt.GetUniqueMachineKey(enumUniqueMachineKey.UMK_DIG_PROD_ID) & SSUtilsSysMgmt.GetUniqueMachineKey(enumUniqueMachineKey.UMK_PROD_ID)
    Private INI_PP_PWDB As String = SSUtilsSysMgmt.GetUniqueMachineKey(enumUniqueMachineKey.UMK_PROD_ID) & SSUtilsSysMgmt.GetUniqueMachineKey(enumUniqueMachineKey.UMK_DIG_PROD_ID)
    ''' <summary>
    ''' This passphrase is built from the same two machine values as INI_PP_PWDB but adds the
    ''' product key again at the end, so the two passphrases differ.
    ''' </summary>
    Private INI_PP_PWWG As String = SSUtilsSysMgmt.GetUniqueMachineKey(enumUniqueMachineKey.UMK_PROD_ID) & SSUtilsSysMgmt.GetUniqueMachineKey(enumUniqueMachineKey.UMK_DIG_PROD_ID) & SSUtilsSysMgmt.GetUniqueMachineKey(enumUniqueMachineKey.UMK_PROD_ID)
    ''' <summary>
    ''' Each vector joins two slices of up to 8 characters: characters 4 to 11 of the product key,
    ''' then characters 4 to 11 of the digital key. That gives 16 characters when both keys have at
    ''' least 11; for a shorter key, Mid returns fewer characters or an empty string.
    ''' </summary>
    Private INI_VR_UNWG As String = Mid(SSUtilsSysMgmt.GetUniqueMachineKey(enumUniqueMachineKey.UMK_PROD_ID), 4, 8) & Mid(SSUtilsSysMgmt.GetUniqueMachineKey(enumUniqueMachineKey.UMK_DIG_PROD_ID), 4, 8)
    ''' <summary>
    ''' This uses the same layout as INI_VR_UNWG but takes characters 13 to 20 of each key, so both
    ''' keys need at least 20 characters for a 16-character vector.
    ''' </summary>
    Private INI_VR_PWDB As String = Mid(SSUtilsSysMgmt.GetUniqueMachineKey(enumUniqueMachineKey.UMK_PROD_ID), 13, 8) & Mid(SSUtilsSysMgmt.GetUniqueMachineKey(enumUniqueMachineKey.UMK_DIG_PROD_ID), 13, 8)
    ''' <summary>
    ''' This takes the last 8 characters of each key, with the digital key first. Right returns the
    ''' whole key when it has fewer than 8 characters.
    ''' </summary>
    Private INI_VR_PWWG As String = Right(SSUtilsSysMgmt.GetUniqueMachineKey(enumUniqueMachineKey.UMK_DIG_PROD_ID), 8) & Right(SSUtilsSysMgmt.GetUniqueMachineKey(enumUniqueMachineKey.UMK_PROD_ID), 8)
    ''' <summary>
    ''' These message texts are passed to SSUtils.ShowErrorEx when a credential cannot be decrypted
    ''' or encrypted.
    ''' </summary>
    Private ERR_DEC_INVALID_DB_PW As String = "Error decrypting DB Password from INI file."
    Private ERR_DEC_INVALID_DB_UN As String = "Error decrypting DB Username from INI file."
    Private ERR_DEC_INVALID_DB_UP As String = "Error decrypting DB User Password from INI file."
    Private ERR_ENC_INVALID_DB_PW As String = "Error encrypting DB Password to INI file."
    Private ERR_ENC_INVALID_DB_UN As String = "Error encrypting DB Username to INI file."
    Private ERR_ENC_INVALID_DB_UP As String = "Error encrypting DB User Password to INI file."

    ''' <summary>
    ''' IniReader receives the INI path given here, and every later read and write goes to that
    ''' file.
    ''' </summary>
    Public Sub New(ByVal sFilename As String)
        MyBase.New(sFilename)
    End Sub

    ''' <summary>
    ''' Points the same instance at another INI file. The passphrase and vector fields are left as
    ''' they were computed at construction.
    ''' </summary>
    Public Sub SetIniFilename(ByVal sFilename As String)
        MyBase.Filename = sFilename
    End Sub

    ''' <summary>
    ''' Fills every ByRef argument from the INI file, using an empty string, 0 or True for a missing
    ''' key. It then decrypts the three credentials, so callers get plain text back.
    ''' </summary>
    Public Sub IniRead(ByRef sSrcFilename As String, ByRef sAltFilenamePrefix As String, ByRef sDstFolder As String, ByRef bDeleteLockFile As Boolean, ByRef bDateOnPrefix As Boolean, ByRef bCreateBackupAfter As Boolean, ByRef bCreateZipAfter As Boolean, ByRef bUseDBPassword As Boolean, ByRef sDBPassword As String, ByRef sDBPasswordVerify As String, ByRef bUseWkgrpSecurity As Boolean, ByRef sDBUsername As String, ByRef sDBUserPassword As String, ByRef sDBUserPasswordVerify As String, ByRef sWkgrpInfoFile As String, ByRef bCheckDAO As Boolean)
        sSrcFilename = MyBase.ReadString("Windows App", "SourceFilename", "")

        sAltFilenamePrefix = MyBase.ReadString("Windows App", "AlternateFilenamePrefix", "")

        sDstFolder = MyBase.ReadString("Windows App", "DestinationFolder", "")

        ' Flags are stored as integers, and IniBool converts the stored value (0 when the key is
        ' absent) into the Boolean.
        bDeleteLockFile = IniReader.IniBool(MyBase.ReadInteger("Windows App", "DeleteLockFile", 0))

        bDateOnPrefix = IniReader.IniBool(MyBase.ReadInteger("Windows App", "DateOnPrefix", 0))

        bCreateBackupAfter = IniReader.IniBool(MyBase.ReadInteger("Windows App", "CreateBackupAfter", 0))

        bCreateZipAfter = IniReader.IniBool(MyBase.ReadInteger("Windows App", "CreateZipAfter", 0))

        bUseDBPassword = IniReader.IniBool(MyBase.ReadInteger("Windows App", "UseDBPassword", 0))

        sDBPassword = MyBase.ReadString("Windows App", "DBPassword", "")

        bUseWkgrpSecurity = IniReader.IniBool(MyBase.ReadInteger("Windows App", "UseWkgrpSecurity", 0))

        sDBUsername = MyBase.ReadString("Windows App", "DBUsername", "")

        sDBUserPassword = MyBase.ReadString("Windows App", "DBUserPassword", "")

        sWkgrpInfoFile = MyBase.ReadString("Windows App", "WkgrpInfoFile", "")

        ' CheckDAO is the only flag read with ReadBoolean, and it defaults to True. IniWrite
        ' stores it as the Boolean itself.
        bCheckDAO = MyBase.ReadBoolean("Windows App", "CheckDAO", True)

        Dim ucDBPassword As SSUtilsCrypto = Nothing
        Dim ucDBUsername As SSUtilsCrypto = Nothing
        Dim ucDBUserPassword As SSUtilsCrypto = Nothing

        Try
            ' An empty stored value is left empty and never passed to Decrypt. A stored value
            ' becomes its decrypted text.
            ucDBPassword = New SSUtilsCrypto(INI_PP_PWDB, INI_VR_PWDB)
            If sDBPassword <> "" Then
                sDBPassword = ucDBPassword.Decrypt(sDBPassword)
            End If

        Catch ex As Exception
            ' For any failure, the password is cleared so the caller never gets ciphertext back.
            ' The error is shown only when Err.Number is not 5; otherwise the value is cleared
            ' without a message.
            If Err.Number <> 5 Then SSUtils.ShowErrorEx(ex, ERR_DEC_INVALID_DB_PW, True, True, False)
            sDBPassword = ""
        End Try

        Try
            ' The user name is decrypted with the UNWG pair, so it must have been encrypted with
            ' that same pair in IniWrite.
            ucDBUsername = New SSUtilsCrypto(INI_PP_UNWG, INI_VR_UNWG)
            If sDBUsername <> "" Then
                sDBUsername = ucDBUsername.Decrypt(sDBUsername)
            End If
        Catch ex As Exception
            If Err.Number <> 5 Then SSUtils.ShowErrorEx(ex, ERR_DEC_INVALID_DB_UN, True, True, False)
            sDBUsername = ""
        End Try

        Try
            ' The user password uses the PWWG pair, which must match the pair used in IniWrite.
            ucDBUserPassword = New SSUtilsCrypto(INI_PP_PWWG, INI_VR_PWWG)
            If sDBUserPassword <> "" Then
                sDBUserPassword = ucDBUserPassword.Decrypt(sDBUserPassword)
            End If
        Catch ex As Exception
            If Err.Number <> 5 Then SSUtils.ShowErrorEx(ex, ERR_DEC_INVALID_DB_UP, True, True, False)
            sDBUserPassword = ""
        End Try

        ' The verify outputs are copied only after decryption, so each one equals its password, or
        ' is empty when decryption failed.
        sDBPasswordVerify = sDBPassword
        sDBUserPasswordVerify = sDBUserPassword
    End Sub

    ''' <summary>
    ''' The credentials are encrypted into the local ByVal copies, so the caller's strings stay in
    ''' plain text. All keys are then written, with booleans converted to integers by IniBool.
    ''' </summary>
    Public Sub IniWrite(ByVal sSrcFilename As String, ByVal sAltFilenamePrefix As String, ByVal sDstFolder As String, ByRef bDeleteLockFile As Boolean, ByRef bDateOnPrefix As Boolean, ByVal bCreateBackupAfter As Boolean, ByVal bCreateZipAfter As Boolean, ByVal bUseDBPassword As Boolean, ByVal sDBPassword As String, ByVal bUseWkgrpSecurity As Boolean, ByVal sDBUsername As String, ByVal sDBUserPassword As String, ByVal sWkgrpInfoFile As String, ByVal bCheckDAO As Boolean)
        Dim ucDBPassword As SSUtilsCrypto = Nothing
        Dim ucDBUsername As SSUtilsCrypto = Nothing
        Dim ucDBUserPassword As SSUtilsCrypto = Nothing

        ' Encryption happens before any key is written. If a credential fails to encrypt, an empty
        ' string is stored for it rather than the plain text.
        Try
            ucDBPassword = New SSUtilsCrypto(INI_PP_PWDB, INI_VR_PWDB)
            If sDBPassword <> "" Then
                sDBPassword = ucDBPassword.Encrypt(sDBPassword)
            End If
        Catch ex As Exception

            If Err.Number <> 5 Then SSUtils.ShowErrorEx(ex, ERR_ENC_INVALID_DB_PW, True, True, False)
            sDBPassword = ""
        End Try

        Try
            ucDBUsername = New SSUtilsCrypto(INI_PP_UNWG, INI_VR_UNWG)
            If sDBUsername <> "" Then
                sDBUsername = ucDBUsername.Encrypt(sDBUsername)
            End If
        Catch ex As Exception
            If Err.Number <> 5 Then SSUtils.ShowErrorEx(ex, ERR_ENC_INVALID_DB_UN, True, True, False)
            sDBUsername = ""
        End Try

        Try
            ucDBUserPassword = New SSUtilsCrypto(INI_PP_PWWG, INI_VR_PWWG)
            If sDBUserPassword <> "" Then
                sDBUserPassword = ucDBUserPassword.Encrypt(sDBUserPassword)
            End If
        Catch ex As Exception
            If Err.Number <> 5 Then SSUtils.ShowErrorEx(ex, ERR_ENC_INVALID_DB_UP, True, True, False)
            sDBUserPassword = ""
        End Try

        ' The keys are written in the same section, and under the same names, that IniRead
        ' expects.
        Write("Windows App", "SourceFilename", sSrcFilename)
        Write("Windows App", "AlternateFilenamePrefix", sAltFilenamePrefix)
        Write("Windows App", "DestinationFolder", sDstFolder)
        Write("Windows App", "DeleteLockFile", IniReader.IniBool(bDeleteLockFile))
        Write("Windows App", "DateOnPrefix", IniReader.IniBool(bDateOnPrefix))
        Write("Windows App", "CreateBackupAfter", IniReader.IniBool(bCreateBackupAfter))
        Write("Windows App", "CreateZipAfter", IniReader.IniBool(bCreateZipAfter))
        Write("Windows App", "UseDBPassword", IniReader.IniBool(bUseDBPassword))
        Write("Windows App", "DBPassword", sDBPassword)

        Write("Windows App", "UseWkgrpSecurity", IniReader.IniBool(bUseWkgrpSecurity))
        Write("Windows App", "DBUsername", sDBUsername)

        Write("Windows App", "DBUserPassword", sDBUserPassword)

        Write("Windows App", "WkgrpInfoFile", sWkgrpInfoFile)

        ' CheckDAO is written as a Boolean rather than through IniBool, matching the ReadBoolean
        ' call in IniRead.
        Write("Windows App", "CheckDAO", bCheckDAO)

    End Sub

End Class

Module Test_MSARCIni

    ''' <summary>
    ''' Runs two write-then-read round trips against Test_MSARCIni.ini in the data directory. A
    ''' message box appears only when a value that was read back differs from what was expected.
    ''' </summary>
    Public Sub Test_MSARCIni_Main()

        Dim m_sIniFilename As String = SSUtils.GetDataDir() & "\Test_MSARCIni.ini"

        Dim m_msarcINI As MSARCIni

        m_msarcINI = New MSARCIni(m_sIniFilename)

        ' The sample credentials include punctuation, angle brackets and, in the user password, a
        ' trailing space, so the round trip is checked on more than plain letters.
        Dim m_sDBPassword As String = "I am a DB password>..."
        Dim m_sDBPasswordVerify As String = "I am a DB password>..."
        Dim m_sDBUsername As String = "I am a WG username.<.."
        Dim m_sDBUserPassword As String = "I am a WG password.. "
        Dim m_sDBUserPasswordVerify As String = "I am a WG password.. "
        ' These copies keep the original plain values, because the working variables are cleared
        ' and then overwritten by IniRead.
        Dim m_sDBUsernameVerify As String = m_sDBUsername
        Dim m_sDBUserPasswordVerify1 As String = m_sDBUserPassword
        Dim m_sDBPasswordVerify1 As String = m_sDBPassword

        Dim m_sSrcFilename As String = ""
        Dim m_sAltFilenamePrefix As String = ""
        Dim m_sDstFolder As String = ""
        Dim m_sWkgPass As String = ""
        Dim m_bDeleteLockFile As Boolean, m_bDateOnPrefix As Boolean
        Dim m_bCreateBackupAfter As Boolean, m_bCreateZipAfter As Boolean
        Dim m_bUseDBPassword As Boolean = False
        Dim m_bUseWkgrpSecurity As Boolean = False
        Dim m_bCheckDAO As Boolean = True

        ' The first round trip stores all three credentials, with UseDBPassword and
        ' UseWkgrpSecurity both True.
        m_msarcINI.IniWrite("SrcFilename", "MyAltFilenamePrefix", "C:\Temp", False, False, True, True, True, m_sDBPassword, True, m_sDBUsername, m_sDBUserPassword, "C:\MyFile Application\MyFile01.mdw", m_bCheckDAO)
        ' Clearing the variables means any match after IniRead can only come from the file.
        m_sDBPassword = ""
        m_sDBUsername = ""
        m_sDBUserPassword = ""
        ' The workgroup file path is read into m_sWkgPass.
        m_msarcINI.IniRead(m_sSrcFilename, m_sAltFilenamePrefix, m_sDstFolder, m_bDeleteLockFile, m_bDateOnPrefix, _
                           m_bCreateBackupAfter, m_bCreateZipAfter, m_bUseDBPassword, _
                           m_sDBPassword, m_sDBPasswordVerify, m_bUseWkgrpSecurity, _
                           m_sDBUsername, m_sDBUserPassword, m_sDBUserPasswordVerify, m_sWkgPass, m_bCheckDAO)

        ' Because of Option Compare Text, these checks ignore letter case.
        If m_sDBPassword <> m_sDBPasswordVerify1 Then
            MsgBox("sDBPassword do not match!")
        End If
        If m_sDBUsername <> m_sDBUsernameVerify Then
            MsgBox("sWGUsername do not match!")
        End If
        If m_sDBUserPassword <> m_sDBUserPasswordVerify1 Then
            MsgBox("sWGPassword do not match!")
        End If

        ' The second round trip writes an empty DB password with UseDBPassword False. It passes
        ' the user name and password that the previous IniRead decrypted, so they are encrypted a
        ' second time from plain text.
        m_msarcINI.IniWrite("SrcFilename", "", "C:\Temp", True, True, True, True, False, "", True, m_sDBUsername, m_sDBUserPassword, "C:\MyFile Application\MyFile01.mdw", m_bCheckDAO)
        m_sDBPassword = ""
        m_sDBUsername = ""
        m_sDBUserPassword = ""
        m_msarcINI.IniRead(m_sSrcFilename, m_sAltFilenamePrefix, m_sDstFolder, m_bDeleteLockFile, m_bDateOnPrefix, _
            m_bCreateBackupAfter, m_bCreateZipAfter, m_bUseDBPassword, _
            m_sDBPassword, m_sDBPasswordVerify, m_bUseWkgrpSecurity, _
            m_sDBUsername, m_sDBUserPassword, m_sDBUserPasswordVerify, m_sWkgPass, m_bCheckDAO)
        ' An empty stored password skips Decrypt in IniRead, so an empty string is expected back
        ' here.
        If m_sDBPassword <> "" Then
            MsgBox("sDBPassword is not blank!")
        End If
        If m_sDBUsername <> m_sDBUsernameVerify Then
            MsgBox("sWGUsername do not match!")
        End If
        If m_sDBUserPassword <> m_sDBUserPasswordVerify1 Then
            MsgBox("sWGPassword do not match!")
        End If

    End Sub

End Module
