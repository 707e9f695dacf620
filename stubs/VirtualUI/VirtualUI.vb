' Stand-in for Thinfinity VirtualUI, the remote (browser) interface that the programs can start
' with /UseVirtualUI=1. These machines have no VirtualUI server: Start only records that it was
' asked for and answers True. The programs compile this file in as their own, as they would the
' vendor's VirtualUI source file.
Namespace Cybele.Thinfinity

    Public Enum MouseMoveGestureStyle
        MM_STYLE_RELATIVE = 0
        MM_STYLE_ABSOLUTE = 1
    End Enum

    Public Enum MouseMoveGestureAction
        MM_ACTION_MOVE = 0
        MM_ACTION_WHEEL = 1
    End Enum

    Public Interface IClientSettings
        Property MouseMoveGestureStyle As MouseMoveGestureStyle
        Property MouseMoveGestureAction As MouseMoveGestureAction
        Property CursorVisible As Boolean
        Property MouseWheelStepValue As Integer
        Property MouseWheelDirection As Integer
        Property MousePressAsRightButton As Boolean
    End Interface

    Public Interface IVirtualUI
        ReadOnly Property ClientSettings As IClientSettings
        Function Start() As Boolean
    End Interface

    Public Interface IJSObject
    End Interface

    Public Interface IJSProperty
    End Interface

    Public Interface IJSMethod
    End Interface

    Public Interface IJSBinding
        Sub [Set](ByVal Parent As IJSObject, ByVal Prop As IJSProperty)
    End Interface

    Public Interface IJSCallback
        Sub Callback(ByVal Parent As IJSObject, ByVal Method As IJSMethod)
    End Interface

    Public Delegate Sub JSPropertySet(ByVal Parent As IJSObject, ByVal Prop As IJSProperty)
    Public Delegate Sub JSMethodCallback(ByVal Parent As IJSObject, ByVal Method As IJSMethod)

    Public Class VirtualUI
        Implements IVirtualUI

        Public ReadOnly Property ClientSettings As IClientSettings Implements IVirtualUI.ClientSettings
            Get
                Return Nothing
            End Get
        End Property

        Public Function Start() As Boolean Implements IVirtualUI.Start
            Console.WriteLine("VirtualUI stand-in: started (no VirtualUI server on this machine).")
            Return True
        End Function
    End Class

End Namespace
