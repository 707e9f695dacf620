' Wraps a JSMethodCallback delegate in a COM-visible object, and its Callback method passes the
' parent object and the invoked method to that delegate. Dispose is empty, so Finalize and
' explicit disposal release nothing.
Imports System.Runtime.InteropServices

Namespace Cybele.Thinfinity

    <ComVisible(True)>
    <ClassInterface(ClassInterfaceType.AutoDual)>
    <ComDefaultInterface(GetType(IJSCallback))>
    Public Class JSCallback
        Implements IJSCallback, IDisposable

        ''' <summary>
        ''' Delegate given to the constructor. It may be Nothing, and then Callback does nothing.
        ''' </summary>
        Private m_Proc As JSMethodCallback

        '======================================================================================== 
        Public Sub New(ByVal Proc As JSMethodCallback)
            m_Proc = Proc
        End Sub

        '========================================================================================
        Protected Overrides Sub Finalize()
            '----------------------------------------------------------------------------------------
            Dispose()
            '----------------------------------------------------------------------------------------
        End Sub

        '========================================================================================
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        '========================================================================================
        Public Sub Callback(ByVal Parent As IJSObject, ByVal Method As IJSMethod) Implements IJSCallback.Callback
            ' With this guard, a callback built from Nothing can still be invoked without a
            ' NullReferenceException.
            If Not m_Proc Is Nothing Then
                m_Proc.Invoke(Parent, Method)
            End If
        End Sub

    End Class

End Namespace
