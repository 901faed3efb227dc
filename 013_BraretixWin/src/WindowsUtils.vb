Imports System.Runtime.InteropServices

''' <summary>
''' Window helpers shared by the programs: bring another instance's window to the front, keep a
''' window on a screen, and hand over from one form to another.
''' </summary>
Public Module WindowsUtils

    <DllImport("user32.dll")>
    Private Function SetForegroundWindow(hWnd As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")>
    Private Function ShowWindowAsync(hWnd As IntPtr, nCmdShow As Integer) As Boolean
    End Function

    <DllImport("user32.dll")>
    Private Function IsIconic(hWnd As IntPtr) As Boolean
    End Function

    Private Const SW_RESTORE As Integer = 9

    ''' <summary>
    ''' Brings the main window of the process to the front, restoring it when minimized. Throws
    ''' ArgumentException when no process has that id.
    ''' </summary>
    Public Sub FocusProcess(processId As Integer)
        Dim target As Process = Process.GetProcessById(processId)
        Dim handle As IntPtr = target.MainWindowHandle
        If handle = IntPtr.Zero Then Throw New ArgumentException(String.Format("Process {0} has no main window.", processId), NameOf(processId))
        Try
            If IsIconic(handle) Then ShowWindowAsync(handle, SW_RESTORE)
            SetForegroundWindow(handle)
        Catch ex As EntryPointNotFoundException
            ' No user32 (not Windows): the window cannot be raised from here.
        Catch ex As DllNotFoundException
        End Try
    End Sub

    ''' <summary>True when the size covers the whole working area of the screen the form is on.</summary>
    Public Function IsFullScreenSize(size As Size, form As Form) As Boolean
        Dim area As Rectangle = Screen.FromControl(form).WorkingArea
        Return size.Width >= area.Width AndAlso size.Height >= area.Height
    End Function

    ''' <summary>
    ''' The position moved, where needed, so that a window of the form's size placed there lies
    ''' inside the working area of the screen nearest to it.
    ''' </summary>
    Public Function GetLocationInsideScreen(form As Form, position As Point) As Point
        Dim size As Size = If(form.WindowState = FormWindowState.Normal, form.Size, form.RestoreBounds.Size)
        Dim area As Rectangle = Screen.FromPoint(position).WorkingArea
        Dim x As Integer = Math.Max(area.Left, Math.Min(position.X, area.Right - size.Width))
        Dim y As Integer = Math.Max(area.Top, Math.Min(position.Y, area.Bottom - size.Height))
        Return New Point(x, y)
    End Function

    ''' <summary>
    ''' Shows and activates the target form in place of the source: with copyWindowState the
    ''' target takes the source's window state (and its bounds when normal); with hideSource the
    ''' source is hidden.
    ''' </summary>
    Public Sub SwitchWindows(source As Form, target As Form, hideSource As Boolean, copyWindowState As Boolean)
        If copyWindowState Then
            If source.WindowState = FormWindowState.Normal Then
                target.WindowState = FormWindowState.Normal
                target.Bounds = source.Bounds
            Else
                target.WindowState = source.WindowState
            End If
        End If
        target.Show()
        If target.WindowState = FormWindowState.Minimized Then target.WindowState = FormWindowState.Normal
        target.Activate()
        If hideSource Then source.Hide()
    End Sub

End Module
