' Wraps a VirtualUI COM object and exposes its client-side mouse and cursor settings through
' IClientSettings. Every property reads from or writes to m_VirtualUI.ClientSettings while the
' wrapped object is present. Once the object is absent, getters return fixed fallback values and
' setters are silently ignored. Dispose releases the COM reference and clears the field, after
' which every property uses the fallbacks.
Namespace Cybele.Thinfinity
Public Class ClientSettings
    Implements IClientSettings
    Implements IDisposable

    ''' <summary>
    ''' The argument is stored without a null check, so passing Nothing gives an instance that only
    ''' ever reports the fallback values.
    ''' </summary>
    Public Sub New(ByVal virtualUI As IVirtualUI)
        m_VirtualUI = virtualUI
    End Sub

    Private m_VirtualUI As IVirtualUI
    ''' <summary>
    ''' Finalization reuses Dispose, so a finalized instance releases its COM reference if Dispose
    ''' was never called.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Dispose()
    End Sub

    ''' <summary>
    ''' Marshal.ReleaseComObject decrements the runtime callable wrapper's reference count. Setting
    ''' the field to Nothing afterwards means a second call, for example from Finalize after an
    ''' explicit Dispose, finds Nothing and skips the release.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        If Not m_VirtualUI Is Nothing Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_VirtualUI)
        End If
        m_VirtualUI = Nothing
    End Sub

    Public Property MouseMoveGestureStyle() As MouseMoveGestureStyle Implements IClientSettings.MouseMoveGestureStyle
        Get
            If Not m_VirtualUI Is Nothing Then
                Return m_VirtualUI.ClientSettings.MouseMoveGestureStyle
            End If

            ' This is the fallback when no VirtualUI object is held, such as after Dispose.
            Return Cybele.Thinfinity.MouseMoveGestureStyle.MM_STYLE_ABSOLUTE
        End Get
        Set(ByVal value As MouseMoveGestureStyle)
            ' Without a wrapped object the assigned value is discarded, so a later read returns
            ' the fallback rather than what was set.
            If Not m_VirtualUI Is Nothing Then
                m_VirtualUI.ClientSettings.MouseMoveGestureStyle = value
            End If
        End Set
    End Property
    Public Property MouseMoveGestureAction() As MouseMoveGestureAction Implements IClientSettings.MouseMoveGestureAction
        Get
            If Not m_VirtualUI Is Nothing Then
                Return m_VirtualUI.ClientSettings.MouseMoveGestureAction
            End If

            ' This is the fallback action when no VirtualUI object is held.
            Return Cybele.Thinfinity.MouseMoveGestureAction.MM_ACTION_MOVE
        End Get
        Set(ByVal value As MouseMoveGestureAction)
            If Not m_VirtualUI Is Nothing Then
                m_VirtualUI.ClientSettings.MouseMoveGestureAction = value
            End If
        End Set
    End Property
    Public Property CursorVisible() As Boolean Implements IClientSettings.CursorVisible
        Get
            If Not m_VirtualUI Is Nothing Then
                Return m_VirtualUI.ClientSettings.CursorVisible
            End If

            Return True
        End Get
        Set(ByVal value As Boolean)
            If Not m_VirtualUI Is Nothing Then
                m_VirtualUI.ClientSettings.CursorVisible = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The getter follows the same pattern as the other properties: it forwards when the object is
    ''' present and otherwise returns the fixed value below.
    ''' </summary>
    Public Property MouseWheelStepValue() As Integer Implements IClientSettings.MouseWheelStepValue
        Get
            If Not m_VirtualUI Is Nothing Then
                Return m_VirtualUI.ClientSettings.MouseWheelStepValue
            End If

            Return 120
        End Get
        Set(ByVal value As Integer)
            If Not m_VirtualUI Is Nothing Then
                m_VirtualUI.ClientSettings.MouseWheelStepValue = value
            End If
        End Set
    End Property
    Public Property MouseWheelDirection() As Integer Implements IClientSettings.MouseWheelDirection
        Get
            If Not m_VirtualUI Is Nothing Then
                Return m_VirtualUI.ClientSettings.MouseWheelDirection
            End If

            ' The fallback direction is 1.
            Return 1
        End Get
        Set(ByVal value As Integer)
            If Not m_VirtualUI Is Nothing Then
                m_VirtualUI.ClientSettings.MouseWheelDirection = value
            End If
        End Set
    End Property
    Public Property MousePressAsRightButton() As Boolean Implements IClientSettings.MousePressAsRightButton
        Get
            If Not m_VirtualUI Is Nothing Then
                Return m_VirtualUI.ClientSettings.MousePressAsRightButton
            End If

            ' Without a wrapped object, a press is reported as not mapped to the right button.
            Return False
        End Get
        Set(ByVal value As Boolean)
            If Not m_VirtualUI Is Nothing Then
                m_VirtualUI.ClientSettings.MousePressAsRightButton = value
            End If
        End Set
    End Property


End Class
End Namespace
