' Stand-in for the COM class registry of Windows (CoCreateInstance): these machines have none.
' libole32.so (ole32.c) hands every CLSID that Mono asks it to create to Create below, which makes
' the matching managed stand-in and returns its IUnknown; Mono wraps that in a COM wrapper.
' Wrap gives the same for an object that a stand-in hands out, through the tear-offs of ole32.c.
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

    <DllImport("ole32")>
    Private Shared Function ComTearOff(ccw As IntPtr, slots As Integer) As IntPtr
    End Function

    <DllImport("ole32")>
    Private Shared Function ComTearOffOriginal(p As IntPtr) As IntPtr
    End Function

    ''' <summary>A COM wrapper of impl, which Marshal.ReleaseComObject accepts, as Windows hands out.</summary>
    Public Shared Function Wrap(impl As Object) As Object
        Dim ccws As New List(Of IntPtr)
        For Each t In impl.GetType.GetInterfaces
            Dim attr = CType(Attribute.GetCustomAttribute(t, GetType(InterfaceTypeAttribute)), InterfaceTypeAttribute)
            Dim bIUnknownOnly = attr IsNot Nothing AndAlso attr.Value = ComInterfaceType.InterfaceIsIUnknown
            ccws.Add(Marshal.GetComInterfaceForObject(impl, t))
            ComTearOff(ccws.Last, If(bIUnknownOnly, 3, 7) + t.GetMethods.Length)
        Next
        ccws.Add(Marshal.GetIUnknownForObject(impl))
        Wrap = Marshal.GetObjectForIUnknown(ComTearOff(ccws.Last, 3))
        ccws.ForEach(Sub(p) Marshal.Release(p))
    End Function

    ''' <summary>The stand-in behind a COM wrapper that Wrap made, or o itself when it is none.</summary>
    Public Shared Function Unwrap(o As Object) As Object
        If Not Marshal.IsComObject(o) Then Return o
        Dim pUnk = Marshal.GetIUnknownForObject(o)
        Unwrap = Marshal.GetObjectForIUnknown(ComTearOffOriginal(pUnk))
        Marshal.Release(pUnk)
    End Function
End Class
