' Creates and starts a Cybele.Thinfinity.VirtualUI instance. It logs each step and turns any
' exception into an error number, 0 on success, so the caller can tell whether VirtualUI is
' installed and running.
Imports System.Reflection
Imports Microsoft.Win32
Imports System.Resources

Public Module ThinfinityVirtualUI

#Region "++++  Checking ThinfinityVirtualUI on "
    ''' <summary>
    ''' Module-level, so the started instance stays alive after CheckVirtualUI returns. Because it
    ''' is typed Object, the Start call below is late-bound.
    ''' </summary>
    Private VirtualUI As Object
    '========================================================================================
    Public Function CheckVirtualUI(Optional bShowMsg As Boolean = True) As Long
        '----------------------------------------------------------------------------------------
        Dim lMyRetVal As Long = 0
        '----------------------------------------------------------------------------------------
        Try
            ' If construction throws, the Catch reports it and Start is never called.
            VirtualUI = New Cybele.Thinfinity.VirtualUI()
            SSUtils.LogFileWrite("VirtuaUI: VirtualUI = New Cybele.Thinfinity.VirtualUI()", True, True, True, True)
            ' An exception here is caught the same way, so a non-zero result can mean either
            ' construction or startup failed.
            VirtualUI.Start()
            SSUtils.LogFileWrite("VirtuaUI: Started", True, True, True, True)
        Catch xMyEx As Exception
            SSUtils.ShowErrorEx(xMyEx, "An error occurred while checking for existence of Thinfinity VirtualUI. Please ensure it is installed!", bShowMsg, True)
            ' Inside the Catch, Err.Number holds the caught exception's VB error number, which
            ' becomes the non-zero result.
            lMyRetVal = Err.Number
        End Try
        '----------------------------------------------------------------------------------------
        CheckVirtualUI = lMyRetVal
        '----------------------------------------------------------------------------------------
    End Function
#End Region

End Module
