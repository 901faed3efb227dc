' A custom control that passes its mouse down, move and up events to a TrendLogManager, which the
' constructor creates only when DesignMode is false. It also claims the arrow keys and a few
' Shift+Space combinations as its own input keys.
Namespace Graphics.TrendLog
    Public Class TrendLogControl
        Inherits Control

Private m_TrendLogManager As TrendLogManager

Public ReadOnly Property TrendLogManager() As TrendLogManager
    Get
        Return m_TrendLogManager
    End Get
End Property

Public Sub New()
    DoubleBuffered = True

    If Not DesignMode Then
        m_TrendLogManager = New TrendLogManager(Me)
    End If
End Sub

Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
    Select Case keyData
        ' Returning True makes these keys reach the control's own key events instead of being used
        ' by the form for focus navigation.
        Case Keys.Down, Keys.Up, Keys.Left, Keys.Right
            Return True
        Case Keys.LButton Or Keys.RButton Or Keys.MButton Or Keys.Space Or Keys.Shift,
             Keys.LButton Or Keys.MButton Or Keys.Space Or Keys.Shift,
             Keys.RButton Or Keys.MButton Or Keys.Space Or Keys.Shift,
             Keys.Back Or Keys.Space Or Keys.Shift
            Return True
    End Select

    Return MyBase.IsInputKey(keyData)
End Function

Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
    ' The base handler, which raises MouseUp, runs when the manager reports True or the button is
    ' not the right one. A right-button release the manager does not claim is therefore swallowed.
    If ControlMouseUp(e) OrElse e.Button <> MouseButtons.Right Then
        MyBase.OnMouseUp(e)
    End If
End Sub

Private Function ControlMouseUp(e As MouseEventArgs) As Boolean
    Return TrendLogManager.ControlMouseUp(e)
End Function

Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
    TrendLogManager.ControlMouseDown(e)

    MyBase.OnMouseDown(e)
End Sub

Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
    TrendLogManager.ControlMouseMove(e)

    MyBase.OnMouseMove(e)
End Sub
    End Class
End Namespace
