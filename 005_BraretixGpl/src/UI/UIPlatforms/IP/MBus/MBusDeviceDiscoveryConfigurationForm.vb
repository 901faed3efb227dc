' Shows the discovery request parameters in an editor panel that DynamicUIBuilder generates when
' the form loads, and validates them before the dialog may close. OK pushes the pending edit,
' checks the panel for binding errors, validates, then saves and closes; Cancel calls Cancel on
' the parameters and closes. FormClosing validates again on every close path, so invalid
' parameters keep the dialog open.
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Network.Win
Imports Braretix.Network.Win.UIGeneration

Namespace UI.UIPlatforms.IP.MBus
''' <summary>
''' A dialog used to configure the M-Bus devices discovery parameters (mode, address range, speeds),
''' laid out like the BACnet remote device discovery dialog.
''' </summary>
Public Class MBusDeviceDiscoveryConfigurationForm
  Inherits Form

  Private ReadOnly m_Parameters As MBusDeviceDiscoveryRequestParameters
  Private ReadOnly pnlEditors As New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True}
  Private WithEvents btnOK As New Button With {.Text = "OK"}
  Private WithEvents btnCancel As New Button With {.Text = "Cancel"}

  Public Sub New(ByVal parameters As MBusDeviceDiscoveryRequestParameters)
    MyBase.New()
    m_Parameters = parameters
    Me.Text = parameters.Name.Value
    Me.StartPosition = FormStartPosition.CenterParent
    Me.FormBorderStyle = FormBorderStyle.FixedDialog
    Me.MinimizeBox = False
    Me.MaximizeBox = False
    Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True}
    buttons.Controls.AddRange({btnCancel, btnOK})
    Me.Controls.Add(pnlEditors)
    Me.Controls.Add(buttons)
    Me.AcceptButton = btnOK
    Me.CancelButton = btnCancel
  End Sub

  Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    Dim builder As DynamicUIBuilder = New DynamicUIBuilder With {.RootControlBackColor = pnlEditors.BackColor}
    ' The editors are built here, at load time rather than in the constructor, from m_Parameters.
    builder.BuildUI(Me.pnlEditors, m_Parameters)
  End Sub

  Private Sub Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    Try
      ' Verification that all properties are valid.
      m_Parameters.ValidateProperties()
    Catch ex As Exception
      ' Any validation exception keeps the dialog open.
      MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
      e.Cancel = True
    End Try
  End Sub

  Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
    ' Force value to update.
    Me.btnOK.Focus()
    ' Focusing the button makes the active editor lose focus and commit its value; DoEvents lets
    ' the resulting events run before the error check below.
    Application.DoEvents()

    ' While any editor still shows a binding error, the click does nothing and shows no message.
    If Not ObjectBindingHelper.IsChildInError(Me.pnlEditors) Then
      Try
        m_Parameters.ValidateProperties()
      Catch ex As Exception
        MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return
      End Try
      ' DialogResult is set before Save and Close; Close then runs FormClosing, which validates
      ' once more.
      Me.DialogResult = DialogResult.OK
      m_Parameters.Save()
      Me.Close()
    End If
  End Sub

  Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    Me.DialogResult = DialogResult.Cancel
    m_Parameters.Cancel()
    Me.Close()
  End Sub

End Class
End Namespace
