' Extends the table layout panel so that a mouse press on a non-client area (the Win32 message
' WM_NCLBUTTONDOWN) first moves keyboard focus into the panel. It searches depth-first for the
' first visible label. If there is none, it falls back to the first visible non-combo-box leaf
' control met on the way, and then to the panel itself. Base message handling always runs
' afterwards.
Imports System.Runtime.InteropServices
Imports Infragistics.Win
Imports System.Windows.Forms

Namespace UIGeneration
    Public Class TablePanel
        Inherits TableLayoutPanel

        Private Const WM_NCLBUTTONDOWN As Integer = &HA1
        ''' <summary>
        ''' Fallback candidate recorded during the label search; it is cleared at the start of each
        ''' search so a stale control from an earlier click is never focused.
        ''' </summary>
        Private m_VisibleControl As Control = Nothing

        <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
        Protected Overrides Sub WndProc(ByRef m As Message)
            If m.Msg = WM_NCLBUTTONDOWN Then
                If Not SetControlOnFocus() Then
                    Me.Select()
                    Me.Focus()
                End If
            End If
            MyBase.WndProc(m)
        End Sub

        Private Function SetControlOnFocus() As Boolean
            m_VisibleControl = Nothing
            If SetLabelOnFocus(Me.Controls) Then Return True
            If m_VisibleControl IsNot Nothing Then
                m_VisibleControl.Select()
                m_VisibleControl.Focus()
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Controls with children only recurse and are never candidates themselves. Invisible
        ''' labels are skipped, and visible labels end the search at once, so only non-label leaves
        ''' are remembered.
        ''' </summary>
        Private Function SetLabelOnFocus(ByVal ctrls As ControlCollection) As Boolean
            For Each ctrl As Control In ctrls
                If ctrl.Controls.Count > 0 Then
                    If SetLabelOnFocus(ctrl.Controls) Then
                        Return True
                    Else
                        Continue For
                    End If
                End If
                If TypeOf ctrl Is Label Then
                    If Not ctrl.Visible Then
                        Continue For
                    End If
                    ctrl.Select()
                    ctrl.Focus()
                    Return True
                End If
                ' Combo boxes are excluded from the fallback, so a click never lands focus on one.
                If Not TypeOf ctrl Is ComboBox Then
                    If ctrl.Visible AndAlso (m_VisibleControl Is Nothing) Then m_VisibleControl = ctrl
                End If
            Next
            Return False
        End Function
    End Class
End Namespace
