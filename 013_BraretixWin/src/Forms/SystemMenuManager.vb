' Mirrors a list of SystemMenuCommand objects into a window's system menu. The constructor fetches
' the menu handle, starts command IDs at 1000 and hooks a SystemMenuNativeWindow that dispatches
' clicks. After that, each Inserted or Removed event on Commands adds or deletes one menu item. A
' separator is placed before the first custom item and removed with the last one. When the control
' is disposed, the handlers are detached and the window hook released, and later list changes no
' longer reach the menu.
Imports Braretix.Shared.Collections
Imports System.Runtime.InteropServices

Namespace Forms
''' <summary>
''' This class exposes the logic that is able to manipulate the system menu
''' of a window.
''' </summary>
Public Class SystemMenuManager

    ''' <summary>
    ''' These are the Win32 menu flags MF_SEPARATOR, MF_BYCOMMAND and MF_BYPOSITION.
    ''' </summary>
    Private Const SeparatorSystemMenuItemId As Integer = &H800
    Private Const SystemMenuReferenceByCommand As Integer = &H0
    Private Const SystemMenuReferenceByPosition As Integer = &H400

    Public Const WindowCloseSeparatorMenuDefaultPosition As Integer = 5

    ''' <summary>
    ''' The control whose system menu is manipulated by this instance.
    ''' </summary>
    Public ReadOnly Property Control() As System.Windows.Forms.Control
        Get
            Return m_Control
        End Get
    End Property
    Private m_Control As System.Windows.Forms.Control

    ''' <summary>
    ''' The custom commands that were added to the system menu.
    ''' </summary>
    Public ReadOnly Property Commands() As PowerList(Of SystemMenuCommand)
        Get
            Return m_Commands
        End Get
    End Property
    Private m_Commands As New PowerList(Of SystemMenuCommand)()

    Private m_SystemMenuHandle As IntPtr
    Private m_NativeWindow As SystemMenuNativeWindow

    <DllImport("user32.dll")> _
        Private Shared Function GetSystemMenu(ByVal hWnd As IntPtr, ByVal bRevert As Boolean) As IntPtr

    End Function

    <DllImport("user32.dll")> _
        Private Shared Function InsertMenu(ByVal hMenu As IntPtr, ByVal wPosition As Integer, ByVal wFlags As Integer, ByVal wIDNewItem As Integer, ByVal lpNewItem As String) As Boolean

    End Function

    <DllImport("user32.dll")> _
        Private Shared Function DeleteMenu(ByVal hMenu As IntPtr, ByVal wPosition As Integer, ByVal wFlags As Integer) As Boolean

    End Function


    ''' <summary>
    ''' Creates a system menu manager.
    ''' </summary>
    ''' <param name="control">The window on which you want to add/remove the commands.</param>
    Public Sub New(ByVal control As System.Windows.Forms.Control, ByVal customCommandsPosition As System.Int32)
        Me.m_Control = control

        ' Reading Control.Handle creates the window handle if needed; bRevert False returns the
        ' window's modifiable copy of its menu.
        Me.m_SystemMenuHandle = GetSystemMenu(Me.Control.Handle, False)
        ' IDs grow by one for each inserted command and are never reused, so a removed command's
        ' ID is not given to a later one.
        Me.m_CurrentCommandId = 1000
        ' This is the zero-based menu position where the next item goes, kept just past the last
        ' custom item.
        Me.m_CustomCommandsMenuItemInsertPosition = customCommandsPosition
        Me.m_NativeWindow = New SystemMenuNativeWindow(Me)

        AddHandler Me.Commands.Inserted, AddressOf Me.OnCommandInserted
        AddHandler Me.Commands.Removed, AddressOf Me.OnCommandRemoved
        AddHandler Me.Control.Disposed, AddressOf Me.OnControlDisposed
    End Sub

    Public Sub New(ByVal control As System.Windows.Forms.Control)
        Me.New(control, WindowCloseSeparatorMenuDefaultPosition)
    End Sub

    Private Sub OnCommandInserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of SystemMenuCommand))

        ' The event fires after the element is added, so Count 1 means the first command. Example
        ' with start position 5: the separator goes at 5, the first command at 6 and the second at
        ' 7, leaving the position at 8. Menu order follows insertion order, not the list index.
        If Me.Commands.Count = 1 Then
            InsertMenu(Me.m_SystemMenuHandle, Me.m_CustomCommandsMenuItemInsertPosition, SystemMenuReferenceByPosition Or SeparatorSystemMenuItemId, 0, String.Empty)
            Me.m_CustomCommandsMenuItemInsertPosition += 1
        End If

        ' The ID is set before InsertMenu because the same value becomes the item's command ID and
        ' is what the native window matches against wParam.
        e.Element.SetSystemMenuId(Me.m_CurrentCommandId)

        InsertMenu(Me.m_SystemMenuHandle, Me.m_CustomCommandsMenuItemInsertPosition, SystemMenuReferenceByPosition, e.Element.SystemMenuId, e.Element.DisplayName)


        Me.m_CurrentCommandId += 1
        Me.m_CustomCommandsMenuItemInsertPosition += 1
    End Sub

    Private Sub OnCommandRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of SystemMenuCommand))

        ' The item is deleted by command ID, so its menu position does not matter.
        DeleteMenu(Me.m_SystemMenuHandle, e.Element.SystemMenuId, SystemMenuReferenceByCommand)

        If Me.Commands.Count = 0 Then
            ' The separator is removed at the start position, so it only goes
            ' once the last command has been removed.
            DeleteMenu(Me.m_SystemMenuHandle, Me.m_CustomCommandsMenuItemInsertPosition - 2, SystemMenuReferenceByPosition)
            Me.m_CustomCommandsMenuItemInsertPosition -= 1
        End If

        ' Continuing the example: removing one of two commands takes the position from 8 to 7.
        ' Removing the last one deletes the separator at 7 - 2 = 5 and leaves the position back at
        ' 5.
        Me.m_CustomCommandsMenuItemInsertPosition -= 1
    End Sub

    Private Sub OnControlDisposed(ByVal sender As Object, ByVal e As EventArgs)
        RemoveHandler Me.Commands.Inserted, AddressOf Me.OnCommandInserted
        RemoveHandler Me.Commands.Removed, AddressOf Me.OnCommandRemoved
        RemoveHandler Me.Control.Disposed, AddressOf Me.OnControlDisposed
        Me.m_Control = Nothing
        Me.m_NativeWindow.ReleaseHandle()
    End Sub

    Private m_CurrentCommandId As Integer
    Private m_CustomCommandsMenuItemInsertPosition As Integer
End Class
End Namespace
