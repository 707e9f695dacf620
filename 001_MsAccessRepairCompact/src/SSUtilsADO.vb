Option Compare Text

Public Module SSUtilsADO

    ''' <summary>
    ''' Used as the label above the workgroup filename in error messages.
    ''' </summary>
    Public Const WGI_FILENAME As String = "Workgroup Info Filename:"

    ' MS Access DB Types

    ' Can be found using debug.print ?dbEngine.Version
    ' Access 2007 = 12.0
    ' Access 2010 = 14.0
    ' Access 2013 = 15.0
    ' Access 2016 = ?
    ' Access 365  = 16.0

    ' mdb ; Access 2003 or below
    Public Const FILE_EXT_MDB = "mdb"
    ' ldb ; Access 2003 or below
    Public Const FILE_EXT_LDB = "ldb"
    ' accdb ; Access 2007+
    Public Const FILE_EXT_ACCDB = "accdb"
    ' laccdb ; Access 2007+
    Public Const FILE_EXT_LACCDB = "laccdb"
    ' sss ; Access 2007+
    Public Const FILE_EXT_SSS = "sss"

    ''' <summary>
    ''' Name of the provider property read from an open ADO connection to get the engine type.
    ''' </summary>
    Private Const STR_JET_OLEDB_ENGINE_TYPE As String = "Jet OLEDB:Engine Type"
    Private Const STR_JET_OLEDB_PROVIDER_2007 As String = "Microsoft.ACE.OLEDB.12.0"
    Private Const STR_PROVIDER = "Provider="
    Private Const STR_PWD_ACC2007 As String = ";pwd="
    ' Error msgs are displayed to the console, so all MUST be prepended or appended with an Error Code
    Private Const MSG_SUCCESS As String = "Repair/Compact of the MS Access DB was successful!" & vbNewLine & vbNewLine & "Backup file(s) created as per selected options:"
    Private Const MSG_BEFORE As String = "Before:"
    Private Const MSG_AFTER As String = "After:"
    Private Const MSG_AFTER_NO_BKUP As String = "No backup file was created due to the selected option!"
    Private Const MSG_AFTER_NO_ZIP As String = "No ZIP file was created due to the selected option!"

    Private Const ERR_RC_DB As String = "An error occurred Repairing/Compacting the DB:"
    Private Const ERR_CHK_JRO As String = "An error occurred checking for Interop.JRO. MSARC will be unable to RC Access 2003 or lower formats (MDB) files!"
    Private Const ERR_CHK_DAO As String = "Unable to locate Microsoft.Office.Interop.Access.Dao.DBEngine on the system. MSARC will be unable to RC Access 2007 or higher formats (ACCDB) files! Please install the Microsoft Access Runtime Engine (minimum 2010)."

    Private Const ERR_NO_DB_ENGINE_TYPE As String = "Unable to determine the Access DB Type."
    Private Const ERR_CHK_DB_VERSION As String = "Unable to get DB version using Microsoft.Office.Interop.Access.Dao.DBEngine)!"

    ''' <summary>
    ''' Creates message text listing of the results when a DB is Repaired/RC'ed.
    ''' </summary>
    ''' <param name="sFilename1">`String`: Filename name for Before</param>
    ''' <param name="sFilename2">`String`: Filename name for After</param>
    ''' <param name="sZipFilename">`String`: Filename name of created ZIP file</param>
    ''' <param name="bShowMsg">`Boolean`: If `True` display the msg box</param>
    Public Sub ShowRepairCompactMsg(sFilename1 As String, sFilename2 As String, sZipFilename As String, bShowMsg As Boolean)
        Dim sMsg As String
        ' An empty backup or ZIP filename is replaced by a message stating that no such file was
        ' created.
        sMsg = MSG_SUCCESS & vbNewLine & vbNewLine &
               MSG_BEFORE & vbNewLine & SSUtils.Box(sFilename1, 0, 0, "", "") & vbNewLine & vbNewLine &
               MSG_AFTER & vbNewLine & SSUtils.Box(CStr(IIf(sFilename2 = "", MSG_AFTER_NO_BKUP, sFilename2)), 0, 0, "", "") & vbNewLine & SSUtils.Box(CStr(IIf(sZipFilename = "", MSG_AFTER_NO_ZIP, sZipFilename)), 0, 0, "", "")

        SSUtils.ShowError(sMsg, bShowMsg, False, True, vbInformation)
    End Sub

    ''' <summary>
    ''' Creates the password part of the connection string used for ACCDB files.
    ''' </summary>
    ''' <param name="bUseDBPassword">`Boolean`: If `True` the DB has a password</param>
    ''' <param name="sDBPassword">`String`: Contains either an empty string (if `bDBHasPassword = False`) or the password for the MDB/AccDB</param>
    ''' <return>`String`: ";pwd=xxxx" if bDBPassword is True or "" if False</return>
    Public Function GetConnectStrACE(bUseDBPassword As Boolean, sDBPassword As String) As String
        Dim sConn As String
        If bUseDBPassword Then
            ' The password is appended without quotes, e.g. ";pwd=abc"; with bUseDBPassword False
            ' an empty string is returned.
            sConn = STR_PWD_ACC2007 & sDBPassword
        Else
            sConn = ""
        End If
        GetConnectStrACE = sConn
    End Function

    ''' <summary>
    ''' Creates a connection string using the passed arguments.
    ''' Assumes that Microsoft.ACE.OLEDB.12.0 is always used.
    ''' </summary>
    ''' <param name="sProvider">`String`: Set to the ADODB Provider name (Microsoft.Jet.OLEDB.4.0 or Microsoft.ACE.OLEDB.12.0)</param>
    ''' <param name="sSrcFilename">`String`: Contains the full path of the source DB</param>
    ''' <param name="bUseDBPassword">`Boolean`: If `True` the DB has a password</param>
    ''' <param name="sDBPassword">`String`: Contains either an empty string (if `bDBHasPassword = False`) or the password for the MDB/AccDB</param>
    ''' <param name="bUseWkgrpSecurity">`Boolean`: If `True` the DB uses Workgroup Security</param>
    ''' <param name="sWkgrpInfoFile">`String`: Contains either an empty string (if `bUseWkgrpSecurity = False`) or the WGI filename for the MDB</param>
    ''' <param name="sDBUsername">`String`: Contains either an empty string (if `bUseWkgrpSecurity = False`) or the username for the MDB</param>
    ''' <param name="sDBUserPassword">`String`: Contains either an empty string (if `bUseWkgrpSecurity = False` or the users passwrd is blank) or the username 's password for the MDB</param>
    ''' <returns>`String`: Created connection string</returns>
    Public Function GetConnectStrJET(ByRef sProvider As String, sSrcFilename As String, bUseDBPassword As Boolean, sDBPassword As String, bUseWkgrpSecurity As Boolean, sWkgrpInfoFile As String, sDBUsername As String, sDBUserPassword As String, bAddDBType As Boolean, nDBType As Integer) As String

        ' The caller's provider variable is always overwritten with the ACE 12.0 provider,
        ' whatever it held before.
        sProvider = STR_JET_OLEDB_PROVIDER_2007

        Dim sConn As String

        ' Engine Type is appended only when requested and nDBType is 4 or more; e.g. nDBType = 5
        ' adds "Jet OLEDB:Engine Type=5;", while 0 adds nothing.
        sConn = STR_PROVIDER & sProvider & ";" & _
                "Data Source=""" & sSrcFilename & """;" & _
                IIf(bAddDBType And nDBType >= 4, "Jet OLEDB:Engine Type=" & nDBType & ";", "")

        ' The password is wrapped in double quotes, e.g. Jet OLEDB:Database Password="abc";
        If bUseDBPassword Then sConn = sConn & "Jet OLEDB:Database Password=""" & sDBPassword & """;"

        ' Workgroup security needs all three entries together: system database file, user ID and
        ' user password.
        If bUseWkgrpSecurity Then
            sConn = sConn & _
                "Jet OLEDB:System database=""" & sWkgrpInfoFile & """;" & _
                "User ID=""" & sDBUsername & """;" & _
                "Password=""" & sDBUserPassword & """;"
        End If

        GetConnectStrJET = sConn

    End Function

    ''' <summary>
    ''' Gets the Jet OLEDB:Engine Type from the passed DB.
    ''' </summary>
    ''' <param name="nDBType">`integer`: DB Type</param>
    ''' <param name="sSrcFilename">`String`: Contains the full path of the source DB</param>
    ''' <param name="bUseDBPassword">`Boolean`: If `True` the DB has a password</param>
    ''' <param name="sDBPassword">`String`: Contains either an empty string (if `bDBHasPassword = False`) or the password for the MDB/AccDB</param>
    ''' <param name="bUseWkgrpSecurity">`Boolean`: If `True` the DB uses Workgroup Security</param>
    ''' <param name="sWkgrpInfoFile">`String`: Contains either an empty string (if `bUseWkgrpSecurity = False`) or the WGI filename for the MDB</param>
    ''' <param name="sDBUsername">`String`: Contains either an empty string (if `bUseWkgrpSecurity = False`) or the username for the MDB</param>
    ''' <param name="sDBUserPassword">`String`: Contains either an empty string (if `bUseWkgrpSecurity = False` or the users passwrd is blank) or the username 's password for the MDB</param>
    ''' <param name="bShowMsg">`Boolean`: If `True` display the error information in a msg box</param>
    ''' <returns>`Long`: `0` if successful otherwise the error code</returns>
    Public Function GetAccessDBEngineType(ByRef nDBType As Integer, sSrcFilename As String, bUseDBPassword As Boolean, sDBPassword As String, bUseWkgrpSecurity As Boolean, sWkgrpInfoFile As String, sDBUsername As String, sDBUserPassword As String, Optional bShowMsg As Boolean = True) As Long

        Dim lErrNum As Integer = 0
        Dim sConn As String = ""
        Dim sProvider As String = ""
        Try
            ' Reset first so a failed lookup leaves 0 in the caller's variable.
            nDBType = 0

            ' Get the Jet OLEDB:Engine Type using the connection string without Jet OLEDB:Engine Type.
            sConn = GetConnectStrJET(sProvider, sSrcFilename, bUseDBPassword, sDBPassword, bUseWkgrpSecurity, sWkgrpInfoFile, sDBUsername, sDBUserPassword, False, 0)
            ' Both passwords are blanked in this logged copy so neither appears on the console;
            ' the real connection uses sConn.
            Console.WriteLine("DBType Conn:" & GetConnectStrJET(sProvider, sSrcFilename, False, "", bUseWkgrpSecurity, sWkgrpInfoFile, sDBUsername, "", False, 0))
            Console.WriteLine("Provider:" & sProvider)
            Dim adoConnection As New ADODB.Connection
            With adoConnection
                .Provider = sProvider
                .Open(sConn)
                ' The engine type is read from the provider property of the open connection, which
                ' is why a full open with credentials is needed.
                nDBType = .Properties(STR_JET_OLEDB_ENGINE_TYPE).Value
                .Close()
            End With
            ' Releasing the COM object here frees the connection without waiting for garbage
            ' collection.
            Runtime.InteropServices.Marshal.ReleaseComObject(adoConnection)
            adoConnection = Nothing
        Catch ex As Exception
            SSUtils.ShowErrorEx(ex, ERR_NO_DB_ENGINE_TYPE & vbNewLine & vbNewLine &
                            "Source Filename:" & vbNewLine &
                            SSUtils.Box(sSrcFilename, 0, 0, "", "") & vbNewLine & vbNewLine &
                            WGI_FILENAME & vbNewLine &
                            SSUtils.Box(sWkgrpInfoFile, 0, 0, "", ""), bShowMsg, True, False)
            ' Err.Number holds the caught exception's code, so any failure returns non-zero.
            lErrNum = Err.Number
        End Try
        GetAccessDBEngineType = lErrNum

    End Function

    ''' <summary>
    '''  Repair/Compact the passed DB.
    ''' </summary>
    ''' <param name="sSrcFilename">`String`: Contains the full path of the source DB</param>
    ''' <param name="bUseDBPassword">`Boolean`: If `True` the DB has a password</param>
    ''' <param name="sDBPassword">`String`: Contains either an empty string (if `bDBHasPassword = False`) or the password for the MDB/AccDB</param>
    ''' <param name="bUseWkgrpSecurity">`Boolean`: If `True` the DB uses Workgroup Security</param>
    ''' <param name="sWkgrpInfoFile">`String`: Contains either an empty string (if `bUseWkgrpSecurity = False`) or the WGI filename for the MDB</param>
    ''' <param name="sDBUsername">`String`: Contains either an empty string (if `bUseWkgrpSecurity = False`) or the username for the MDB</param>
    ''' <param name="sDBUserPassword">`String`: Contains either an empty string (if `bUseWkgrpSecurity = False` or the users passwrd is blank) or the username 's password for the MDB</param>
    ''' <returns>`Long`: `0` if successful otherwise the error code</returns>
    Public Function RepairCompactDB(sSrcFilename As String, bUseDBPassword As Boolean, sDBPassword As String, bUseWkgrpSecurity As Boolean, sWkgrpInfoFile As String, sDBUsername As String, sDBUserPassword As String, Optional bShowMsg As Boolean = True) As Long

        Dim lErrNum As Long = 0
        Dim lEngineType As Long

        Dim sSrcFileExt As String
        ' A filename without an extension makes Remove throw here, before the Try, so the
        ' exception reaches the caller instead of being reported below.
        sSrcFileExt = System.IO.Path.GetExtension(sSrcFilename).Remove(0, 1)
        Dim sDestFilename As String

        ' The compacted copy is written under a second name in the source folder with the same
        ' extension, and only replaces the source once compaction succeeds.
        sDestFilename = SSUtils.FindNextFilename(System.IO.Path.GetDirectoryName(sSrcFilename), System.IO.Path.GetFileNameWithoutExtension(sSrcFilename), sSrcFileExt, "_", 2, 1, False)

        Try

            ' INI, Handle ACCDB files (Access 2007 or higher)
            If InStr(sSrcFilename, FILE_EXT_ACCDB, CompareMethod.Text) > 0 Then

                ' DOCS, May 29, 2013
                ' You will need Microsoft DAO to use DBEngine. This can either come with Office or as the Microsoft Access Runtime
                Dim oDBEngine As Microsoft.Office.Interop.Access.Dao.DBEngine
                ' This branch is taken when "accdb" appears anywhere in the full path,
                ' case-insensitive, not only in the extension; every other path goes through JRO
                ' below.
                oDBEngine = New Microsoft.Office.Interop.Access.Dao.DBEngine
                Dim sConn As String
                ' Only the database password is passed here; workgroup file, user name and user
                ' password are not used for ACCDB files.
                sConn = GetConnectStrACE(bUseDBPassword, sDBPassword)
                ' DOCS, Oct 23, 2013
                ' AccessDB 2013 is still returning version 14, not 15
                Try
                    oDBEngine.CompactDatabase(sSrcFilename, sDestFilename, Nothing, Nothing, sConn)
                Finally
                    Runtime.InteropServices.Marshal.ReleaseComObject(oDBEngine)
                End Try

            Else

                Dim sProvider As String = ""
                Dim nDBType As Integer = 0

                ' The engine type must be known before compacting so the destination can be
                ' created in the same format as the source.
                lEngineType = GetAccessDBEngineType(nDBType, sSrcFilename, bUseDBPassword, sDBPassword, bUseWkgrpSecurity, sWkgrpInfoFile, sDBUsername, sDBUserPassword, bShowMsg)
                If lEngineType <> 0 Then
                    ' The failure was already reported by GetAccessDBEngineType; -1 makes
                    ' Exit_This skip the file swap and signals failure to the caller.
                    lErrNum = -1
                    GoTo Exit_This
                End If

                Dim sSrcConn As String = GetConnectStrJET(sProvider, sSrcFilename, bUseDBPassword, sDBPassword, bUseWkgrpSecurity, sWkgrpInfoFile, sDBUsername, sDBUserPassword, True, nDBType)
                ' Both connection strings carry the same Engine Type, e.g. "Jet OLEDB:Engine
                ' Type=5;", so the destination keeps the source's format.
                Dim sDestConn As String = GetConnectStrJET(sProvider, sDestFilename, bUseDBPassword, sDBPassword, bUseWkgrpSecurity, sWkgrpInfoFile, sDBUsername, sDBUserPassword, True, nDBType)
                Dim oJE As New JRO.JetEngine
                Try
                    Call oJE.CompactDatabase(sSrcConn, sDestConn)
                Finally
                    Runtime.InteropServices.Marshal.ReleaseComObject(oJE)
                End Try

            End If

        Catch ex As Exception

            SSUtils.ShowErrorEx(ex, ERR_RC_DB & vbNewLine & vbNewLine &
                                    "Source Filename:" & vbNewLine &
                                    SSUtils.Box(sSrcFilename, 0, 0, "", "") & vbNewLine & vbNewLine &
                                    "Destination Filename:" & vbNewLine &
                                    SSUtils.Box(sDestFilename, 0, 0, "", ""), bShowMsg, True, False)
            lErrNum = Err.Number

        End Try

Exit_This:

        ' The source is touched only when compaction reported no error.
        If lErrNum = 0 Then

            Try

                ' If no destination file was produced, nothing is replaced and 0 is still
                ' returned.
                If System.IO.File.Exists(sDestFilename) Then
                    ' The source is deleted before the move; if the move then throws, the
                    ' compacted data exists only under sDestFilename.
                    System.IO.File.Delete(sSrcFilename)
                    System.IO.File.Move(sDestFilename, sSrcFilename)
                End If
            Catch ex As Exception

                SSUtils.ShowErrorEx(ex, ERR_RC_DB & vbNewLine & vbNewLine &
                                        "Source Filename:" & vbNewLine &
                                        SSUtils.Box(sSrcFilename, 0, 0, "", "") & vbNewLine & vbNewLine &
                                        "Destination Filename:" & vbNewLine &
                                        SSUtils.Box(sDestFilename, 0, 0, "", ""), bShowMsg, True, False)
                lErrNum = Err.Number

            End Try
        End If

        RepairCompactDB = lErrNum

    End Function

    ''' <summary>
    ''' Gets the MS Access version description using the DAO DBEngine.
    ''' </summary>
    ''' <param name="sSrcFilename">`String`: Contains the full path of the source DB</param>
    ''' <param name="sVersion">`String`: Version string</param>
    ''' <param name="bShowMsgBox">`Boolean`: If `True` display the error information in a msg box</param>
    ''' <param name="bLogFileWrite">`Boolean`: If `True` writes the error infromation to a the log file</param>
    ''' <param name="bOutputConsole">`Boolean`: If `True` outputs the error information to the console</param>
    ''' <returns>`Integer`: the version number if successful otherwise the error code</returns>
    Public Function GetAccessDbVersion(sSrcFilename As String, ByRef sVersion As String, Optional bShowMsgBox As Boolean = True, Optional bLogFileWrite As Boolean = False, Optional bOutputConsole As Boolean = False) As Integer

        sVersion = ""
        Dim lErr As Integer

        Try

            Dim oDBEngine As Microsoft.Office.Interop.Access.Dao._DBEngine
            oDBEngine = New Microsoft.Office.Interop.Access.Dao.DBEngine
            Dim oDB As Microsoft.Office.Interop.Access.Dao.Database = oDBEngine.OpenDatabase(sSrcFilename)

            ' The database's Version value is converted to Integer, e.g. "12.0" becomes 12; on
            ' success that number is the return value.
            lErr = oDB.Version
            oDB.Close()
            Runtime.InteropServices.Marshal.ReleaseComObject(oDBEngine)
            ' Any number not listed falls to "Unknown", but the number is still returned.
            Select Case lErr
                Case 2
                    sVersion = "Microsoft Access 2"
                Case 7
                    sVersion = "Microsoft Access 95"
                Case 8
                    sVersion = "Microsoft Access 97"
                Case 9
                    sVersion = "Microsoft Access 2000"
                Case 10
                    sVersion = "Microsoft Access 2003"
                Case 12
                    sVersion = "Microsoft Access 2007-2010"
                Case 14
                    sVersion = "Microsoft Access 2013-2016"
                Case Else
                    sVersion = "Microsoft Access (Unknown)"
            End Select

        Catch ex As Exception

            SSUtils.ShowErrorEx(ex, ERR_CHK_DB_VERSION & vbNewLine & vbNewLine &
                                    "Source Filename:" & vbNewLine &
                                    SSUtils.Box(sSrcFilename, 0, 0, "", ""), bShowMsgBox, bLogFileWrite, bOutputConsole)
            ' On failure sVersion stays "" and the error code is returned instead of a version.
            lErr = Err.Number

        End Try

        GetAccessDbVersion = lErr

    End Function

    ''' <summary>
    ''' Tests for the JRO Object (JRO.DLL)
    ''' </summary>
    ''' <param name="bShowMsgBox">`Boolean`: If `True` display the error information in a msg box</param>
    ''' <param name="bLogFileWrite">`Boolean`: If `True` writes the error infromation to a the log file</param>
    ''' <param name="bOutputConsole">`Boolean`: If `True` outputs the error information to the console</param>
    ''' <returns>`Long`: `0` if successful otherwise the error code</returns>
    Public Function CheckJRO(Optional bShowMsgBox As Boolean = True, Optional bLogFileWrite As Boolean = False, Optional bOutputConsole As Boolean = False) As Long

        Dim lErr As Long

        lErr = 0
        Try
            ' Creating and immediately releasing the object only proves the JRO COM class can be
            ' instantiated on this machine.
            Runtime.InteropServices.Marshal.ReleaseComObject(New JRO.JetEngine)
        Catch ex As Exception
            SSUtils.ShowErrorEx(ex, ERR_CHK_JRO, bShowMsgBox, bLogFileWrite, bOutputConsole)
            lErr = Err.Number
        End Try

        CheckJRO = lErr

    End Function

    ''' <summary>
    ''' Tests for the DAO Object (Microsoft.Office.Interop.Access.Dao.dll)
    ''' </summary>
    ''' <param name="bShowMsgBox">`Boolean`: If `True` display the error information in a msg box</param>
    ''' <param name="bLogFileWrite">`Boolean`: If `True` writes the error infromation to a the log file</param>
    ''' <param name="bOutputConsole">`Boolean`: If `True` outputs the error information to the console</param>
    ''' <returns>`Long`: `0` if successful otherwise the error code</returns>
    Public Function CheckDAO(Optional bShowMsgBox As Boolean = True, Optional bLogFileWrite As Boolean = False, Optional bOutputConsole As Boolean = False) As Long

        Dim lErr As Long

        lErr = 0
        Try
            ' Same check for DAO: instantiation alone shows the Access runtime is registered.
            Runtime.InteropServices.Marshal.ReleaseComObject(New Microsoft.Office.Interop.Access.Dao.DBEngine)
        Catch ex As Exception
            SSUtils.ShowErrorEx(ex, ERR_CHK_DAO, bShowMsgBox, bLogFileWrite, bOutputConsole)
            lErr = Err.Number
        End Try

        CheckDAO = lErr

    End Function

End Module
