Imports System.ComponentModel

Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BacnetWirelessSensorPropertyEditor
  Inherits Braretix.Network.Win.PropertyEditor

#Region " Windows Form Designer generated code "

  ' Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  ' Do not modify the next procedure with the code editor.
  ' It is required by the Windows Form Designer.
  ' Modify it with the Windows Form designer. 
  <DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso components IsNot Nothing Then components.Dispose()
    Finally
      MyBase.Dispose(disposing)
    End Try 
  End Sub

  <DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    components = New System.ComponentModel.Container()
    AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
  End Sub


#End Region

End Class
End Namespace
