' Suspends and resumes painting of a control by sending WM_SETREDRAW through user32, optionally
' counting nested calls per control in a shared dictionary. With countCalls, only the first
' suspend stops drawing and only the last resume restarts it; without it, each call acts at once
' and discards any count.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

Namespace Controls
  Public NotInheritable Class LayoutLogic
    Private Sub New()
    End Sub
    Private Const WmSetRedraw As Integer = &HB
    Private Shared m_Locks As New Dictionary(Of Control, Integer)

    Public Shared Sub SuspendLayout(ByVal control As Control)
      SuspendLayout(control, False)
    End Sub

    Public Shared Sub SuspendLayout(ByVal control As Control, ByVal countCalls As Boolean)
      Dim doIt As Boolean
      If countCalls Then
        doIt = Not m_Locks.ContainsKey(control)
        Dim val As Integer
        m_Locks.TryGetValue(control, val)
        ' For example, the first counted suspend stores 1 and stops drawing; a second stores 2 and
        ' does nothing more.
        m_Locks.Item(control) = val + 1
      Else
        If m_Locks.ContainsKey(control) Then
          m_Locks.Remove(control)
        End If
        doIt = True
      End If
      If doIt AndAlso control.Visible Then
        SendMessage(control.Handle, WmSetRedraw, New IntPtr(0), IntPtr.Zero)
      End If
    End Sub


    Public Shared Sub ResumeLayout(ByVal control As Control)
      ResumeLayout(control, False)
    End Sub
    Public Shared Sub ResumeLayout(ByVal control As Control, ByVal countCalls As Boolean)
      Dim doIt As Boolean
      If countCalls Then
        Dim val As Integer
        m_Locks.TryGetValue(control, val)
        ' For example, a count of 2 drops to 1 and drawing stays off; a count of 1, or no entry,
        ' turns drawing back on.
        If val <= 1 Then
          doIt = True
        Else
          m_Locks.Item(control) = val - 1
        End If
      Else
        doIt = True
      End If

      If doIt Then
        If control.Visible Then
          SendMessage(control.Handle, WmSetRedraw, New IntPtr(-1), IntPtr.Zero)
          ' Refresh repaints what was missed while redraw was off.
          control.Refresh()
        End If
        If m_Locks.ContainsKey(control) Then
          m_Locks.Remove(control)
        End If
      End If
    End Sub

    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function SendMessage(
      ByVal hWnd As IntPtr, ByVal wMsg As Int32,
      ByVal wParam As IntPtr, ByVal lParam As IntPtr) _
                        As IntPtr
    End Function
  End Class
End Namespace
