' Gathers machine-identifying values and network information from WMI and the registry, and maps
' paths on mapped drives to UNC form. GetUniqueMachineKey(nOrder) picks one source: digital
' product ID, product ID, base-board serial, first MAC address or machine name. The parameterless
' overload tries those sources in enum order until one yields a non-empty string. Each source
' catches its own failures and returns an empty string or empty array, which is what lets the
' fallback chain move on. GetNetworkAdapters builds a DataTable whose columns come from WmiList
' and fills one row per Win32_NetworkAdapter instance through AddNetworkAdapterRow, so WmiList
' defines both the table schema and the properties copied.
Option Compare Text

Imports System.Management
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports System.Data


Public Module SSUtilsSysMgmt

    '*************************************************************************************
    '** Date Created:  11/02/02
    '*************************************************************************************
    Public Const ERR_ADDING_ADAPTER_INFO As String = "Error in adding adapter information"
    Public Const ERR_QUERY_WMI_DATA As String = "Error occurred querying for WMI data"

    '*************************************************************************************
    '** Desc: Unique System Info
    '** Date Created:	04/09/2003
    '*************************************************************************************
    Public Const WMI_AdapterType As String = "AdapterType"
    Public Const WMI_AdapterTypeID As String = "AdapterTypeID"
    Public Const WMI_AutoSense As String = "AutoSense"
    Public Const WMI_Availability As String = "Availability"
    Public Const WMI_Caption As String = "Caption"
    Public Const WMI_ConfigManagerErrorCode As String = "ConfigManagerErrorCode"
    Public Const WMI_ConfigManagerUserConfig As String = "ConfigManagerUserConfig"
    Public Const WMI_CreationClassName As String = "CreationClassName"
    Public Const WMI_Description As String = "Description"
    Public Const WMI_DeviceID As String = "DeviceID"
    Public Const WMI_ErrorCleared As String = "ErrorCleared"
    Public Const WMI_ErrorDescription As String = "ErrorDescription"
    Public Const WMI_Index As String = "Index"
    Public Const WMI_InstallDate As String = "InstallDate"
    Public Const WMI_Installed As String = "Installed"
    Public Const WMI_LastErrorCode As String = "LastErrorCode"
    Public Const WMI_MACAddress As String = "MACAddress"
    Public Const WMI_Manufacturer As String = "Manufacturer"
    Public Const WMI_MaxNumberControlled As String = "MaxNumberControlled"
    Public Const WMI_MaxSpeed As String = "MaxSpeed"
    Public Const WMI_Name As String = "Name"
    Public Const WMI_NetConnectionID As String = "NetConnectionID"
    Public Const WMI_NetConnectionStatus As String = "NetConnectionStatus"
    Public Const WMI_NetworkAddresses As String = "NetworkAddresses"
    Public Const WMI_PermanentAddress As String = "PermanentAddress"
    Public Const WMI_PNPDeviceID As String = "PNPDeviceID"
    Public Const WMI_PowerManagementCapabilities As String = "PowerManagementCapabilities"
    Public Const WMI_PowerManagementSupported As String = "PowerManagementSupported"
    Public Const WMI_ProductName As String = "ProductName"
    Public Const WMI_ServiceName As String = "ServiceName"
    Public Const WMI_Speed As String = "Speed"
    Public Const WMI_Status As String = "Status"
    Public Const WMI_StatusInfo As String = "StatusInfo"
    Public Const WMI_SystemCreationClassName As String = "SystemCreationClassName"
    Public Const WMI_SystemName As String = "SystemName"
    Public Const WMI_TimeOfLastReset As String = "TimeOfLastReset"

    ''' <summary>
    ''' The order here sets the DataTable column order; CreateNetworkAdaptersStructure and
    ''' AddNetworkAdapterRow both iterate this array, so adding a name adds a column and a copied
    ''' WMI property together. Names must stay unique, since DataColumnCollection.Add rejects a
    ''' duplicate column name.
    ''' </summary>
    Public WmiList() As String = { _
        WMI_AdapterType, _
        WMI_AdapterTypeID, _
        WMI_AutoSense, _
        WMI_Availability, _
        WMI_Caption, _
        WMI_ConfigManagerErrorCode, _
        WMI_ConfigManagerUserConfig, _
        WMI_CreationClassName, _
        WMI_Description, _
        WMI_DeviceID, _
        WMI_ErrorCleared, _
        WMI_ErrorDescription, _
        WMI_Index, _
        WMI_InstallDate, _
        WMI_Installed, _
        WMI_LastErrorCode, _
        WMI_MACAddress, _
        WMI_Manufacturer, _
        WMI_MaxNumberControlled, _
        WMI_MaxSpeed, _
        WMI_Name, _
        WMI_NetConnectionID, _
        WMI_NetConnectionStatus, _
        WMI_NetworkAddresses, _
        WMI_PermanentAddress, _
        WMI_PNPDeviceID, _
        WMI_PowerManagementCapabilities, _
        WMI_PowerManagementSupported, _
        WMI_ProductName, _
        WMI_ServiceName, _
        WMI_Speed, _
        WMI_Status, _
        WMI_StatusInfo, _
        WMI_SystemCreationClassName, _
        WMI_SystemName, _
        WMI_TimeOfLastReset}

    '*************************************************************************************
    '** Function: GetUniqueMachineID
    '** Desc:This function will return some unique machine id information.
    '** Date Created:	04/09/2003
    '*************************************************************************************
    Public Function GetUniqueMachineID() As String
        ' Obtain in-parameters for the method
        Dim connection As ConnectionOptions = New ConnectionOptions()
        ' Stays empty if WMI returns no Win32_BaseBoard instance, so callers get "" both when
        ' there is no data and when an error occurs.
        Dim bsSerialNumber As String = ""

        Try

            ' Create a scope for a specific namespace
            Dim ms As ManagementScope = New ManagementScope( _
                "\\" + Environment.MachineName, connection)

            ' Create a query object
            Dim q As ObjectQuery = New ObjectQuery( _
                "SELECT SerialNumber FROM Win32_BaseBoard")


            ' Create an object searcher and give it the scope & query that we want
            Dim bq As ManagementObjectSearcher = New ManagementObjectSearcher(ms, q)

            ' Create a collection of all the BaseBoard instances
            Dim bms As ManagementObjectCollection = bq.Get()

            ' Retrieve the data from the collection
            Dim bmo As ManagementObject
            ' With several base-board instances, each overwrites the previous value, so the last
            ' one enumerated wins; a Nothing SerialNumber makes ToString throw, and the Catch
            ' turns that into "".
            For Each bmo In bms
                bsSerialNumber = bmo("SerialNumber").ToString()
            Next

            ' Dispose runs only on the success path, because an exception skips it.
            bq.Dispose()
        Catch
            bsSerialNumber = ""
        End Try

        GetUniqueMachineID = bsSerialNumber
    End Function

    ''' <summary>
    ''' Returns the base-board serial with every occurrence of each given string removed, in
    ''' argument order; for example, "AB-12 34" with "-" and " " becomes "AB1234". The call on the
    ''' next line resolves to the parameterless overload.
    ''' </summary>
    Public Function GetUniqueMachineID(ByVal ParamArray sRemove() As String) As String
        Dim sMID As String = GetUniqueMachineID()
        Dim i, num As Integer

        ' With no arguments UBound is -1, so the loop does not run and the serial comes back
        ' unchanged.
        num = UBound(sRemove)
        Try
            For i = 0 To num
                sMID = sMID.Replace(sRemove(i), "")
            Next
        Catch
            ' An empty or Nothing removal string makes String.Replace throw, and the whole result
            ' then becomes "".
            sMID = ""
        End Try
        GetUniqueMachineID = sMID
    End Function

    '************************************************************************/
    '* Function: GetMacAddresses()
    '* Desc:   
    '* Params: None
    '* Returns: String array of MAC addresses
    '************************************************************************/
    Function GetMacAddresses() As String()
        ' Starts as a zero-length array, so a machine with no IP-enabled adapter returns an empty
        ' array, not Nothing.
        Dim saMacArr() As String = {}
        Dim mo As ManagementObject
        Dim i As Integer

        Try
            i = 0

            ' Obtain in-parameters for the method
            Dim connection As ConnectionOptions = New ConnectionOptions()

            ' Create a scope for a specific namespace
            Dim ms As ManagementScope = New ManagementScope( _
                "\\" + Environment.MachineName + "\root\cimv2", _
                connection)

            ' Create a query object
            Dim q As ObjectQuery = New ObjectQuery( _
                "SELECT * FROM Win32_NetworkAdapterConfiguration")

            ' Create an object searcher and give it the scope & query that we want
            Dim mq As ManagementObjectSearcher = New ManagementObjectSearcher(ms, q)

            ' Create a collection of all the ManagementObject instances
            Dim tm As ManagementObjectCollection = mq.Get()

            ' Retrieve the data from the collection
            For Each mo In tm
                ' Only adapters with IPEnabled true contribute; ReDim Preserve grows the array by
                ' one each time and keeps WMI enumeration order, so index 0 is the first
                ' IP-enabled adapter found.
                If (mo("IPEnabled")) Then
                    ReDim Preserve saMacArr(i)
                    saMacArr(i) = mo("MacAddress")
                    i += 1
                End If
            Next

            ' This code may not be executed if an exception is thrown.
            mq.Dispose()
        Catch
            ' Code that executes if an exception is thrown.
            ReDim saMacArr(-1)
        End Try

        ' After any failure the Catch has reset the array to zero length, which discards addresses
        ' gathered before the exception.
        Return saMacArr
    End Function

    '************************************************************************/
    '* Function: GetDigitalProductID
    '* Desc:   Gets the machine's registry key for XP machines and the serial number
    '*   of the machine return and empty key for non-XP machines.
    '* Params: none
    '* Returns: String - Machine key
    '************************************************************************/
    Function GetDigitalProductID() As String
        ' The alphabet that each remainder below indexes; its length must stay 24 to match the
        ' divisor.
        Dim sChar As String = "BCDFGHJKMPQRTVWXY2346789"
        Dim sPID As String = ""
        ' Holds 15 bytes (indices 0 to 14) read as one little-endian number: index 14 is the most
        ' significant, which is why the inner loop starts there.
        Dim bDPID(14) As Byte
        Dim nData As Short
        Dim i, j As Integer
        Dim cClientInfo As ClientInfo

        Try

            cClientInfo = New ClientInfo

            ' Check to see if this is an XP machine
            If (cClientInfo.OSName.Contains("Windows XP")) Then
                ' On XP, copies 15 bytes starting at index 52 of the DigitalProductID registry
                ' value; a missing key or a shorter value throws, and the function returns "".
                Array.Copy( _
                    CType(Microsoft.Win32.Registry.LocalMachine.OpenSubKey( _
                    "Software\Microsoft\Windows NT\CurrentVersion", False).GetValue("DigitalProductID"), Byte()), _
                    52, _
                    bDPID, _
                    0, _
                    15)

                ' Each of the 25 passes divides the 15-byte number by 24 in place, from the most
                ' significant byte down, leaving the remainder in nData; prepending the matching
                ' character builds the string from right to left.
                For j = 0 To 24
                    nData = 0
                    For i = 14 To 0 Step -1
                        ' nData is below 24 on entry, so nData*256 Xor a byte is at most
                        ' 23*256+255 = 6143, which fits a Short, and the quotient stored back is
                        ' at most 255, which fits a Byte. Xor acts as addition here because the
                        ' low 8 bits of nData*256 are zero.
                        nData = CType((nData * 256) Xor bDPID(i), Short)
                        bDPID(i) = CType(Int(nData / 24), Byte)
                        nData = CType(nData Mod 24, Short)
                    Next

                    sPID = sChar.Substring(nData, 1) + sPID
                Next

                ' Inserting at 20, 15, 10 and then 5, in descending order, keeps the earlier
                ' positions valid and turns 25 characters into five groups of five joined by
                ' dashes.
                For i = 4 To 1 Step -1
                    sPID = sPID.Insert(i * 5, "-")
                Next
            Else
                ' Other systems use ClientInfo's SerialNumber instead, so the two branches return
                ' strings of different shapes.
                sPID = cClientInfo.SerialNumber
            End If

            ' Dispose is skipped if anything above throws.
            cClientInfo.Dispose()

        Catch ex As Exception
            sPID = ""
        End Try

        Return sPID
    End Function

    '************************************************************************/
    '* Function: GetProductID
    '* Desc:   Gets the machine's registry key for XP machines and the serial number
    '*   of the machine for non-XP machines
    '* Params: none
    '* Returns: String - Machine key
    '************************************************************************/
    Function GetProductID() As String
        ' On XP this reads the ProductID string under Windows\CurrentVersion, a different key from
        ' GetDigitalProductID's, and other systems fall back to the same ClientInfo serial; any
        ' exception, including a missing key, yields "".
        Dim sPID As String = ""
        Try
            Dim cClientInfo As ClientInfo

            cClientInfo = New ClientInfo

            ' Check to see if this is an XP machine
            If (cClientInfo.OSName.Contains("Windows XP")) Then
                sPID = CType(Microsoft.Win32.Registry.LocalMachine.OpenSubKey( _
                    "Software\Microsoft\Windows\CurrentVersion", False).GetValue( _
                    "ProductID"), String)
            Else
                sPID = cClientInfo.SerialNumber
            End If

            cClientInfo.Dispose()

        Catch ex As Exception
            sPID = ""
        End Try

        Return sPID
    End Function

    '************************************************************************/
    '* Function: GetUniqueMachineKey()
    '* Desc:   This function will return a unique machine key with which
    '*   a given machine can be identified.
    '* Params: None
    '* Returns: String
    '************************************************************************/
    Function GetUniqueMachineKey(ByVal nOrder As enumUniqueMachineKey) As String
        ' Every path sets sRet: to the chosen source, or to the machine name when the value is
        ' unknown or the source throws. Sources that catch internally return "" instead of
        ' throwing, and that "" is passed through unchanged.
        Dim sRet As String

        Try
            Select Case nOrder
                Case enumUniqueMachineKey.UMK_DIG_PROD_ID
                    sRet = GetDigitalProductID()
                Case enumUniqueMachineKey.UMK_PROD_ID
                    sRet = GetProductID()
                Case enumUniqueMachineKey.UMK_PROC_ID
                    sRet = GetUniqueMachineID()
                Case enumUniqueMachineKey.UMK_MAC_ADDR
                    ' With no IP-enabled adapter the array is empty, so (0) throws and the Catch
                    ' falls back to the machine name.
                    sRet = GetMacAddresses()(0)
                Case enumUniqueMachineKey.UMK_MACHINE_NAME
                    sRet = SSUtils.GetMachineName()
                Case Else
                    sRet = SSUtils.GetMachineName()
            End Select
        Catch ex As Exception
            sRet = SSUtils.GetMachineName()
        End Try

        Return sRet

    End Function

    Public Function GetUniqueMachineKey() As String
        'uses the first nonempty unique key in the list
        Dim ekey As String = ""
        ' The trial order follows the numeric values of enumUniqueMachineKey, so reordering its
        ' members changes which source is preferred.
        Dim nI = enumUniqueMachineKey.UMK_DIG_PROD_ID

        ' Tries each enum value upward from UMK_DIG_PROD_ID until one gives a non-empty key or the
        ' value passes UMK_MACHINE_NAME. If all are empty, the last attempt's result is returned.
        Do
            ekey = GetUniqueMachineKey(nI)
            If ekey <> "" Then
                Exit Do
            Else
                nI = nI + 1
            End If
        Loop Until nI > enumUniqueMachineKey.UMK_MACHINE_NAME

        Return ekey
    End Function

    ''' <summary>
    ''' Returns a UNC path for a file on a network drive, or the input unchanged for other drives
    ''' and for paths already starting with "\\". After a failure the error is reported and "" is
    ''' returned, because Finally assigns sUNCPath in every case.
    ''' </summary>
    Function GetUNCPath(ByVal sFilePath As String, _
                        Optional ByVal bShowMsgBox As Boolean = True, _
                        Optional ByVal bLogFileWrite As Boolean = False, _
                        Optional ByVal bOutputConsole As Boolean = False) As String
        Dim sUNCPath As String = ""

        Try
            ' A path shorter than two characters, or Nothing, throws here and ends in "".
            If (sFilePath.Substring(0, 2) = "\\") Then
                sUNCPath = sFilePath
            Else
                Dim moSessionObj As ManagementObject = New ManagementObject

                ' Replace the "\" in the Path, else Moniker Parse will return error.
                moSessionObj.Path = New ManagementPath( _
                    String.Format("Win32_LogicalDisk='{0}'", (System.IO.Path.GetPathRoot(sFilePath)).Substring(0, 2)))

                ' Checking if provided drive is Network drive.
                If (System.Convert.ToUInt32(moSessionObj("DriveType")) = 4) Then
                    ' Joins the uppercased provider name with everything after the drive letter
                    ' and colon: "Z:\data\db.mdb" on a drive whose provider is "\\srv\share" gives
                    ' "\\SRV\SHARE\data\db.mdb", and only the provider part changes case.
                    sUNCPath = moSessionObj("ProviderName").ToString.ToUpper & sFilePath.Substring(2)
                Else
                    sUNCPath = sFilePath
                End If

                moSessionObj.Dispose()
            End If
        Catch ex As Exception
            SSUtils.ShowErrorEx(ex, "Error in GetUNCPath", _
                              bShowMsgBox, bLogFileWrite, bOutputConsole)
        Finally
            GetUNCPath = sUNCPath
        End Try
    End Function

    ''' <summary>
    ''' SearchCriteria is appended verbatim after WHERE, so "NetEnabled = True" produces "SELECT *
    ''' FROM Win32_NetworkAdapter WHERE NetEnabled = True". Returns Nothing if it fails before the
    ''' table is created, and a partly filled table if it fails during enumeration.
    ''' </summary>
    Public Function GetNetworkAdapters(Optional ByVal SearchCriteria As String = "", _
                                               Optional ByVal bShowMsgBox As Boolean = False, _
                                               Optional ByVal bLogFileWrite As Boolean = False, _
                                               Optional ByVal bOutputConsole As Boolean = False) As DataTable
        Dim dt As DataTable = Nothing
        Try

            Dim connection As ConnectionOptions = New ConnectionOptions()
            Dim ms As ManagementScope = New ManagementScope( _
                "\\" + Environment.MachineName, connection)

            Dim q As ObjectQuery = New ObjectQuery( _
                "SELECT * FROM Win32_NetworkAdapter" + _
                IIf((SearchCriteria = ""), "", " WHERE " + SearchCriteria))

            Dim adapterq As ManagementObjectSearcher = New ManagementObjectSearcher(ms, q)

            ' Create the dataTable structure.
            dt = CreateNetworkAdaptersStructure()

            For Each queryObj As ManagementObject In adapterq.Get()
                ' The caller's display and logging flags are not passed on here, so errors on
                ' single properties are never shown or logged.
                AddNetworkAdapterRow(dt, queryObj, False, False, False)
            Next

            adapterq.Dispose()

        Catch ex As Exception
            SSUtils.ShowErrorEx(ex, ERR_QUERY_WMI_DATA, _
                                bShowMsgBox, bLogFileWrite, bOutputConsole)
        Finally
            GetNetworkAdapters = dt
        End Try
    End Function

    ''' <summary>
    ''' Copies each WmiList property of queryObj into a new row as a string. A property that is
    ''' missing, or that CStr cannot convert, is reported and left unset, and the row is still
    ''' added.
    ''' </summary>
    Private Sub AddNetworkAdapterRow(ByRef dt As DataTable, _
                              ByRef queryObj As ManagementObject, _
                              Optional ByVal bShowMsgBox As Boolean = False, _
                              Optional ByVal bLogFileWrite As Boolean = False, _
                              Optional ByVal bOutputConsole As Boolean = False)

        Dim dr As DataRow = dt.NewRow
        For Each Entry As String In WmiList
            Try
                dr(Entry) = CStr(queryObj(Entry))
            Catch ex As Exception
                SSUtils.ShowErrorEx(ex, ERR_ADDING_ADAPTER_INFO + SSUtils.Box(Entry, 0, 0, "", ""), _
                                bShowMsgBox, bLogFileWrite, bOutputConsole)
            End Try
        Next

        dt.Rows.Add(dr)
    End Sub

    ''' <summary>
    ''' Each column takes the DataColumn default type, String, and is named exactly like the WMI
    ''' property it will receive.
    ''' </summary>
    Private Function CreateNetworkAdaptersStructure() As DataTable
        Dim dt As DataTable = New DataTable

        For Each Entry As String In WmiList
            dt.Columns.Add(New DataColumn(Entry))
        Next

        CreateNetworkAdaptersStructure = dt
    End Function

End Module
