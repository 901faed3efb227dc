' Shows a dialog where the user picks one or several devices from a network tree, utwNetwork, and
' most of the dialog's properties pass straight through to that tree. On load, the form chooses
' the tree's root: either the whole object server or the network that owns the current platform
' device. It then loads the tree and applies node visibility. The node-adding handler hides
' devices that are unsupported, incompatible or filtered out by name. Changes to the checkbox and
' the filter text re-run the visibility pass and refresh the count label. Application must be set
' before the form loads, because Load dereferences it without a check.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Manager
Imports Braretix.Network.Data
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Infragistics.Win.UltraWinTree
Imports Braretix.Gpl.Model.Platforms
Imports System.Windows.Forms

Namespace Utils

    Public Class SelectDeviceMultiple
        Inherits Form

        ''' <summary>
        ''' Load and the other methods reach the application through the Application property, but
        ''' the node-adding handler reads this backing field directly.
        ''' </summary>
        Private m_Application As GplApplication

        ''' <summary>
        ''' Gets or sets the application used by the Entry Point
        ''' </summary>
        ''' <value>
        ''' Represents the application used by the Entry Point 
        ''' </value>
        ''' <remarks>
        ''' This property provides a hook for sub-classes. A sub class could use this property to access GPL
        ''' ObjectServer, LogicalServer, DevicePLatform...
        ''' Sub-class must add custom property to GPL entry point (GplMvcAddin, GPLAddin...) and then it should be accessed
        ''' in custom EntryPoint Window class by using Sender.ApplicationContext Property
        ''' </remarks>
        Public Property Application As GplApplication
            Get
                Return m_Application
            End Get
            Set(value As GplApplication)
                m_Application = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets devices that have been selectedDevice.
        ''' </summary>
        ''' <value>An enumerable of <see cref="IDevice"/>.</value>
        Public Property SelectedDevices As List(Of IDevice)
            Get
                ' The form keeps no copy of the selection; the tree owns it, and reads and writes
                ' go to the tree.
                Return Me.utwNetwork.SelectedDevices
            End Get
            Set(ByVal value As List(Of IDevice))
                Me.utwNetwork.SelectedDevices = value
            End Set
        End Property

        Public Property SelectedDevice As IDevice
            Get
                Return Me.utwNetwork.SelectedDevice
            End Get
            Set(ByVal value As IDevice)
                Me.utwNetwork.SelectedDevice = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the device query that determines which device should be displayed.
        ''' </summary>
        ''' <value>The device query used to determines which device should be displayed.</value>
        ''' <remarks>When set to null, every device is displayed. You can specify a single property (like device's name) or a complex expression.</remarks>
        Public Property DeviceQuery As String
            Get
                Return Me.utwNetwork.DeviceQuery
            End Get
            Set(ByVal value As String)
                Me.utwNetwork.DeviceQuery = value
            End Set
        End Property

        Public Property AllowMultipleSelection As Boolean
            Get
                Return utwNetwork.AllowMultipleSelection
            End Get
            Set(ByVal value As Boolean)
                ' When multiple selection is off, the count label is hidden and the filter
                ' checkbox moves up 8 pixels. Each assignment of False moves it again, so two such
                ' assignments raise it 16 pixels.
                utwNetwork.AllowMultipleSelection = value
                lblNumberOfDevices.Visible = value
                If Not value Then
                    chkFilter.Top -= 8
                End If
            End Set
        End Property

        Private Sub SelectDeviceMultiple_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

            HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

            ' Gives "Select Devices" when multiple selection is allowed and "Select Device"
            ' otherwise.
            Me.Text = String.Format("Select Device{0}", IIf(Me.AllowMultipleSelection, "s", String.Empty))

            'Set Root Object as GPL ObjectServer or GPL Object if current Object is not a network
            Dim networkSupported As Boolean
            ' networkSupported stays False when there is no object server or when its type lacks
            ' the attribute. Only the first attribute found is consulted.
            If Not Application.ObjectServer Is Nothing Then
                Dim attributes() = Application.ObjectServer.GetType().GetCustomAttributes(GetType(NetworkInteroperabilitySupportAttribute), True)
                networkSupported = attributes.Length > 0 AndAlso CType(attributes(0), NetworkInteroperabilitySupportAttribute).NetworkInteroperabilitySupported
            End If
            ' The whole server becomes the root when there is no device platform, or when the
            ' server supports network interoperability and has more than one network. For example,
            ' a platform plus two networks gives the server as root, while a platform plus one
            ' network gives the device's owning network. Because of AndAlso, GetNetworkCount runs
            ' only when networkSupported is True, which also means ObjectServer is not Nothing at
            ' that point.
            If Application.DevicePlatform Is Nothing OrElse (networkSupported AndAlso GetNetworkCount(Me.Application.ObjectServer) > 1) Then
                utwNetwork.RootObject = Application.ObjectServer
            Else
                utwNetwork.RootObject = Application.DevicePlatform.Device.GetOwnerOfType(Of INetwork)()
            End If
            ' This falls back to the server when the platform device has no owning network.
            If utwNetwork.RootObject Is Nothing Then
                utwNetwork.RootObject = Application.ObjectServer
            End If
            ' Without a platform there is no reference device to test compatibility against, so
            ' the compatibility filter is switched off and hidden.
            If Application.DevicePlatform Is Nothing Then
                chkFilter.Checked = False
                chkFilter.Visible = False
            End If
            ' The root must be assigned before the tree is loaded, and visibility is applied only
            ' after the nodes exist.
            utwNetwork.LoadTreeView()
            utwNetwork.UpdateNodesVisibility()

            CustomizablePropertyManager.InvokeMethod("Window", Me)
        End Sub


        ''' <summary>
        ''' Counts INetwork nodes but stops after the first child list that holds any network, so
        ''' later lists are never counted. For example, lists [net, net] and [net] give 2.
        ''' </summary>
        Private Function GetNetworkCount(ByVal server As IObjectServer) As Integer
            Dim networkCount As Integer = 0
            For Each nodeList In server.GetChildLists
                For Each node In nodeList
                    If TypeOf node Is INetwork Then
                        networkCount += 1
                    End If
                Next
                If networkCount > 0 Then
                    Exit For
                End If
            Next
            Return networkCount
        End Function


#Region "Cancel/Ok button dialog button"

        Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
            ' In multi-selection mode as well, OK checks only the single SelectedDevice. When it
            ' is Nothing, an error is shown and the dialog stays open.
            If Me.SelectedDevice Is Nothing Then
                MessageBox.Show("No device has been selected.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End Sub

        Private Sub Double_Click(ByVal sender As Object, ByVal e As MouseEventArgs) Handles utwNetwork.MouseDoubleClick
            'Allowing to simulate a validation as a user chose to double cliqued
            If Not Me.AllowMultipleSelection AndAlso Not Me.SelectedDevice Is Nothing Then
                Dim node As UltraTreeNode = Me.utwNetwork.GetNodeFromPoint(e.Location)
                If Not node Is Nothing AndAlso node.Nodes.Count = 0 Then
                    Me.DialogResult = DialogResult.OK
                    Me.Close()
                End If
            End If
        End Sub


        Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End Sub

#End Region


#Region "Conditionned filters"

        Private Sub chkFilter_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkFilter.CheckedChanged
            Me.UpdateTheDeviceList()
        End Sub

        Private Sub utwNetwork_AddingNetworkObjectNode(ByVal sender As Object, ByVal e As AddingNetworkObjectNodeEventArgs) Handles utwNetwork.AddingNetworkObjectNode
            ' Only device objects are filtered here; other nodes are never cancelled by this
            ' handler. The support and compatibility checks apply only to nodes with no children.
            If TypeOf e.Object Is IDevice Then
                Dim device As IDevice = CType(e.Object, IDevice)
                If e.Node.Nodes.Count = 0 Then
                    'Exclude non-supported device before filtering
                    If Not PlatformManager.IsDeviceSupportedByAnyPlatform(device) Then
                        e.Cancel = True
                    End If

                    'If Node is a Device, check if compatible
                    If chkFilter.Checked AndAlso Not m_Application.DevicePlatform Is Nothing AndAlso Not device.IsCompatibleWith(m_Application.DevicePlatform.Device) Then
                        e.Cancel = True
                    End If
                End If
                ' The name filter runs only on nodes not already rejected.
                If Not e.Cancel AndAlso Not NodeMatchesFilter(e.Node) Then
                    'Filter the node by name.
                    e.Cancel = True
                End If
                ' A device hidden by any rule is deselected, so the current selection cannot point
                ' at an invisible node.
                If e.Cancel AndAlso device Is Me.SelectedDevice Then
                    e.Node.Selected = False
                End If
            End If
        End Sub

        Private Sub utwNetwork_AfterCheck(ByVal sender As Object, ByVal e As NodeEventArgs) Handles utwNetwork.AfterCheck
            Me.UpdateSelectedDeviceCount()
        End Sub

        Private Sub uteDeviceFilter_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles uteDeviceFilter.TextChanged
            UpdateTheDeviceList()
            ' The clear button, assumed to be the editor's first right-side button, is shown only
            ' while there is filter text.
            uteDeviceFilter.ButtonsRight(0).Visible = Not String.IsNullOrEmpty(uteDeviceFilter.Text)
        End Sub

        Private Sub uteDeviceFilter_EditorButtonClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs) Handles uteDeviceFilter.EditorButtonClick
            uteDeviceFilter.Clear()
            utwNetwork.Focus()
        End Sub

        Private Sub OnFilterKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles uteDeviceFilter.KeyDown
            ' The Down arrow moves from the filter box into the tree and selects the first
            ' top-level node. Suppressing the key press stops the editor from also handling it.
            If e.KeyCode = Keys.Down Then
                utwNetwork.Focus()
                If utwNetwork.Nodes.Count > 0 Then
                    utwNetwork.Nodes(0).Selected = True
                End If
                e.SuppressKeyPress = True
            End If
        End Sub

        ''' <summary>
        ''' An empty or whitespace-only filter matches everything. Otherwise the match is a
        ''' case-insensitive "contains": filter "pump" becomes "*pump*", which matches "Main PUMP
        ''' 2". A node also matches when any descendant already in its Nodes collection matches; the
        ''' search is recursive and stops at the first hit. Every ancestor of a match is expanded so
        ''' the match is visible.
        ''' </summary>
        Private Function NodeMatchesFilter(ByVal node As UltraTreeNode)
            If String.IsNullOrWhiteSpace(uteDeviceFilter.Text) Then
                Return True
            End If
            Dim match As Boolean = TextTools.IsTextLike(node.Text.ToLower(), ("*" + uteDeviceFilter.Text + "*").ToLower())
            If Not match Then
                For Each childNode As UltraTreeNode In node.Nodes
                    If NodeMatchesFilter(childNode) Then
                        match = True
                        Exit For
                    End If
                Next
            End If
            If match Then
                Dim parent As UltraTreeNode = node.Parent
                While parent IsNot Nothing
                    parent.Expanded = True
                    parent = parent.Parent
                End While
            End If
            Return match
        End Function

        Private Sub UpdateTheDeviceList()
            ' An empty tree is skipped. BeginUpdate and EndUpdate batch the visibility pass and
            ' the count refresh into a single redraw.
            If utwNetwork.Nodes.Count > 0 Then
                utwNetwork.BeginUpdate()
                utwNetwork.UpdateNodesVisibility()
                UpdateSelectedDeviceCount()
                utwNetwork.EndUpdate()
            End If
        End Sub

        Private Sub UpdateSelectedDeviceCount()
            ' Counts checked device nodes, not SelectedDevices. 0 and 1 both use the singular ("0
            ' device selected"), and 3 gives "3 devices selected".
            If utwNetwork.CheckedDeviceNodes.Count > 1 Then
                lblNumberOfDevices.Text = utwNetwork.CheckedDeviceNodes.Count & " devices selected"
            Else
                lblNumberOfDevices.Text = utwNetwork.CheckedDeviceNodes.Count & " device selected"
            End If
        End Sub

#End Region

    End Class


End Namespace
