' Makes the rich text box create its window with the RICHEDIT50W class when msftedit.dll loads,
' and otherwise keeps the base class name.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Class FullRichtextBox : Inherits RichTextBox

  <DllImport("kernel32.dll", CharSet:=CharSet.Auto)>
  Private Shared Function LoadLibrary(ByVal lpFileName As String) As IntPtr
  End Function

  Protected Overrides ReadOnly Property CreateParams As System.Windows.Forms.CreateParams
    Get
      Dim value As CreateParams = MyBase.CreateParams

      Try
        ' Loading msftedit.dll registers the RICHEDIT50W window class, so the class name is
        ' switched only after a successful load.
        If LoadLibrary("msftedit.dll") <> IntPtr.Zero Then
          value.ClassName = "RICHEDIT50W"
        End If
      Catch ex As Exception When TypeOf ex Is EntryPointNotFoundException OrElse TypeOf ex Is DllNotFoundException
        ' No kernel32 to load it with (Mono): the load fails as well.
      End Try

      Return value
    End Get
  End Property

End Class
