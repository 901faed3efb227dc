Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Class FullRichtextBox : Inherits RichTextBox

  <DllImport("kernel32.dll", CharSet:=CharSet.Auto)>
  Private Shared Function LoadLibrary(ByVal lpFileName As String) As IntPtr
  End Function

  Protected Overrides ReadOnly Property CreateParams As System.Windows.Forms.CreateParams
    Get
      Dim value As CreateParams = MyBase.CreateParams

      ' Loading msftedit.dll registers the RICHEDIT50W window class. If the load fails, the base
      ' class name is kept.
      If LoadLibrary("msftedit.dll") <> IntPtr.Zero Then
        value.ClassName = "RICHEDIT50W"
      End If

      Return value
    End Get
  End Property

End Class
