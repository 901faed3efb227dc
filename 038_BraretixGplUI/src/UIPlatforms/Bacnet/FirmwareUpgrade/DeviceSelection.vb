' A wizard page where the user chooses the BACnet devices to receive a firmware upgrade. On load
' it fills a toolbar list with device templates, roots the network tree at the network owning the
' application's device, and builds the tree. While the tree builds, AddingNetworkObjectNode
' cancels nodes for devices that fail the platform, compatibility, BACnet service or model ID
' checks. Toolbar handlers act on the node found at the point recorded on the last mouse press.
' Moving forward requires a non-empty selection that shares one database model ID, and that
' selection is stored in the wizard's UpgradeFirmwareWizardData.
Imports Braretix.Gpl.Model.Platforms.Bacnet


Namespace UIPlatforms.Bacnet.FirmwareUpgrade
Public Class DeviceSelection
    Implements Braretix.Win.Wizard.IWizardPage

    Private m_Application As GplApplication

    Private m_CheckedDeviceNodes As New List(Of Infragistics.Win.UltraWinTree.UltraTreeNode)
    Private m_Wizard As Braretix.Win.Wizard.WizardManager
    Private m_ContextMenu As ContextMenuStrip
    ''' <summary>
    ''' Client location of the last mouse press in the tree. Both toolbar handlers resolve the
    ''' target node from this point, so they act on the node last pressed rather than on where the
    ''' menu opens.
    ''' </summary>
    Private m_UserMouseClickPoint As Point
    Private m_PageMapIcon As System.Drawing.Image

    ''' <summary>
    ''' Must be set before the page loads, because Load and AddingNetworkObjectNode dereference it
    ''' and its DevicePlatform.
    ''' </summary>
    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal Value As GplApplication)
            m_Application = Value
        End Set
    End Property


    ''' <summary>
    ''' Gets or set if the users device node treeview allow multiple device selection.
    ''' </summary>
    Public Property AllowMultipleSelection() As Boolean
        Get
            ' Derived from the tree's node style instead of a stored flag, so it also reflects a
            ' style change made directly on the tree.
            Return nweDevice.Override.NodeStyle = Infragistics.Win.UltraWinTree.NodeStyle.CheckBox
        End Get

        Set(ByVal value As Boolean)
            ' The device count label is shown only with the checkbox style, because the count
            ' comes from checked nodes.
            If value Then
                nweDevice.Override.NodeStyle = Infragistics.Win.UltraWinTree.NodeStyle.CheckBox
                lblNumberOfDevices.Visible = True
            Else
                nweDevice.Override.NodeStyle = Infragistics.Win.UltraWinTree.NodeStyle.Standard
                lblNumberOfDevices.Visible = False
            End If
        End Set
    End Property


    Public Property Wizard() As Braretix.Win.Wizard.WizardManager Implements Braretix.Win.Wizard.IWizardPage.Wizard
        Get
            Return m_Wizard
        End Get
        Set(ByVal value As Braretix.Win.Wizard.WizardManager)
            m_Wizard = value
        End Set
    End Property

    Public ReadOnly Property CanBeShown() As Boolean Implements Braretix.Win.Wizard.IWizardPage.CanBeShown
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property ControlToDisplay() As System.Windows.Forms.Control Implements Braretix.Win.Wizard.IWizardPage.ControlToDisplay
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property MapDescription() As String Implements Braretix.Win.Wizard.IWizardPage.MapDescription
        Get
            Return "Select devices to upgrade"
        End Get
    End Property

    Public ReadOnly Property PageDescription() As String Implements Braretix.Win.Wizard.IWizardPage.PageDescription
        Get
            Return "Select devices to upgrade"
        End Get
    End Property

    Public ReadOnly Property PageImage() As System.Drawing.Image Implements Braretix.Win.Wizard.IWizardPage.PageImage
        Get
            Return Nothing
        End Get
    End Property

    Public Property PageMapIcon() As System.Drawing.Image Implements Braretix.Win.Wizard.IWizardPage.PageMapIcon
        Get
            Return m_PageMapIcon
        End Get
        Set(ByVal value As System.Drawing.Image)
            m_PageMapIcon = value
        End Set
    End Property


    ''' <summary>
    ''' Load builds the toolbar list first and the tree second. The tree's root and preselected
    ''' device are set before LoadTreeView so the nodes are built against them.
    ''' </summary>
    Private Sub SelectDeviceMultiple_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' add dynamically the list of available device in our toolbar manager.
        For Each curentDevice As Braretix.Gpl.Model.Platforms.Common.DeviceTemplates.DeviceTemplate In Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.Instance.DeviceTemplates
            ' Default templates are skipped. Each item's Tag holds its template so ToolClick can
            ' read the template's ModelType back.
            If curentDevice.IsDefault = False Then
                CType(utmSelectToolbar.Tools("ListToolDevice"), Infragistics.Win.UltraWinToolbars.ListTool).ListToolItems.Add(curentDevice.ModelName, curentDevice.ModelName).Tag = curentDevice
            End If
        Next

        ' The root is the INetwork that owns the application's device, so the tree covers that
        ' device's network and starts with the device itself selected.
        nweDevice.RootObject = Application.DevicePlatform.Device.GetOwnerOfType(Of Network.Data.INetwork)()
        nweDevice.SelectedDevice = Application.DevicePlatform.Device
        nweDevice.LoadTreeView()
        nweDevice.UpdateNodesVisibility()
        [Shared].Runtime.CustomizablePropertyManager.InvokeMethod("Window", Me)

    End Sub


    ''' <summary>
    ''' The Nodes.Count guard skips the visibility refresh and count update until the tree has been
    ''' built.
    ''' </summary>
    Private Sub chkFilter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFilter.CheckedChanged
        If nweDevice.Nodes.Count > 0 Then
            nweDevice.UpdateNodesVisibility()
            UpdateSelectedDeviceCount()
        End If

    End Sub


    ''' <summary>
    ''' Runs once for each object about to be added to the tree. Only devices are checked. Each rule
    ''' can set Cancel, and none resets it to False, so a device rejected by one rule stays
    ''' rejected.
    ''' </summary>
    Private Sub nweDevice_AddingNetworkObjectNode(ByVal sender As Object, ByVal e As Braretix.Gpl.UI.Utils.AddingNetworkObjectNodeEventArgs) Handles nweDevice.AddingNetworkObjectNode
        If TypeOf e.Object Is Network.Data.IDevice Then
            Dim currentDevice As Network.Data.IDevice = CType(e.Object, Network.Data.IDevice)
            ' The platform support check is skipped when the application has no DevicePlatform.
            If m_Application.DevicePlatform IsNot Nothing AndAlso Braretix.Gpl.Model.Platforms.PlatformManager.IsPlatformSupportsDevice(m_Application.DevicePlatform.GetType(), currentDevice) = False Then
                e.Cancel = True
            End If

            ' With the filter on, devices not compatible with the application's own device are
            ' also rejected.
            If (chkFilter.Checked) AndAlso (m_Application.DevicePlatform IsNot Nothing) Then
                If currentDevice.IsCompatibleWith(m_Application.DevicePlatform.Device) = False Then
                    e.Cancel = True
                End If
            End If

            ' Supports the Firmware upgrade service.
            Dim bacnetService As Network.Data.Bacnet.Services.IBacnetService = currentDevice.GetService(Of Network.Data.Bacnet.Services.IBacnetService)()
            Dim deviceService As Network.Data.Services.IDeviceInformationService = currentDevice.GetService(Of Network.Data.Services.IDeviceInformationService)()
            Dim deviceDbService As Network.Data.Services.IDatabaseDeviceInformationService = currentDevice.GetService(Of Network.Data.Services.IDatabaseDeviceInformationService)()

            ' Model ID comes from the live information service first and from the database service
            ' only as a fallback. It stays empty when the device has neither service.
            Dim modelID As String = String.Empty

            If Not deviceService Is Nothing Then
                modelID = deviceService.ModelId
            Else
                If Not deviceDbService Is Nothing Then
                    modelID = deviceDbService.ModelId
                End If
            End If


            ' A device needs both the BACnet service and a non-empty model ID. For example, a
            ' device with database information but no IBacnetService is rejected.
            If bacnetService Is Nothing OrElse String.IsNullOrEmpty(modelID) Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub nweDevice_AfterCheck(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.NodeEventArgs) Handles nweDevice.AfterCheck
        UpdateSelectedDeviceCount()
    End Sub

    Private Sub nweDevice_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles nweDevice.MouseDown
        m_UserMouseClickPoint = e.Location
    End Sub

    ''' <summary>
    ''' For the "DeviceType" dropdown, the "SelectDeviceByType" tool is hidden when the pressed node
    ''' holds a device and shown otherwise.
    ''' </summary>
    Private Sub utmSelectToolbar_BeforeToolDropdown(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventArgs) Handles utmSelectToolbar.BeforeToolDropdown
        If e.Tool.Key = "DeviceType" Then

            Dim currentNode As Infragistics.Win.UltraWinTree.UltraTreeNode = nweDevice.GetNodeFromPoint(m_UserMouseClickPoint)

            If currentNode IsNot Nothing AndAlso TypeOf currentNode.Tag Is Network.Data.IDevice Then
                utmSelectToolbar.Tools("SelectDeviceByType").SharedProps.Visible = False
            Else
                utmSelectToolbar.Tools("SelectDeviceByType").SharedProps.Visible = True
            End If

            ' the user cliked outside a node.
            If nweDevice.SelectedNodes.Count = 0 AndAlso currentNode Is Nothing Then
                e.Cancel = True
            End If

            If currentNode Is Nothing Then
                e.Cancel = True
                Return
            End If

            ' Selecting the pressed node makes the "ListToolDevice" choice apply to it, because
            ' ToolClick walks SelectedNodes.
            currentNode.Selected = True

        End If
    End Sub


    Private Sub utmSelectToolbar_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles utmSelectToolbar.ToolClick
        Dim currentNode As Infragistics.Win.UltraWinTree.UltraTreeNode = nweDevice.GetNodeFromPoint(m_UserMouseClickPoint)


        Select Case e.Tool.Key
            Case "Select"   'we add a specific device type to the selection.
                ' "Select" and "Unselect" change the checkbox of the node under the recorded
                ' point, not the selected nodes.
                currentNode.CheckedState = CheckState.Checked
            Case "Unselect" 'we remove a specific device type from the selection.
                currentNode.CheckedState = CheckState.Unchecked
            Case "ListToolDevice"

                ' The template is the one stored in the list item's Tag during Load.
                Dim deviceTemplate As Braretix.Gpl.Model.Platforms.Common.DeviceTemplates.DeviceTemplate = e.ListToolItem.Tag

                ' list of device to add/remove
                Dim listOfDevices As List(Of Network.Data.IDevice)
                ' list of existing device.
                Dim deviceSet As New List(Of Network.Data.IDevice)
                ' Working set starts from the tree's current selection, so matching devices are
                ' added on top of what is already selected.
                deviceSet = nweDevice.SelectedDevices

                'parse all the selection node to add/remove.
                For Each node As Infragistics.Win.UltraWinTree.UltraTreeNode In nweDevice.SelectedNodes
                    ' Collects every device under the node's tag: one for a device node, several
                    ' for a gateway.
                    listOfDevices = nweDevice.GetAllEntitiesOfType(Of Network.Data.IDevice)(node.Tag)

                    'we parse all device found in case of gateway else we'll have one device.
                    For Each currentDevice As Network.Data.IDevice In listOfDevices
                        Dim devDatabaseInformation As Network.Data.Services.IDatabaseDeviceInformationService = currentDevice.GetService(Of Network.Data.Services.IDatabaseDeviceInformationService)()
                        Dim deviceService As Network.Data.Services.IDeviceInformationService = currentDevice.GetService(Of Network.Data.Services.IDeviceInformationService)()
                        Dim deviceId As String

                        ' Same precedence as the tree filter: the live model ID wins and the
                        ' database model ID is the fallback.
                        If deviceService IsNot Nothing Then
                            deviceId = deviceService.ModelId
                        Else : deviceId = devDatabaseInformation.ModelId
                        End If

                        ' Case-insensitive match against the template's ModelType. For example,
                        ' ModelType "ABC" matches a device ModelId of "abc", and that device is
                        ' added.
                        If deviceTemplate.ModelType.Equals(deviceId, StringComparison.InvariantCultureIgnoreCase) = True Then
                            ' device is of selected type.
                            deviceSet.Add(currentDevice)
                            UpdateSelectedDeviceCount()
                        Else
                            If node.Selected Then
                                ' device is not of seleted type so we remove it from our current selection.
                                deviceSet.Remove(currentDevice)
                                UpdateSelectedDeviceCount()
                            End If
                        End If
                    Next
                Next
                ' The combined set is written back to the tree once, after every selected node has
                ' been processed, and visibility is refreshed afterwards.
                nweDevice.SelectedDevices = deviceSet
                ' we force a specific type of devices.
                nweDevice.UpdateNodesVisibility()
        End Select
    End Sub

    Public Function CanCancel() As Boolean Implements Braretix.Win.Wizard.IWizardPage.CanCancel
        Return True
    End Function

    ''' <summary>
    ''' Going backward never validates. Going forward validates model consistency, then requires at
    ''' least one device. Any other direction falls through to False.
    ''' </summary>
    Public Function CanChangePage(ByVal direction As Braretix.Win.Wizard.PageChangeDirection) As Boolean Implements Braretix.Win.Wizard.IWizardPage.CanChangePage
        If direction = Braretix.Win.Wizard.PageChangeDirection.BACKWARD Then
            Return True
        End If

        If ValidateDeviceSelection() = False Then
            Return False
        End If

        Try
            If direction = Braretix.Win.Wizard.PageChangeDirection.FORWARD Then
                Dim wizardData As UpgradeFirmwareWizardData = m_Wizard.GetData(Of UpgradeFirmwareWizardData)()
                If (nweDevice.SelectedDevices Is Nothing OrElse nweDevice.SelectedDevices.Count = 0) Then
                    MessageBox.Show("At least one device must be selected to download the firmware to multiple devices.", [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                Else
                    ' ToList copies the selection into the wizard data, so later edits to the
                    ' tree's selection do not change what the upgrade receives.
                    m_Wizard.GetData(Of UpgradeFirmwareWizardData).SelectedDevices = nweDevice.SelectedDevices.ToList()
                    Return True
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("An error occured while accessing the selected devices." + System.Environment.NewLine + ex.Message, [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
        Return False

    End Function

    Public Sub ShowPage() Implements Braretix.Win.Wizard.IWizardPage.ShowPage

    End Sub

    ''' <summary>
    ''' Compares every selected device's database model ID with the first device's, ignoring case
    ''' through ToUpper. A missing database service counts as an empty ID. So two devices that both
    ''' lack the service match, while one with an ID and one without do not. For example, "x1" and
    ''' "X1" pass. Only the database service is read here, unlike the tree filter, which prefers the
    ''' live service.
    ''' </summary>
    Private Function ValidateDeviceSelection() As Boolean
        Try
            If nweDevice.SelectedDevices.Count > 0 Then
                Dim sampleDevice = nweDevice.SelectedDevices(0)
                ' An empty or single-device selection passes here. An empty selection is rejected
                ' afterwards by CanChangePage.
                If nweDevice.SelectedDevices.Count > 1 Then
                    For Each currentDevice As Network.Data.IDevice In nweDevice.SelectedDevices
                        Dim sampleDeviceModelId As String = String.Empty
                        Dim currentDeviceModelId As String = String.Empty
                        Dim deviceService As Network.Data.Services.IDatabaseDeviceInformationService = sampleDevice.GetService(Of Network.Data.Services.IDatabaseDeviceInformationService)()
                        Dim currentDeviceService As Network.Data.Services.IDatabaseDeviceInformationService = currentDevice.GetService(Of Network.Data.Services.IDatabaseDeviceInformationService)()

                        If Not deviceService Is Nothing Then
                            sampleDeviceModelId = deviceService.ModelId
                        End If

                        If Not currentDeviceService Is Nothing Then
                            currentDeviceModelId = currentDeviceService.ModelId
                        End If

                        'compare the id of the two device
                        If sampleDeviceModelId.ToUpper() <> currentDeviceModelId.ToUpper() Then
                            MessageBox.Show("Only same type of device can be selected.", [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return False
                        End If
                    Next
                End If
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show("An error occured while accessing the selected devices." + System.Environment.NewLine + ex.Message, [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Counts checked device nodes, not SelectedDevices. The singular wording is used for 0 and 1,
    ''' giving "0 device selected", and the plural wording above 1.
    ''' </summary>
    Private Sub UpdateSelectedDeviceCount()

        If nweDevice.CheckedDeviceNodes.Count > 1 Then
            lblNumberOfDevices.Text = nweDevice.CheckedDeviceNodes.Count & " devices selected"
        Else
            lblNumberOfDevices.Text = nweDevice.CheckedDeviceNodes.Count & " device selected"
        End If

    End Sub


End Class
End Namespace
