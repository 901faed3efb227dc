' Implements a firmware-upgrade wizard page where the user picks devices from a network tree. On
' load it fills a device-type list from the ShortStack device templates, chooses the tree root,
' preselects the current platform device and builds the tree. While the tree adds nodes,
' AddingNetworkObjectNode drops devices the platform cannot handle, and, when the filter box is
' checked, devices incompatible with the current device. The context toolbar finds its target node
' from the point saved on mouse-down. Moving forward requires every selected device to share one
' Lon program ID, and the selection is then copied into UpgradeFirmwareWizardData for later pages.
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.UI.UIPlatforms.ShortStack.FirmwareUpgrade
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Network.Data
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.ShortStack.FirmwareUpgrade
Public Class DeviceSelection
    Implements Braretix.Win.Wizard.IWizardPage

#Region "Internal Variables"

    ''' <summary>
    ''' Load reads this application's DevicePlatform and ObjectServer without a null check, so it
    ''' must be set before the page loads.
    ''' </summary>
    Private m_Application As GplApplication
    Private m_CheckedDeviceNodes As New List(Of Infragistics.Win.UltraWinTree.UltraTreeNode)
    Private m_Wizard As Braretix.Win.Wizard.WizardManager
    Private m_ContextMenu As ContextMenuStrip
    ''' <summary>
    ''' The last mouse-down location in the tree. Both toolbar handlers pass it to GetNodeFromPoint
    ''' to find the node the menu was opened on.
    ''' </summary>
    Private m_UserMouseClickPoint As Point
    Private m_PageMapIcon As Image

#End Region

    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
        End Set
    End Property

    ''' <summary>
    ''' Derived from the tree's node style rather than a stored flag: checkbox nodes mean multiple
    ''' selection. The device-count label is shown only in that mode.
    ''' </summary>
    Public Property AllowMultipleSelection() As Boolean
        Get
            Return nweDevice.Override.NodeStyle = Infragistics.Win.UltraWinTree.NodeStyle.CheckBox
        End Get
        Set(ByVal value As Boolean)
            If value Then
                nweDevice.Override.NodeStyle = Infragistics.Win.UltraWinTree.NodeStyle.CheckBox
                Me.lblNumberOfDevices.Visible = True
            Else
                nweDevice.Override.NodeStyle = Infragistics.Win.UltraWinTree.NodeStyle.Default
                lblNumberOfDevices.Visible = False
            End If
        End Set
    End Property

