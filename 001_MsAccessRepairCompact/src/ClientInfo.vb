Imports System.Management

''' <summary>
''' The operating system's name and serial number, read from WMI's Win32_OperatingSystem.
''' </summary>
Public Class ClientInfo
    Implements IDisposable

    Public ReadOnly Property OSName As String = ""
    Public ReadOnly Property SerialNumber As String = ""

    Public Sub New()
        ' Each returned instance overwrites both values, so the last one wins; when the query
        ' returns none, both keep their empty defaults.
        Using searcher As New ManagementObjectSearcher("SELECT Caption, SerialNumber FROM Win32_OperatingSystem")
            For Each mo As ManagementObject In searcher.Get()
                _OSName = CStr(mo("Caption"))
                _SerialNumber = CStr(mo("SerialNumber"))
                mo.Dispose()
            Next
        End Using
    End Sub

    ''' <summary>
    ''' There is nothing to release here, because the searcher and each object are already disposed
    ''' in the constructor.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
