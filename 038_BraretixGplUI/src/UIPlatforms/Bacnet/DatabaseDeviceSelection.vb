' Shows a modal picker for one device from the network that owns the application's device. Callers
' set Application and may fill DevicesToHide before showing it. On Load the tree control is rooted
' at that network and built, and listed devices are filtered out as nodes are added. The choice is
' read back through SelectedDevice once DialogResult is OK, set either by the OK button or by
' double-clicking a leaf node.
Imports Braretix.Network.Data
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.Bacnet
Public Class DatabaseDeviceSelection

    Private m_Application As GplApplication

    ''' <summary>
    ''' Checked only while the tree adds nodes, so devices must be added before Load builds the tree
    ''' to be hidden from it.
    ''' </summary>
    Private m_DevicesToHide As New List(Of IDevice)

    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(value As GplApplication)
            m_Application = value
        End Set
    End Property

    ''' <summary>
    ''' Has no storage of its own; it reads and writes the tree control's selection.
    ''' </summary>
    Public Property SelectedDevice() As IDevice
        Get
            Return nweDevice.SelectedDevice
        End Get
        Set(value As IDevice)
            nweDevice.SelectedDevice = value
        End Set
    End Property

    Public ReadOnly Property DevicesToHide() As List(Of IDevice)
        Get
            Return m_DevicesToHide
        End Get
    End Property

    Private Sub DatabaseDeviceSelection_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Application must be set before Load, or this line throws a NullReferenceException.
        nweDevice.RootObject = DirectCast(Application.DevicePlatform.Device, INetworkObject).GetOwnerOfType(Of INetwork)()
        nweDevice.AllowMultipleSelection = False
        nweDevice.LoadTreeView()
        CustomizablePropertyManager.InvokeMethod("Window", Me)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click


        If SelectedDevice Is Nothing Then
            MessageBox.Show("A device must be selected.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            DialogResult = System.Windows.Forms.DialogResult.OK
            Close()
        End If

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Cancelling keeps the node out of the tree; this handler never cancels objects that are not
    ''' devices.
    ''' </summary>
    Private Sub nweDevice_AddingNetworkObjectNode(ByVal sender As Object, ByVal e As Utils.AddingNetworkObjectNodeEventArgs) Handles nweDevice.AddingNetworkObjectNode

        If TypeOf e.[Object] Is IDevice Then
            If m_DevicesToHide.Contains(DirectCast(e.[Object], IDevice)) = True Then
                e.Cancel = True
            End If
        End If

    End Sub

    Private Sub nweDevice_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles nweDevice.MouseDoubleClick

        Dim node As Infragistics.Win.UltraWinTree.UltraTreeNode = nweDevice.GetNodeFromPoint(e.Location)
        ' Only a node without children accepts on double-click; the empty-selection check matches
        ' the OK button's.
        If node IsNot Nothing AndAlso node.Nodes.Count = 0 Then
            If SelectedDevice Is Nothing Then
                MessageBox.Show("A device must be selected.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            DialogResult = System.Windows.Forms.DialogResult.OK
            Close()
        End If

    End Sub

End Class
End Namespace