#Region "IWizardPage"

    Public Property Wizard As Braretix.Win.Wizard.WizardManager Implements Braretix.Win.Wizard.IWizardPage.Wizard
        Get
            Return m_Wizard
        End Get
        Set(ByVal value As Braretix.Win.Wizard.WizardManager)
            m_Wizard = value
        End Set
    End Property

    ''' <summary>
    ''' Always True, so the wizard never skips this page.
    ''' </summary>
    ReadOnly Property CanBeShown As Boolean Implements Braretix.Win.Wizard.IWizardPage.CanBeShown
        Get
            Return True
        End Get
    End Property

    ReadOnly Property ControlToDisplay As Control Implements Braretix.Win.Wizard.IWizardPage.ControlToDisplay
        Get
            'Return the current instance of the page.
            Return Me
        End Get
    End Property

    ReadOnly Property MapDescription As String Implements Braretix.Win.Wizard.IWizardPage.MapDescription
        Get
            Return "Select devices to upgrade"
        End Get
    End Property

    ReadOnly Property PageDescription As String Implements Braretix.Win.Wizard.IWizardPage.PageDescription
        Get
            Return "Select devices to upgrade"
        End Get
    End Property

    ReadOnly Property PageImage As Image Implements Braretix.Win.Wizard.IWizardPage.PageImage
        Get
            Return Nothing
        End Get
    End Property

    Property PageMapIcon As Image Implements Braretix.Win.Wizard.IWizardPage.PageMapIcon
        Get
            Return m_PageMapIcon
        End Get
        Set(ByVal value As Image)
            m_PageMapIcon = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Order matters here: the tree root and preselected device are set before LoadTreeView, and
    ''' visibility is updated only after the nodes exist.
    ''' </summary>
    Private Sub SelectDeviceMultiple_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        Dim bSupportInteroperability As Boolean

        ' Default templates are skipped. Each remaining template becomes a list item whose Tag
        ' holds the template, which ToolClick reads back under the "ListToolDevice" key.
        For Each dtTemplate As DeviceTemplate In Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.Instance.DeviceTemplates
            If Not dtTemplate.IsDefault Then
                Dim li As Infragistics.Win.UltraWinToolbars.ListToolItem = DirectCast(utmSelectToolbar.Tools("ListToolDevice"), Infragistics.Win.UltraWinToolbars.ListTool).ListToolItems.Add(dtTemplate.ModelName, dtTemplate.ModelName)
                li.Tag = dtTemplate
            End If
        Next

        'Inspect if interoperability is supported by analyzing the attribute
        If Application.ObjectServer IsNot Nothing Then
            ' Inherited attributes count too. The flag stays False when there is no object server
            ' or the attribute is absent.
            Dim attribs() = Application.ObjectServer.GetType().GetCustomAttributes(GetType(NetworkInteroperabilitySupportAttribute), True)

            If attribs.Length > 0 Then
                bSupportInteroperability = (DirectCast(attribs(0), Braretix.Network.Data.NetworkInteroperabilitySupportAttribute)).NetworkInteroperabilitySupported
            End If
        End If

        ' The whole object server becomes the root when there is no device platform. It is also
        ' the root when interoperability is supported and more than one network exists, so devices
        ' on both networks can be picked. Otherwise the root is the network that owns the current
        ' device. For example, with interoperability and 2 networks, the server is the root; with
        ' 1 network, the owning network is.
        If (Application.DevicePlatform Is Nothing) OrElse (bSupportInteroperability AndAlso GetNetworkCount(Application.ObjectServer) > 1) Then
            nweDevice.RootObject = Application.ObjectServer
        Else
            nweDevice.RootObject = Application.DevicePlatform.Device.GetOwnerOfType(Of INetwork)()
        End If

        If Application.DevicePlatform IsNot Nothing Then
            nweDevice.SelectedDevice = Application.DevicePlatform.Device
        End If
        nweDevice.LoadTreeView()

        nweDevice.UpdateNodesVisibility()

        CustomizablePropertyManager.InvokeMethod("Window", Me)
    End Sub

    ''' <summary>
    ''' Counts INetwork items only in the first child list that contains any. For child lists A (no
    ''' networks), B (2 networks) and C (1 network), the loop adds 0, then 2, exits, and returns 2.
    ''' </summary>
    Private Function GetNetworkCount(ByVal server As IObjectServer) As Integer

        Dim count As Integer = 0
        For Each list As IEnumerable(Of INetworkObject) In server.GetChildLists
            For Each item As INetworkObject In list
                If TypeOf item Is INetwork Then
                    count += 1
                End If
            Next
            If count > 0 Then
                'Wrong assumption: we stop at the first network object found because we suppose 
                'that no other types of object are present in the list with a network object.
                Exit For
            End If
        Next
        Return count

    End Function


#End Region

#Region "UI Events"

    Private Sub chkFilter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFilter.CheckedChanged
        ' With an empty tree there is nothing to re-filter or count.
        If nweDevice.Nodes.Count > 0 Then
            nweDevice.UpdateNodesVisibility()
            'Force to update the number of device selected.
            UpdateSelectedDeviceCount()
        End If
    End Sub

    'Enables to cancel the node insertion if the device is not compatible.
    Private Sub nweDevice_AddingNetworkObjectNode(ByVal sender As Object, ByVal e As Utils.AddingNetworkObjectNodeEventArgs) Handles nweDevice.AddingNetworkObjectNode

        ' Only devices can be cancelled; networks and other containers are always added.
        If TypeOf (e.Object) Is Network.Data.IDevice Then
            Dim device As Network.Data.IDevice = DirectCast(e.Object, Network.Data.IDevice)

            ' Cancels the node when the current platform cannot handle the device, whether or not
            ' the filter box is checked.
            If m_Application.DevicePlatform IsNot Nothing AndAlso Not PlatformManager.IsPlatformSupportsDevice(m_Application.DevicePlatform.GetType, device) Then
                e.Cancel = True
            End If

            ' The compatibility check runs only when the filter is checked and a platform device
            ' exists. Without a device platform, no device is filtered out.
            If Me.chkFilter.Checked AndAlso m_Application.DevicePlatform IsNot Nothing AndAlso Not device.IsCompatibleWith(m_Application.DevicePlatform.Device) Then
                e.Cancel = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Keeps the "n device(s) selected" label in step with checkbox changes.
    ''' </summary>
    Private Sub nweDevice_AfterCheck(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.NodeEventArgs) Handles nweDevice.AfterCheck
        UpdateSelectedDeviceCount()
    End Sub

    Private Sub nweDevice_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles nweDevice.MouseDown
        m_UserMouseClickPoint = e.Location
    End Sub

    Private Sub utmSelectToolbar_BeforeToolDropdown(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventArgs) Handles utmSelectToolbar.BeforeToolDropdown

        If e.Tool.Key = "DeviceType" Then

            Dim node As Infragistics.Win.UltraWinTree.UltraTreeNode = nweDevice.GetNodeFromPoint(m_UserMouseClickPoint)

            ' "SelectDeviceByType" works on the devices under a node, so it is hidden when the
            ' clicked node is itself a device and shown for containers.
            If node IsNot Nothing AndAlso TypeOf node.Tag Is Network.Data.IDevice Then
                utmSelectToolbar.Tools("SelectDeviceByType").SharedProps.Visible = False
            Else
                utmSelectToolbar.Tools("SelectDeviceByType").SharedProps.Visible = True
            End If

            'Don't show context menu if no device is selected and right-click has been made on an empty space.
            If nweDevice.SelectedNodes.Count = 0 AndAlso node Is Nothing Then
                e.Cancel = True
            End If

            ' No node under the click point means no menu. Otherwise the clicked node is selected,
            ' so that ListToolDevice, which walks SelectedNodes, includes it.
            If node Is Nothing Then
                e.Cancel = True
                Return
            Else
                node.Selected = True
            End If
        End If


    End Sub

    Private Sub utmSelectToolbar_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles utmSelectToolbar.ToolClick

        ' Uses the point saved on mouse-down, since the toolbar event itself carries no tree
        ' location.
        Dim deviceNode As Infragistics.Win.UltraWinTree.UltraTreeNode = nweDevice.GetNodeFromPoint(m_UserMouseClickPoint)

        Select Case e.Tool.Key
            Case "Select"
                deviceNode.CheckedState = CheckState.Checked
            Case "Unselect"
                deviceNode.CheckedState = CheckState.Unchecked
            ' Selects, below every selected node, the devices whose Lon program ID equals the
            ' chosen template's model type.
            Case "ListToolDevice"

                Dim deviceTemplate As DeviceTemplate = DirectCast(e.ListToolItem.Tag, DeviceTemplate)


                Dim subDeviceList As List(Of IDevice)
                Dim parentDeviceList As New List(Of IDevice)
                ' Starts from the current selection, so devices already selected elsewhere stay
                ' selected.
                parentDeviceList = nweDevice.SelectedDevices.OfType(Of IDevice)().ToList()

                For Each uttn As Infragistics.Win.UltraWinTree.UltraTreeNode In Me.nweDevice.SelectedNodes
                    subDeviceList = Me.nweDevice.GetAllEntitiesOfType(Of IDevice)(DirectCast(uttn.Tag, INetworkObject))

                    For Each device As IDevice In subDeviceList
                        Dim lonService As Network.Data.Lon.ILonService = device.GetService(Of Network.Data.Lon.ILonService)()

                        If lonService IsNot Nothing Then
                            ' A device matching the template is added. A device that does not
                            ' match is removed, but only when its node is selected. Devices
                            ' without a Lon service are left unchanged.
                            If lonService.ProgramId = deviceTemplate.ModelType Then
                                parentDeviceList.Add(device)
                                UpdateSelectedDeviceCount()
                            ElseIf uttn.Selected Then
                                parentDeviceList.Remove(device)
                                UpdateSelectedDeviceCount()
                            End If
                        End If
                    Next
                Next
                ' Writes the merged list back, then re-applies visibility so the tree reflects it.
                nweDevice.SelectedDevices = parentDeviceList.OfType(Of IDevice).ToList()
                nweDevice.UpdateNodesVisibility()
        End Select

    End Sub

