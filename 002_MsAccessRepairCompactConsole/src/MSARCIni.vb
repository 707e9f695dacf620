Imports System.IO                            'for "Path"
Imports System.Threading                     'for "Thread"
Imports System.Text                          'for "StringBuilder"
Imports System.Data                          'for "ConnectionState"

Imports MsAccessRepairCompactConsole.SSUtils
Imports MsAccessRepairCompactConsole.SSUtilsSysMgmt

Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Checksums
Imports ICSharpCode.SharpZipLib.Core

Imports System.Management 'Temp

Imports Access = Microsoft.Office.Interop.Access      'for ACE Office Interop
Imports Microsoft.Office.Interop.Access.Dao
Imports System.Runtime.InteropServices

Public Class MSARCIni
    Inherits Org.Mentalis.Files.IniReader

    ''' <summary>
    ''' The six keys and IVs below are built only from this machine's key values. A value encrypted
    ''' here decrypts only where those values match, and only for the user who encrypted it
    ''' (SSUtilsCrypto protects it with that user's key as well). Changing the order, position or
    ''' length of any piece makes every stored DB password, username and user password unreadable.
    ''' </summary>
    Private INI_PP_UNWG As String = GetUniqueMachineKey(enumUniqueMachineKey.UMK_DIG_PROD_ID) & GetUniqueMachineKey(enumUniqueMachineKey.UMK_PROD_ID) 'INI Usernames encrypt password
    Private INI_PP_PWDB As String = GetUniqueMachineKey(enumUniqueMachineKey.UMK_PROD_ID) & GetUniqueMachineKey(enumUniqueMachineKey.UMK_DIG_PROD_ID) 'INI database password encrypt password
    Private INI_PP_PWWG As String = GetUniqueMachineKey(enumUniqueMachineKey.UMK_PROD_ID) & GetUniqueMachineKey(enumUniqueMachineKey.UMK_DIG_PROD_ID) & GetUniqueMachineKey(enumUniqueMachineKey.UMK_PROD_ID) 'INI workgroup password encrypt password
    ''' <summary>
    ''' Mid is 1-based and takes 8 characters. For "ABCDEFGHIJKLMNOPQRST", Mid(s, 4, 8) is
    ''' "DEFGHIJK" and Mid(s, 13, 8) is "MNOPQRST". Each IV is two such 8-character pieces, 16
    ''' characters in all.
    ''' </summary>
    Private INI_VR_UNWG As String = Mid(GetUniqueMachineKey(enumUniqueMachineKey.UMK_PROD_ID), 4, 8) & Mid(GetUniqueMachineKey(enumUniqueMachineKey.UMK_DIG_PROD_ID), 4, 8) 'INI UserNames vector hex bytes IV
    Private INI_VR_PWDB As String = Mid(GetUniqueMachineKey(enumUniqueMachineKey.UMK_PROD_ID), 13, 8) & Mid(GetUniqueMachineKey(enumUniqueMachineKey.UMK_DIG_PROD_ID), 13, 8) 'INI DB password vector hex bytes IV
    ''' <summary>
    ''' Right(s, 8) takes the last 8 characters. For "ABCDEFGHIJKL" it is "EFGHIJKL".
    ''' </summary>
    Private INI_VR_PWWG As String = Right(GetUniqueMachineKey(enumUniqueMachineKey.UMK_DIG_PROD_ID), 8) & Right(GetUniqueMachineKey(enumUniqueMachineKey.UMK_PROD_ID), 8) 'INI WG password vector hex bytes 

    Private ERR_DEC_INVALID_DB_PW As String = "Error decrypting DB Password from INI file."
    Private ERR_DEC_INVALID_DB_UN As String = "Error decrypting DB Username from INI file."
    Private ERR_DEC_INVALID_DB_UP As String = "Error decrypting DB User Password from INI file."
    Private ERR_ENC_INVALID_DB_PW As String = "Error encrypting DB Password to INI file."
    Private ERR_ENC_INVALID_DB_UN As String = "Error encrypting DB Username to INI file."
    Private ERR_ENC_INVALID_DB_UP As String = "Error encrypting DB User Password to INI file."

#Region "Constants"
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

#End Region 'Constants

    Public Sub New(ByVal sFilename As String)
        MyBase.New(sFilename)
    End Sub

    ''' <summary>
    ''' Set the INI file name.
    ''' </summary>
    ''' <remarks>Change the current INI file to the new filename.</remarks>
    Public Sub SetIniFilename(ByVal sFilename As String)
        ' Later ReadString, ReadInteger and Write calls go to the new file, not the one given to
        ' New.
        Filename = sFilename
    End Sub

    ''' <summary>
    ''' Write options out to the application's INI file.
    ''' </summary>
    ''' <param name="sSrcFilename">The source filename.</param>
    ''' <param name="bDeleteLockFile">Flag denoting whether the database lock file is being deleted.</param>
    ''' <param name="bCreateBackupAfter">Flag denoting whether to create a backup after compacting.</param>
    ''' <param name="bCreateZipAfter">Flag denoting whether to create a ZIP after compacting.</param>
    ''' <param name="bDateOnPrefix">Flag denoting whether to add a Date on Prefix to the destination file name.</param>
    ''' <param name="bUseDBPassword">Flag denoting whether the database is being compacted using database password.</param>
    ''' <param name="sDBPassword">The database password.</param>
    ''' <param name="bUseWkgrpSecurity">Flag denoting whether the database is being compacted using workgroup security.</param>
    ''' <param name="sDBUsername">The database username.</param>
    ''' <param name="sDBUserPassword">The database user's password.</param>
    ''' <param name="sWkgrpInfoFile">The workgroup information filename.</param>
    ''' <param name="bCheckDAO">Flag denoting whether the PC DAO version is checked.</param>
    Public Sub IniWrite(ByVal sSrcFilename As String, _
                        ByVal sAltFilenamePrefix As String, _
                        ByVal sDstFolder As String, _
                        ByRef bDeleteLockFile As Boolean, _
                        ByRef bDateOnPrefix As Boolean, _
                        ByVal bCreateBackupAfter As Boolean, _
                        ByVal bCreateZipAfter As Boolean, _
                        ByVal bUseDBPassword As Boolean, _
                        ByVal sDBPassword As String, _
                        ByVal bUseWkgrpSecurity As Boolean, _
                        ByVal sDBUsername As String, _
                        ByVal sDBUserPassword As String, _
                        ByVal sWkgrpInfoFile As String, _
                        ByVal bCheckDAO As Boolean)

        Dim oDalvoVelCryptoPWDB As SSUtilsCrypto = Nothing
        Dim oDalvoVelCryptoUNWG As SSUtilsCrypto = Nothing
        Dim oDalvoVelCryptoPWWG As SSUtilsCrypto = Nothing

        ' Each credential has its own key/IV pair. IniRead must use the same pair for the same
        ' field, or decryption fails and the field comes back blank.
        Try
            oDalvoVelCryptoPWDB = New SSUtilsCrypto(INI_PP_PWDB, INI_VR_PWDB)
            ' An empty value is not encrypted and is stored as an empty entry, which IniRead
            ' returns as empty.
            If sDBPassword <> "" Then
                sDBPassword = oDalvoVelCryptoPWDB.Encrypt(sDBPassword)
            End If
        Catch ex As Exception
            ' Error number 5 is cleared without a message. Every other failure is shown.
            If Err.Number <> 5 Then
                ShowErrorEx(ex, ERR_ENC_INVALID_DB_PW, True, True, False)
            End If
            ' Clearing on failure means the plaintext is never written to the INI when encryption
            ' fails. The entry is stored blank instead.
            sDBPassword = ""
        End Try

        Try
            oDalvoVelCryptoUNWG = New SSUtilsCrypto(INI_PP_UNWG, INI_VR_UNWG)
            If sDBUsername <> "" Then
                sDBUsername = oDalvoVelCryptoUNWG.Encrypt(sDBUsername)
            End If
        Catch ex As Exception
            If Err.Number <> 5 Then
                ShowErrorEx(ex, ERR_ENC_INVALID_DB_UN, True, True, False)
            End If
            ' As above, a failed username encryption stores a blank entry rather than the plain
            ' username.
            sDBUsername = ""
        End Try

        Try
            oDalvoVelCryptoPWWG = New SSUtilsCrypto(INI_PP_PWWG, INI_VR_PWWG)
            If sDBUserPassword <> "" Then
                sDBUserPassword = oDalvoVelCryptoPWWG.Encrypt(sDBUserPassword)
            End If
        Catch ex As Exception
            If Err.Number <> 5 Then
                ShowErrorEx(ex, ERR_ENC_INVALID_DB_UP, True, True, False)
            End If
            ' As above, a failed user password encryption stores a blank entry rather than the
            ' plain password.
            sDBUserPassword = ""
        End Try

        'Write our data out to the INI file.
        Write("Windows App", "SourceFilename", sSrcFilename)
        Write("Windows App", "AlternateFilenamePrefix", sAltFilenamePrefix)
        Write("Windows App", "DestinationFolder", sDstFolder)
        ' Flags are stored in IniBool form and read back through ReadInteger, so both sides must
        ' keep that format.
        Write("Windows App", "DeleteLockFile", IniBool(bDeleteLockFile))
        Write("Windows App", "DateOnPrefix", IniBool(bDateOnPrefix))
        Write("Windows App", "CreateBackupAfter", IniBool(bCreateBackupAfter))
        Write("Windows App", "CreateZipAfter", IniBool(bCreateZipAfter))
        Write("Windows App", "UseDBPassword", IniBool(bUseDBPassword))
        Write("Windows App", "DBPassword", sDBPassword)
        Write("Windows App", "UseWkgrpSecurity", IniBool(bUseWkgrpSecurity))
        Write("Windows App", "DBUsername", sDBUsername)
        Write("Windows App", "DBUserPassword", sDBUserPassword)
        Write("Windows App", "WkgrpInfoFile", sWkgrpInfoFile)
        ' CheckDAO is written as a Boolean, not through IniBool, to match the ReadBoolean call in
        ' IniRead.
        Write("Windows App", "CheckDAO", bCheckDAO)
    End Sub ' IniWrite(...

    ''' <summary>
    ''' Read configuration options from the INI file.
    ''' </summary>
    Public Sub IniRead(ByRef sSrcFilename As String, _
                           ByRef sAltFilenamePrefix As String, _
                           ByRef sDstFolder As String, _
                           ByRef bDeleteLockFile As Boolean, _
                           ByRef bDateOnPrefix As Boolean, _
                           ByRef bCreateBackupAfter As Boolean, _
                           ByRef bCreateZipAfter As Boolean, _
                           ByRef bUseDBPassword As Boolean, _
                           ByRef sDBPassword As String, _
                           ByRef sDBPasswordVerify As String, _
                           ByRef bUseWkgrpSecurity As Boolean, _
                           ByRef sDBUsername As String, _
                           ByRef sDBUserPassword As String, _
                           ByRef sDBUserPasswordVerify As String, _
                           ByRef sWkgrpInfoFile As String, _
                           ByRef bCheckDAO As Boolean)
        'Read our data from the INI file.
        sSrcFilename = ReadString("Windows App", "SourceFilename", "")
        sAltFilenamePrefix = ReadString("Windows App", "AlternateFilenamePrefix", "")
        sDstFolder = ReadString("Windows App", "DestinationFolder", "")
        bDeleteLockFile = IniBool(ReadInteger("Windows App", "DeleteLockFile", 0))
        bDateOnPrefix = IniBool(ReadInteger("Windows App", "DateOnPrefix", 0))
        bCreateBackupAfter = IniBool(ReadInteger("Windows App", "CreateBackupAfter", 0))
        bCreateZipAfter = IniBool(ReadInteger("Windows App", "CreateZipAfter", 0))
        bUseDBPassword = IniBool(ReadInteger("Windows App", "UseDBPassword", 0))
        ' These three credential entries are still encrypted at this point. They are decrypted
        ' below.
        sDBPassword = ReadString("Windows App", "DBPassword", "")
        bUseWkgrpSecurity = IniBool(ReadInteger("Windows App", "UseWkgrpSecurity", 0))
        sDBUsername = ReadString("Windows App", "DBUsername", "")
        sDBUserPassword = ReadString("Windows App", "DBUserPassword", "")
        sWkgrpInfoFile = ReadString("Windows App", "WkgrpInfoFile", "")
        ' A missing CheckDAO entry defaults to True, while every other missing flag defaults to
        ' False.
        bCheckDAO = ReadBoolean("Windows App", "CheckDAO", True)

        Dim oDalvoVelCryptoPWDB As SSUtilsCrypto = Nothing
        Dim oDalvoVelCryptoUNWG As SSUtilsCrypto = Nothing
        Dim oDalvoVelCryptoPWWG As SSUtilsCrypto = Nothing

        Try
            oDalvoVelCryptoPWDB = New SSUtilsCrypto(INI_PP_PWDB, INI_VR_PWDB)
            ' A blank entry stays blank and skips decryption.
            If sDBPassword <> "" Then
                sDBPassword = oDalvoVelCryptoPWDB.Decrypt(sDBPassword)
            End If
        Catch ex As Exception
            If Err.Number <> 5 Then
                ShowErrorEx(ex, ERR_DEC_INVALID_DB_PW, True, True, False)
            End If

            ' A value that cannot be decrypted is returned as blank, never as the encrypted text.
            sDBPassword = ""
        End Try

        Try
            oDalvoVelCryptoUNWG = New SSUtilsCrypto(INI_PP_UNWG, INI_VR_UNWG)
            If sDBUsername <> "" Then
                sDBUsername = oDalvoVelCryptoUNWG.Decrypt(sDBUsername)
            End If
        Catch ex As Exception
            If Err.Number <> 5 Then
                ShowErrorEx(ex, ERR_DEC_INVALID_DB_UN, True, True, False)
            End If

            sDBUsername = ""
        End Try

        Try
            oDalvoVelCryptoPWWG = New SSUtilsCrypto(INI_PP_PWWG, INI_VR_PWWG)
            If sDBUserPassword <> "" Then
                sDBUserPassword = oDalvoVelCryptoPWWG.Decrypt(sDBUserPassword)
            End If
        Catch ex As Exception
            If Err.Number <> 5 Then
                ShowErrorEx(ex, ERR_DEC_INVALID_DB_UP, True, True, False)
            End If

            sDBUserPassword = ""
        End Try

        ' The verify copies are set to the decrypted values so that a confirm field always matches
        ' what was read.
        sDBPasswordVerify = sDBPassword
        sDBUserPasswordVerify = sDBUserPassword
    End Sub ' IniRead(...

End Class 'MSARCIni
