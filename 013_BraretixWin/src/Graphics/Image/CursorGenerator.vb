' Builds a Windows cursor from a bitmap by filling an icon-info structure, copying it to unmanaged
' memory and calling CreateIconIndirect, then wraps the returned handle in a WinForms Cursor. One
' native handle and one Cursor are held at a time. Each CreateCursor call first releases the
' previous pair through DisposeCursor, and Dispose does the same. The temporary GDI bitmaps and
' the unmanaged buffer are freed inside CreateCursor once the icon exists.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace Graphics.Image
  Public Class CursorGenerator
    Implements IDisposable

#Region " Fields "
    Private m_Disposed As Boolean

    Private m_LastCursorCreated As Cursor
    Private m_HotSpotPoint As Point
    ''' <summary>
    ''' Native handle returned by CreateIconIndirect. Zero means no cursor is held.
    ''' </summary>
    Private m_CursorPtr As IntPtr

#End Region

#Region " API "
    ''' <summary>
    ''' Sequential layout keeps the field order that the native icon-info structure expects, so
    ''' StructureToPtr writes the fields where user32 reads them.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure IconInfo
      Public fIcon As Boolean
      Public xHotspot As Integer
      Public yHotspot As Integer
      Public hbmMask As IntPtr
      Public hbmColor As IntPtr
    End Structure

    <DllImport("user32.dll")>
    Private Shared Function CreateIconIndirect(ByVal iconInfo As IntPtr) As IntPtr
    End Function

    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto)>
    Public Shared Function DestroyIcon(handle As IntPtr) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("gdi32.dll")>
    Public Shared Function DeleteObject(hObject As IntPtr) As Boolean
    End Function
#End Region

#Region "Properties"

    Public Property LastCursorCreated As Cursor
      Set(value As Cursor)

        ' Disposes the old cursor only when a different instance is assigned, so assigning the
        ' same cursor again leaves it usable.
        If m_LastCursorCreated IsNot Nothing AndAlso m_LastCursorCreated IsNot value Then
          m_LastCursorCreated.Dispose()
          m_LastCursorCreated = Nothing
        End If
        m_LastCursorCreated = value
      End Set
      Get
        Return m_LastCursorCreated
      End Get
    End Property


    Public ReadOnly Property Disposed As Boolean
      Get
        Return m_Disposed
      End Get
    End Property

#End Region

#Region "Methods"

    Public Function CreateCursor(image As Bitmap) As Cursor

      ' Dispose last cursor ( when CursorGenerator is used in a Service might produce Cursor Handle leaks )
      DisposeCursor()

      Dim ptr As IntPtr
      Dim cursorInfo As New IconInfo

      cursorInfo.xHotspot = Me.m_HotSpotPoint.X
      cursorInfo.yHotspot = Me.m_HotSpotPoint.Y
      ' False makes CreateIconIndirect build a cursor, which uses the hotspot fields above.
      cursorInfo.fIcon = False
      ' GetHbitmap creates new GDI bitmaps owned by this method. They are deleted further down,
      ' after CreateIconIndirect has used them.
      cursorInfo.hbmMask = image.GetHbitmap(Color.FromArgb(0, 255, 255, 255))
      cursorInfo.hbmColor = image.GetHbitmap(Color.FromArgb(0, 255, 255, 255))

      ptr = Marshal.AllocHGlobal(Marshal.SizeOf(cursorInfo))

      Marshal.StructureToPtr(cursorInfo, ptr, True)

      m_CursorPtr = CreateIconIndirect(ptr)

      ' Free the unmanaged icon info
      If ptr <> IntPtr.Zero Then
        Marshal.FreeHGlobal(ptr)
      End If
      ptr = Nothing

      'Dispose bitmap 
      If cursorInfo.hbmMask <> IntPtr.Zero Then
        DeleteObject(cursorInfo.hbmMask)
      End If
      If cursorInfo.hbmColor <> IntPtr.Zero Then
        DeleteObject(cursorInfo.hbmColor)
      End If
      cursorInfo = Nothing

      Me.LastCursorCreated = New Cursor(m_CursorPtr)
      Return LastCursorCreated
    End Function

    Public Sub DisposeCursor()

      If (m_CursorPtr <> IntPtr.Zero) Then
        DestroyIcon(m_CursorPtr)
        m_CursorPtr = IntPtr.Zero
      End If

      If Me.m_LastCursorCreated IsNot Nothing Then
        Me.m_LastCursorCreated.Dispose()
        Me.m_LastCursorCreated = Nothing
      End If

    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
      If Not Me.m_Disposed Then
        If disposing Then
          DisposeCursor()
        End If
      End If
      ' Set even when disposing is False, so any later call skips DisposeCursor.
      Me.m_Disposed = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub

#End Region

  End Class
End Namespace
