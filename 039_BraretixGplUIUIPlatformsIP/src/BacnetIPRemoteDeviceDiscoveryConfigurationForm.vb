Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Win
Imports Braretix.Network.Win.UIGeneration
Imports Braretix.Shared.Properties

''' <summary>
''' A dialog used to configure remote device discovery parameters such as the device instance range
''' </summary>
''' <remarks></remarks>
Public Class BacnetIPRemoteDeviceDiscoveryConfigurationForm
  ''' <summary>
  ''' The discovery parameters
  ''' </summary>
  ''' <remarks></remarks>
  Private m_Parameters As BacnetIPRemoteDeviceDiscoveryRequestParameters

  ''' <summary>
  ''' Gets the configured parameters
  ''' </summary>
  ''' <value></value>
  ''' <remarks></remarks>
  Public ReadOnly Property Parameters() As BacnetIPRemoteDeviceDiscoveryRequestParameters
    Get
      Return (m_Parameters)
    End Get
  End Property

  ''' <summary>
  ''' Initializes a new instance of the <see cref="BacnetIPRemoteDeviceDiscoveryConfigurationForm"></see> class.
  ''' </summary>
  ''' <param name="parameters">the discovery parameters</param>
  ''' <remarks></remarks>
  Public Sub New(ByVal parameters As BacnetIPRemoteDeviceDiscoveryRequestParameters)

    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    ' The parameters argument must not be Nothing, because its name becomes the dialog title
    ' before the field is assigned.
    Me.Text = parameters.Name.Value

    ' Add any initialization after the InitializeComponent() call.
    m_Parameters = parameters

    ' Both limits share one handler, so editing either one re-checks the pair. Dispose removes
    ' these handlers.
    AddHandler Me.Parameters.DeviceInstanceRangeLowLimit.ValueChanged, AddressOf OnRangeValueChanged
    AddHandler Me.Parameters.DeviceInstanceRangeHighLimit.ValueChanged, AddressOf OnRangeValueChanged
  End Sub

  Private Sub BacnetIPRemoteDeviceDiscoveryConfigurationForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    Dim builder As DynamicUIBuilder = New DynamicUIBuilder With {.RootControlBackColor = pnlEditors.BackColor}
    CType(builder.PropertyContainerBuilder, TablePropertyContainerUIBuilder).EditorsSpacing = 8
    builder.BuildUI(Me.pnlEditors, m_Parameters)

    ' Set proper form size.
    Dim widthDelta As Integer = ClientSize.Width + pnlEditors.Controls(0).GetPreferredSize(Size.Empty).Width - pnlEditors.Width
    ' This grows the client area by however much the generated editor wants beyond the panel.
    ' Example: client 95, panel 48 and preferred 120 give 167, keeping the 47 pixels below the
    ' panel for the buttons.
    Dim heightDelta As Integer = ClientSize.Height + pnlEditors.Controls(0).GetPreferredSize(Size.Empty).Height - pnlEditors.Height

    ClientSize = New Size(widthDelta + pnlEditors.Padding.Left + pnlEditors.Padding.Right + pnlEditors.Controls(0).Margin.Left + pnlEditors.Controls(0).Margin.Right,
                          heightDelta + pnlEditors.Padding.Top + pnlEditors.Padding.Bottom + pnlEditors.Controls(0).Margin.Top + pnlEditors.Controls(0).Margin.Bottom)

    ' Recentre the form because its size changed after it was first positioned.
    CenterToParent()

  End Sub

  Private Sub BacnetIPRemoteDeviceDiscoveryConfigurationForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    Try
      ' Verification that all properties are valid.
      Me.Parameters.ValidateProperties()
    Catch ex As Exception
      ' Any validation exception keeps the dialog open, whichever way it was closed.
      MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
      e.Cancel = True
    End Try
  End Sub

  ''' <summary>
  ''' Moving focus to OK commits the active editor's value, and DoEvents lets that binding finish
  ''' before errors are read.
  ''' </summary>
  Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
    ' Force value to update.
    Me.btnOK.Focus()
    Application.DoEvents()

    If Not ObjectBindingHelper.IsChildInError(Me.pnlEditors) Then
      Try
        Me.Parameters.ValidateProperties()
      Catch ex As Exception
        MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return
      End Try

      ' Set DialogResult.
      Me.DialogResult = DialogResult.OK

      ' Save Properties Modifiying Prj Objt
      Me.Parameters.Save()

      ' Close form.
      Me.Close()
    End If
  End Sub

  Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    ' Set DialogResult.
    Me.DialogResult = DialogResult.Cancel

    ' Cancel modifications.
    Me.Parameters.Cancel()

    ' Close form.
    Me.Close()
  End Sub

  Private Sub OnRangeValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
    ' Flags the editors in the panel when the low limit is above the high limit.
    PairNumericPropertiesValidationHelper.CheckPropertiesErrors(Me.Parameters.DeviceInstanceRangeLowLimit, Me.Parameters.DeviceInstanceRangeHighLimit, Me.pnlEditors)
  End Sub

End Class
