' Locates and loads the native Thinfinity.VirtualUI.DLL once per process, keeping its module
' handle in a shared field. The constructor asks GetDLLDir for the install folder. GetDLLDir first
' tries registry paths named in an OEM.ini file beside the application, then four fixed HKLM keys.
' It reads the x64 or x86 target directory, matching the process bitness. If no directory is found
' or loading fails, the handle stays zero and the next construction tries again.
Option Compare Text
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Text

Imports Microsoft.Win32
Imports System.IO

Namespace Cybele.Thinfinity
Public Class VirtualUILibrary

#Region "Native C++ functions"
    <DllImport("kernel32.dll")> _
    Private Shared Function LoadLibrary(ByVal dllToLoad As String) As IntPtr
    End Function

    <DllImport("kernel32.dll")> _
    Protected Shared Function GetProcAddress(ByVal hModule As IntPtr, ByVal procedureName As String) As IntPtr
    End Function

    <DllImport("kernel32.dll")> _
    Private Shared Function FreeLibrary(ByVal hModule As IntPtr) As Boolean
    End Function

    <DllImport("kernel32.dll")> _
    Private Shared Function GetPrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, _
                                                    ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, _
                                                    ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    End Function
#End Region


    ''' <summary>
    ''' This handle is shared by all instances, and zero means not loaded. It is Protected, as is
    ''' GetProcAddress, so derived types can resolve exports from the loaded module.
    ''' </summary>
    Protected Shared LibHandle As IntPtr = IntPtr.Zero

    Public Sub New()
        ' LoadLibrary returns zero on failure, so both a missing directory and a failed load leave
        ' this condition true for the next instance.
        If LibHandle = IntPtr.Zero Then
            Dim PartnerDLL As String
            Dim WorkingDir As String = GetDLLDir()


            If WorkingDir Is Nothing Then
                Exit Sub
            End If

            PartnerDLL = WorkingDir + "\Thinfinity.VirtualUI.DLL"
            LibHandle = LoadLibrary(PartnerDLL)
        End If
    End Sub

    Private Shared Function GetDLLDir() As String
        Dim Dir As String

        Dim OEMINIFILE As String
        Dim PathKey As StringBuilder
        Dim rk As RegistryKey = Nothing

        ' OEM.ini is optional, and without it only the fixed registry keys below are tried.
        OEMINIFILE = AppDomain.CurrentDomain.BaseDirectory + "\OEM.ini"
        If File.Exists(OEMINIFILE) Then
            PathKey = New StringBuilder(1024)
            Dim PathKey64 As StringBuilder = New StringBuilder(1024)

            ' The empty default leaves the builder empty when the section or key is missing, and
            ' the 1024 capacity caps how much of the value is read.
            GetPrivateProfileString("PATHS", "Key32", "", PathKey, PathKey.Capacity, OEMINIFILE)
            GetPrivateProfileString("PATHS", "Key64", "", PathKey64, PathKey64.Capacity, OEMINIFILE)

            ' Key32 is tried first. Key64 is used only when Key32 is empty or its registry key
            ' fails to open.
            If PathKey.ToString <> "" AndAlso rk Is Nothing Then
                Dim value As String = PathKey.ToString
                ' A leading backslash is stripped because OpenSubKey takes a path relative to
                ' HKLM, so "\SOFTWARE\X" becomes "SOFTWARE\X".
                If value.StartsWith("\") Then
                    value = value.Substring(1)
                End If
                rk = Registry.LocalMachine.OpenSubKey(value, False)
            End If

            If PathKey64.ToString <> "" AndAlso rk Is Nothing Then
                Dim value As String = PathKey64.ToString
                If value.StartsWith("\") Then
                    value = value.Substring(1)
                End If
                rk = Registry.LocalMachine.OpenSubKey(value, False)
            End If
        End If

        ' Each fallback is tried only if every earlier attempt failed: Dev keys come before
        ' non-Dev keys, and Wow6432Node comes before the native view.
        If rk Is Nothing Then
            rk = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\Cybele Software\Setups\Thinfinity\VirtualUI\Dev", False)
        End If

        If rk Is Nothing Then
            rk = Registry.LocalMachine.OpenSubKey("SOFTWARE\Cybele Software\Setups\Thinfinity\VirtualUI\Dev", False)
        End If

        If rk Is Nothing Then
            rk = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\Cybele Software\Setups\Thinfinity\VirtualUI", False)
        End If

        If rk Is Nothing Then
            rk = Registry.LocalMachine.OpenSubKey("SOFTWARE\Cybele Software\Setups\Thinfinity\VirtualUI", False)
        End If

        If Not rk Is Nothing Then
            Using rk
                ' IntPtr.Size is 8 in a 64-bit process, so the value read matches the bitness of
                ' the DLL that can be loaded.
                If IntPtr.Size = 8 Then
                    Dir = CType(rk.GetValue("TargetDir_x64", Nothing), String)
                Else
                    Dir = CType(rk.GetValue("TargetDir_x86", Nothing), String)
                End If
            End Using
        Else
            Dir = Nothing
        End If

        ' Nothing is returned when no key opened or the chosen value is absent, which makes the
        ' constructor exit without loading.
        GetDLLDir = Dir

    End Function

End Class
End Namespace