#End Region

#Region "Wizard Events"

    'Easy-wizard event
    Public Function CanCancel() As Boolean Implements Braretix.Win.Wizard.IWizardPage.CanCancel
        ' The user may always cancel from this page.
        Return True
    End Function

    'Easy-wizard event
    Public Function CanChangePage(ByVal direction As Braretix.Win.Wizard.PageChangeDirection) As Boolean Implements Braretix.Win.Wizard.IWizardPage.CanChangePage

        Dim wizardData As UpgradeFirmwareWizardData
        Select Case direction
            Case Braretix.Win.Wizard.PageChangeDirection.Backward
                Return True
            Case Else
                ' Going backward skips all checks. Any other direction must first pass the
                ' same-type check.
                If Not ValidateDeviceSelection() Then
                    Return False
                End If

                Try
                    Select Case direction
                        Case Braretix.Win.Wizard.PageChangeDirection.Forward
                            wizardData = m_Wizard.GetData(Of UpgradeFirmwareWizardData)()
                            ' ValidateDeviceSelection lets an empty selection pass, so emptiness
                            ' is rejected here instead.
                            If nweDevice.SelectedDevices Is Nothing OrElse nweDevice.SelectedDevices.Count = 0 Then
                                MessageBox.Show("At least one device must be selected to download the firmware to multiple devices.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return False
                            Else
                                ' Stores a copy of the selection in the shared wizard data object,
                                ' where later pages read it.
                                m_Wizard.GetData(Of UpgradeFirmwareWizardData).SelectedDevices = nweDevice.SelectedDevices.ToList()
                                Return True
                            End If
                    End Select

                Catch ex As Exception
                    MessageBox.Show("An error occured while accessing the selected devices." & Environment.NewLine & ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End Try

        End Select

    End Function

    'Easy-wizard event
    Public Sub ShowPage() Implements Braretix.Win.Wizard.IWizardPage.ShowPage

    End Sub

    ''' <summary>
    ''' Takes the first selected device's Lon program ID as the reference and compares every
    ''' selected device against it. An empty or single selection passes. Any exception during the
    ''' checks shows an error box and returns False, which blocks the page change.
    ''' </summary>
    Private Function ValidateDeviceSelection() As Boolean

        Try
            If Me.nweDevice.SelectedDevices.Count > 0 Then

                'Check if all selected device have the same type
                Dim modelType As Braretix.Network.Data.Lon.ILonService = Me.nweDevice.SelectedDevices(0).GetService(Of Braretix.Network.Data.Lon.ILonService)()

                If Me.nweDevice.SelectedDevices.Count > 1 Then
                    For Each device As Network.Data.IDevice In Me.nweDevice.SelectedDevices
                        Dim testModelType As Braretix.Network.Data.Lon.ILonService = device.GetService(Of Braretix.Network.Data.Lon.ILonService)()

                        If modelType.ProgramId <> testModelType.ProgramId Then
                            MessageBox.Show("Only same type of device can be selected.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return False
                        End If
                    Next
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("An error occured while accessing the selected devices." & Environment.NewLine & ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        Return True

    End Function

#End Region

    ''' <summary>
    ''' Pluralises by count: 3 gives "3 devices selected", while 1 or 0 gives "1 device selected" or
    ''' "0 device selected".
    ''' </summary>
    Private Sub UpdateSelectedDeviceCount()
        If nweDevice.CheckedDeviceNodes.Count > 1 Then
            lblNumberOfDevices.Text = CStr(nweDevice.CheckedDeviceNodes.Count) + " devices selected"
        Else
            lblNumberOfDevices.Text = CStr(nweDevice.CheckedDeviceNodes.Count) + " device selected"
        End If
    End Sub


End Class
End Namespace
