' Stand-in for the COM class registry of Windows (CoCreateInstance): these machines have none.
' libole32.so (ole32.c) hands every CLSID that Mono asks it to create to Create below, which makes
' the matching managed stand-in and returns its IUnknown; Mono wraps that in a COM wrapper.
Imports System.Runtime.InteropServices

Public Class ComStandIns
    ''' <summary>The IUnknown of a new stand-in for the class clsid, or IntPtr.Zero for an unknown class.</summary>
    Public Shared Function Create(clsid As Guid) As IntPtr
        Dim impl As Object = Nothing
        If clsid = GetType(ADODB.ConnectionClass).GUID Then impl = New ADODB.ConnectionImpl
        If clsid = GetType(JRO.JetEngineClass).GUID Then impl = New JRO.JetEngineImpl
        If clsid = GetType(Microsoft.Office.Interop.Access.Dao.DBEngineClass).GUID Then impl = New Microsoft.Office.Interop.Access.Dao.DBEngineImpl
        If clsid = GetType(TaskScheduler.TaskSchedulerClass).GUID Then impl = New TaskScheduler.TaskServiceImpl
        If impl Is Nothing Then Return IntPtr.Zero
        Return Marshal.GetIUnknownForObject(impl)
    End Function
End Class
