Option Strict Off
Option Explicit On

Imports Microsoft.Win32
''' <summary>
''' Every helper in this module ends in an On Error target that at most closes the open key, so
''' failures never raise to the caller. They show only in the return value: Nothing for the
''' readers and False for the writers.
''' </summary>
Module modRegRead

    ''' <summary>
    ''' These values only select a root in the Select Case blocks. Any value not listed falls to
    ''' Case Else and uses HKEY_CURRENT_USER.
    ''' </summary>
    Public Enum HKEYS
        HKEY_CLASSES_ROOT = &H80000000
        HKEY_CURRENT_USER = &H80000001
        HKEY_LOCAL_MACHINE = &H80000002
        HKEY_USERS = &H80000003
        HKEY_PERFORMANCE_DATA = &H80000004
    End Enum

    'Reads the desired value.
    'If lOptionalHKey is not specified, the default
    'key to read from will be HKEY_CURRENT_USER.
    Function RegRead(ByVal sKey As String, ByVal sValueName As String, Optional ByVal lOptionalHKey As HKEYS = HKEYS.HKEY_CURRENT_USER) As String
        ' A missing key makes OpenSubKey return Nothing, so the GetValue call below raises and the
        ' function returns Nothing rather than a string. A key that cannot be opened for lack of
        ' access ends the same way.
        On Error GoTo vbRoutineError

        Dim sValue As String
        Dim K As RegistryKey

        Select Case lOptionalHKey
            Case HKEYS.HKEY_CLASSES_ROOT
                'UPGRADE_WARNING: Registry property Registry.ClassesRoot has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                K = Registry.ClassesRoot.OpenSubKey(sKey)
                ' The key is opened read-only and the value is converted with CStr, so a DWORD
                ' holding 5 comes back as "5". An array value such as REG_BINARY or REG_MULTI_SZ
                ' cannot be converted, and the function returns Nothing.
                sValue = CStr(K.GetValue(sValueName))
                K.Close()

            Case HKEYS.HKEY_LOCAL_MACHINE
                'UPGRADE_WARNING: Registry property Registry.LocalMachine has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                K = Registry.LocalMachine.OpenSubKey(sKey)
                sValue = CStr(K.GetValue(sValueName))
                K.Close()

            Case HKEYS.HKEY_USERS
                'UPGRADE_WARNING: Registry property Registry.Users has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                K = Registry.Users.OpenSubKey(sKey)
                sValue = CStr(K.GetValue(sValueName))
                K.Close()

            Case HKEYS.HKEY_PERFORMANCE_DATA
                'UPGRADE_WARNING: Registry property Registry.PerformanceData has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                K = Registry.PerformanceData.OpenSubKey(sKey)
                sValue = CStr(K.GetValue(sValueName))
                K.Close()

            Case Else
                'UPGRADE_WARNING: Registry property Registry.CurrentUser has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                K = Registry.CurrentUser.OpenSubKey(sKey)
                sValue = CStr(K.GetValue(sValueName))
                K.Close()

        End Select

        RegRead = sValue
        Exit Function

vbRoutineError:
        If K IsNot Nothing Then K.Close()

    End Function

    'Reads the value names of the desired key.
    'If lOptionalHKey is not specified, the default
    'key to read from will be HKEY_CURRENT_USER.
    Function RegReadValueNames(ByVal sKey As String, Optional ByVal lOptionalHKey As HKEYS = HKEYS.HKEY_CURRENT_USER) As String()
        On Error GoTo vbRoutineError

        Dim sValue() As String
        Dim K As RegistryKey

        ' This is only a starting value, and every branch below replaces it. The root itself is
        ' never closed, because K is reassigned to the opened subkey.
        K = Registry.CurrentUser

        Select Case lOptionalHKey
            Case HKEYS.HKEY_CLASSES_ROOT
                'UPGRADE_WARNING: Registry property Registry.ClassesRoot has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                K = Registry.ClassesRoot

            Case HKEYS.HKEY_LOCAL_MACHINE
                'UPGRADE_WARNING: Registry property Registry.LocalMachine has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                K = Registry.LocalMachine

            Case HKEYS.HKEY_USERS
                'UPGRADE_WARNING: Registry property Registry.Users has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                K = Registry.Users

            Case HKEYS.HKEY_PERFORMANCE_DATA
                'UPGRADE_WARNING: Registry property Registry.PerformanceData has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                K = Registry.PerformanceData

            Case Else
                'UPGRADE_WARNING: Registry property Registry.CurrentUser has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                K = Registry.CurrentUser

        End Select

        ' A missing key gives Nothing here, so the next line raises and the function returns
        ' Nothing. An existing key with no values returns an empty array instead, so callers must
        ' test for Nothing before using Length.
        K = K.OpenSubKey(sKey)
        sValue = K.GetValueNames
        K.Close()

        RegReadValueNames = sValue
        Exit Function

vbRoutineError:

    End Function

    ''' <summary>
    ''' Writes sValue as a string value and creates the key first. A value that is empty or only
    ''' whitespace is not written; the value name is deleted instead. In that case the result is
    ''' True only if the delete worked, so a name that did not exist gives False. A non-blank value
    ''' is stored untrimmed. Nothing for sValue raises on Trim and returns False.
    ''' </summary>
    Function RegWrite(ByVal sKey As String, ByVal sValueName As String, ByVal sValue As String, Optional ByVal lOptionalHKey As HKEYS = HKEYS.HKEY_CURRENT_USER) As Boolean
        On Error GoTo vbRoutineError

        If sValue.Trim().Length > 0 Then

            Dim K As RegistryKey

            ' This must come before OpenSubKey(sKey, True), which returns Nothing for a key that
            ' does not exist yet. Its result is ignored. If creation fails, the open below yields
            ' Nothing, SetValue raises, and the function returns False.
            Call RegCreate(sKey, lOptionalHKey)
            Select Case lOptionalHKey
                Case HKEYS.HKEY_CLASSES_ROOT
                    'UPGRADE_WARNING: Registry property Registry.ClassesRoot has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                    K = Registry.ClassesRoot.OpenSubKey(sKey, True)
                    K.SetValue(sValueName, sValue)
                    K.Close()

                Case HKEYS.HKEY_LOCAL_MACHINE
                    'UPGRADE_WARNING: Registry property Registry.LocalMachine has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                    K = Registry.LocalMachine.OpenSubKey(sKey, True)
                    K.SetValue(sValueName, sValue)
                    K.Close()

                Case HKEYS.HKEY_USERS
                    'UPGRADE_WARNING: Registry property Registry.Users has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                    K = Registry.Users.OpenSubKey(sKey, True)
                    K.SetValue(sValueName, sValue)
                    K.Close()

                Case HKEYS.HKEY_PERFORMANCE_DATA
                    'UPGRADE_WARNING: Registry property Registry.PerformanceData has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                    K = Registry.PerformanceData.OpenSubKey(sKey, True)
                    K.SetValue(sValueName, sValue)
                    K.Close()

                Case Else
                    'UPGRADE_WARNING: Registry property Registry.CurrentUser has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                    K = Registry.CurrentUser.OpenSubKey(sKey, True)
                    K.SetValue(sValueName, sValue)
                    K.Close()
            End Select

            ' Reached only when every call above succeeded. Any failure jumps past this line and
            ' leaves the default False.
            RegWrite = True
        Else
            If RegDelete(sKey, sValueName, lOptionalHKey) Then
                RegWrite = True
            End If
        End If

        Exit Function

vbRoutineError:

    End Function

    'Creates the desired key.
    'If lOptionalHKey is not specified, the default
    'key to create in will be HKEY_CURRENT_USER.
    '
    Function RegCreate(ByVal sKey As String, Optional ByVal lOptionalHKey As HKEYS = HKEYS.HKEY_CURRENT_USER) As Boolean
        On Error GoTo vbRoutineError

        Select Case lOptionalHKey
            Case HKEYS.HKEY_CLASSES_ROOT
                'UPGRADE_WARNING: Registry property Registry.ClassesRoot has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                Registry.ClassesRoot.CreateSubKey(sKey).Close()

            Case HKEYS.HKEY_LOCAL_MACHINE
                'UPGRADE_WARNING: Registry property Registry.LocalMachine has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                Registry.LocalMachine.CreateSubKey(sKey).Close()

            Case HKEYS.HKEY_USERS
                'UPGRADE_WARNING: Registry property Registry.Users has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                Registry.Users.CreateSubKey(sKey).Close()

            Case HKEYS.HKEY_PERFORMANCE_DATA
                'UPGRADE_WARNING: Registry property Registry.PerformanceData has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                Registry.PerformanceData.CreateSubKey(sKey).Close()

            Case Else
                'UPGRADE_WARNING: Registry property Registry.CurrentUser has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                Registry.CurrentUser.CreateSubKey(sKey).Close()

        End Select

        RegCreate = True
        Exit Function

vbRoutineError:

    End Function


    ''' <summary>
    ''' Deletes one value, never the key. DeleteValue raises when the value name does not exist, and
    ''' OpenSubKey returns Nothing for a missing key, so both cases return False.
    ''' </summary>
    Function RegDelete(ByVal sKey As String, ByVal sValueName As String, Optional ByVal lOptionalHKey As HKEYS = HKEYS.HKEY_CURRENT_USER) As Boolean

        On Error GoTo vbRoutineError

        Select Case lOptionalHKey
            Case HKEYS.HKEY_CLASSES_ROOT
                Dim K1 As RegistryKey
                'UPGRADE_WARNING: Registry property Registry.ClassesRoot has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                K1 = Registry.ClassesRoot.OpenSubKey(sKey, True)
                Using K1
                    K1.DeleteValue(sValueName)
                End Using

            Case HKEYS.HKEY_LOCAL_MACHINE
                Dim K3 As RegistryKey
                'UPGRADE_WARNING: Registry property Registry.LocalMachine has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                K3 = Registry.LocalMachine.OpenSubKey(sKey, True)
                Using K3
                    K3.DeleteValue(sValueName)
                End Using

            Case HKEYS.HKEY_USERS
                Dim K2 As RegistryKey
                'UPGRADE_WARNING: Registry property Registry.Users has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                K2 = Registry.Users.OpenSubKey(sKey, True)
                Using K2
                    K2.DeleteValue(sValueName)
                End Using

            Case HKEYS.HKEY_PERFORMANCE_DATA
                Dim K4 As RegistryKey
                'UPGRADE_WARNING: Registry property Registry.PerformanceData has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                K4 = Registry.PerformanceData.OpenSubKey(sKey, True)
                Using K4
                    K4.DeleteValue(sValueName)
                End Using

            Case Else
                Dim K As RegistryKey
                'UPGRADE_WARNING: Registry property Registry.CurrentUser has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                K = Registry.CurrentUser.OpenSubKey(sKey, True)
                Using K
                    K.DeleteValue(sValueName)
                End Using

        End Select

        RegDelete = True
        Exit Function

vbRoutineError:

    End Function

End Module
