' Subclasses the manager's control window so each WM_SYSCOMMAND (0x112) wParam is compared with
' the SystemMenuId of the manager's commands, and the first match's callback is invoked. The
' Finally block forwards every message to the base WndProc, so default handling, including the
' built-in system menu commands, still runs even if a callback throws.
Namespace Forms
Public Class SystemMenuNativeWindow
    Inherits NativeWindow

    Private Const SystemCommandId As Integer = &H112

    Public ReadOnly Property Manager() As SystemMenuManager
        Get
            Return Me.m_Manager
        End Get
    End Property
    Private m_Manager As SystemMenuManager

    Public Sub New(ByVal manager As SystemMenuManager)
        Me.m_Manager = manager
        Me.AssignHandle(Me.Manager.Control.Handle)
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Try
            If m.Msg = SystemCommandId Then
                Dim commandId As Int32 = m.WParam.ToInt32()

                ' Try to find the command corresponding to clicked command ID.
                Dim cmd As SystemMenuCommand = Me.m_Manager.Commands.FirstOrDefault(Function(sysMenuCmd) sysMenuCmd.SystemMenuId = commandId)
                If cmd IsNot Nothing Then
                    ' Invoke the callback added for the command.
                    cmd.Callback.Invoke(cmd)
                End If
            End If
        Finally
            MyBase.WndProc(m)
        End Try
    End Sub
End Class
End Namespace
