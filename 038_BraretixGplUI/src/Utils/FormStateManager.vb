' Saves a form's window state, border style, topmost flag and bounds, stretches the form over the
' screen it is on, and can later write those four values back. SetFullScreen calls Save only when
' the form is not already full screen. A second SetFullScreen therefore keeps the first snapshot
' rather than overwriting it with the full-screen values. Restore writes back whatever the last
' Save captured and clears the full-screen flag.
Imports System.Runtime.InteropServices

Namespace Utils
''' <summary>
''' Establish the state a form should be into 
''' depends on its current state
''' </summary>
''' <remarks></remarks>
Public Class FormStateManager

    ''' <summary>
    ''' Win32 call that moves and sizes a window by its handle in a single step: X, Y, width and
    ''' Height are in screen pixels, and flags is a bitmask of SWP_ values.
    ''' </summary>
    Public Declare Sub SetWindowPos Lib "user32.dll" Alias "SetWindowPos" _
    (ByVal hwnd As IntPtr, ByVal hwndInsertAfter As IntPtr, _
   ByVal X As Integer, ByVal Y As Integer, ByVal width As Integer, _
   ByVal Height As Integer, ByVal flags As UInteger)
    Private Const SWP_SHOWWINDOW As Integer = &H40
    Private Shared HWND_TOP As IntPtr = IntPtr.Zero 'top of the Z order

    Private m_WindowState As FormWindowState
    Private m_BorderStyle As FormBorderStyle
    Private m_TopMost As Boolean
    Private m_Bounds As Rectangle


    Private m_TargetForm As Form
    ''' <summary>
    ''' Set by SetFullScreen and cleared only by Restore. It makes Save run once per full-screen
    ''' session.
    ''' </summary>
    Private m_IsFullScreen As Boolean
    Private m_RibbonMinimized As Boolean

    Public Property RibbonMinimized() As Boolean
        Get
            Return m_RibbonMinimized
        End Get
        Set(ByVal value As Boolean)
            m_RibbonMinimized = value
        End Set
    End Property

    Public Sub New(ByVal targetForm As Form)
        MyBase.New()
        Me.m_TargetForm = targetForm
    End Sub

    Public Sub SetFullScreen()
        If m_IsFullScreen = False Then
            m_IsFullScreen = True

            ' The snapshot must be taken before WindowState changes, or it would record the
            ' maximised values.
            Me.Save()

            Me.m_TargetForm.WindowState = FormWindowState.Maximized
            ' Screen.GetBounds(form) gives the whole bounds of the screen holding the form,
            ' taskbar area included. For example, a form on a 1920x1080 screen placed right of the
            ' primary one gets X=1920, Y=0, 1920x1080.
            SetWindowPos(m_TargetForm.Handle, HWND_TOP, _
         Screen.GetBounds(m_TargetForm).Left, Screen.GetBounds(m_TargetForm).Top, _
         Screen.GetBounds(m_TargetForm).Width, Screen.GetBounds(m_TargetForm).Height, _
         SWP_SHOWWINDOW)
        End If
    End Sub

    Private Sub Save()
        Me.m_WindowState = Me.m_TargetForm.WindowState
        Me.m_BorderStyle = Me.m_TargetForm.FormBorderStyle
        Me.m_TopMost = Me.m_TargetForm.TopMost
        Me.m_Bounds = Me.m_TargetForm.Bounds
    End Sub

    Public Sub Restore()
        Me.m_TargetForm.WindowState = Me.m_WindowState
        Me.m_TargetForm.FormBorderStyle = Me.m_BorderStyle
        Me.m_TargetForm.TopMost = Me.m_TopMost
        Me.m_TargetForm.Bounds = Me.m_Bounds
        Me.m_IsFullScreen = False
    End Sub

End Class
End Namespace
