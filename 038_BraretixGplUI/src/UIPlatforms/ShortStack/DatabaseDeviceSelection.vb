Imports Braretix.Gpl.UI.Utils
Imports Braretix.Network.Data
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.ShortStack
''' <summary>
''' This form allows to select a device from the database.
''' </summary>
''' <remarks></remarks>
Public Class DatabaseDeviceSelection

#Region " Members "

  Private m_Application As GplApplication

  Private m_DevicesToHide As New List(Of IDevice)

#End Region

#Region " Properties "

  ''' <summary>
  ''' Get or set the application.
  ''' </summary>
  ''' <value>The application.</value>
  ''' <remarks></remarks>
  Public Property Application() As GplApplication

    Get
      Return Me.m_Application
    End Get

    Set(ByVal value As GplApplication)
      Me.m_Application = value
    End Set

  End Property
  ''' <summary>
  ''' Get or set the selected device, or null if no device is currently selected.
  ''' </summary>
  ''' <value>The selected device, or null if no device is currently selected.</value>
  ''' <remarks>Selecting more than one device is not supported.</remarks>
  Public Property SelectedDevice() As IDevice
    Get
      Return Me.nweDevice.SelectedDevice
    End Get
    Set(ByVal value As IDevice)
      Me.nweDevice.SelectedDevice = value
    End Set
  End Property

  ''' <summary>
  ''' Fill this before the form loads; it is checked only as tree nodes are added.
  ''' </summary>
  Public ReadOnly Property DevicesToHide As List(Of IDevice)
    Get
      Return Me.m_DevicesToHide
    End Get
  End Property
#End Region

#Region " Private Methods "

  Private Sub DatabaseDeviceSelection_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
    'the root object is always the network of the current application
    Me.nweDevice.RootObject = Me.Application.DevicePlatform.Device.GetOwnerOfType(Of INetwork)()
    ' SelectedDevice handles one device only, so this overrides the designer's multiple selection
    ' before the tree is built.
    Me.nweDevice.AllowMultipleSelection = False
    Me.nweDevice.LoadTreeView()
    CustomizablePropertyManager.InvokeMethod("Window", Me)
  End Sub

  Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
    ' btnOK sets no DialogResult of its own, so the dialog stays open until a device is chosen.
    If (Me.SelectedDevice Is Nothing) Then
      MessageBox.Show("A device must be selected.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      Exit Sub
    End If
    Me.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.Close()
  End Sub

  Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub

#End Region

#Region " Events "

  Private Sub nweDevice_AddingNetworkObjectNode(ByVal sender As Object, ByVal e As AddingNetworkObjectNodeEventArgs) Handles nweDevice.AddingNetworkObjectNode
    ' Only device nodes can be hidden; matching uses the list's Contains equality.
    If (TypeOf e.Object Is IDevice AndAlso Me.m_DevicesToHide.Contains(DirectCast(e.Object, IDevice))) Then
      e.Cancel = True
    End If
  End Sub

#End Region

End Class
End Namespace
