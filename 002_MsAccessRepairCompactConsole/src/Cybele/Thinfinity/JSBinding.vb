' Wraps a JSPropertySet delegate in a COM-visible object, and its Set method passes the parent
' object and the property straight to that delegate. Dispose is empty, so Finalize and explicit
' disposal release nothing.
Imports System.Runtime.InteropServices

Namespace Cybele.Thinfinity

    <ComVisible(True)>
    <ClassInterface(ClassInterfaceType.AutoDual)>
    <ComDefaultInterface(GetType(IJSBinding))>
    Public Class JSBinding
        Implements IJSBinding
        Implements IDisposable


        ''' <summary>
        ''' Delegate given to the constructor. It may be Nothing, and then Set does nothing.
        ''' </summary>
        Private m_Proc As JSPropertySet

        '========================================================================================
        Public Sub New(ByVal Proc As JSPropertySet)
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
        Public Sub [Set](ByVal Parent As IJSObject, ByVal Prop As IJSProperty) Implements IJSBinding.Set
            ' With this guard, a binding built from Nothing can still be called without a
            ' NullReferenceException.
            If Not m_Proc Is Nothing Then
                m_Proc.Invoke(Parent, Prop)
            End If
        End Sub
    End Class

End Namespace
