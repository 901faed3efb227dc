' Dialog for picking one or more devices from a network tree control, utwNetwork, which holds the
' selection, query and multiple-selection state that this form's properties pass through. On load
' it roots the tree at the object server when there is no platform, or when the server supports
' network interoperability and has more than one network. Otherwise it roots the tree at the
' network that owns the platform's device. While nodes are added, unsupported devices, and (with
' the filter box checked) devices incompatible with the platform device, are left out.
' SchApplication must be set before the form loads, because Load reads it without a null check.
Imports System.IO
Imports System.Windows.Forms

Imports Braretix.Shared.Runtime

Namespace Utils

    Partial Public Class SelectDeviceMultiple

        Private m_Application As SchedulerApplication

        ''' <summary>
        ''' Load, the node filter and the platform checks all dereference this value, so leaving it
        ''' unset makes them throw.
        ''' </summary>
        Public Property SchApplication() As SchedulerApplication
            Get
                Return m_Application
            End Get
            Set(ByVal value As SchedulerApplication)
                m_Application = value
            End Set
        End Property

        ''' <summary>
        ''' This and the next two properties store nothing on the form; they read and write the tree
        ''' control's own state.
        ''' </summary>
        Public Property SelectedDevices As List(Of Braretix.Network.Data.IDevice)
            Get
                Return utwNetwork.SelectedDevices
            End Get
            Set(value As List(Of Braretix.Network.Data.IDevice))
                utwNetwork.SelectedDevices = value
            End Set
        End Property

        Public Property SelectedDevice As Braretix.Network.Data.IDevice
            Get
                Return utwNetwork.SelectedDevice
            End Get
            Set(value As Braretix.Network.Data.IDevice)
                utwNetwork.SelectedDevice = value
            End Set
        End Property

        Public Property DeviceQuery As String

            Get
                Return utwNetwork.DeviceQuery
            End Get
            Set(value As String)
                utwNetwork.DeviceQuery = value
            End Set

        End Property


        Public Property AllowMultipleSelection As Boolean
            Get
                Return utwNetwork.AllowMultipleSelection
            End Get

            Set(value As Boolean)

                utwNetwork.AllowMultipleSelection = value
                ' The selected-device count label is shown only in multiple-selection mode.
                lblNumberOfDevices.Visible = value

                If (Not value) Then
                    ' The filter box moves up 8 pixels each time False is set, so setting False
                    ' twice moves it 16 pixels.
                    chkFilter.Top -= 8
                End If

            End Set
        End Property

        Private Sub SelectDeviceMultiple_Load(sender As Object, e As EventArgs) Handles MyBase.Load

            HelpProvider1.HelpNamespace = Path.Combine(Application.StartupPath, Braretix.Scheduler.Info.Odm.OdmInfo.HelpFileName)
            ' The title gets an "s" only in multiple-selection mode, giving "Select Devices"
            ' rather than "Select Device".
            Me.Text = String.Format("Select Device{0}", IIf(AllowMultipleSelection, "s", String.Empty))


            Dim networkinteroperabilitySupported = False
            ' the server as the device root
            If (SchApplication.ObjectServer IsNot Nothing) Then

                ' Reads NetworkInteroperabilitySupportAttribute from the server's runtime type,
                ' inherited ones included; if there is none, interoperability stays unsupported.
                Dim objects() = SchApplication.ObjectServer.[GetType]().GetCustomAttributes(GetType(Braretix.Network.Data.NetworkInteroperabilitySupportAttribute), True)
                If objects.Length > 0 Then
                    networkinteroperabilitySupported = (DirectCast(objects(0), Braretix.Network.Data.NetworkInteroperabilitySupportAttribute)).NetworkInteroperabilitySupported

                End If
            End If

            If SchApplication.PlatForm Is Nothing OrElse (networkinteroperabilitySupported AndAlso GetNetworkCount(SchApplication.ObjectServer) > 1) Then
                utwNetwork.RootObject = SchApplication.ObjectServer
            Else
                ' With a platform and no multi-network interoperability, the tree shows only the
                ' network that owns the platform's device.
                utwNetwork.RootObject = SchApplication.PlatForm.Device.GetOwnerOfType(Of Braretix.Network.Data.INetwork)()
            End If

            ' Without a platform there is no device to compare against, so the compatibility
            ' filter is switched off and hidden.
            If SchApplication.PlatForm Is Nothing Then
                chkFilter.Checked = False
                chkFilter.Visible = False
            End If

            ' Visibility is updated only after the tree is loaded, so that it applies to the nodes
            ' just created.
            utwNetwork.LoadTreeView()
            utwNetwork.UpdateNodesVisibility()

            CustomizablePropertyManager.InvokeMethod("Window", Me)
        End Sub

        Private Function GetNetworkCount(ByVal server As Braretix.Network.Data.IObjectServer) As Integer
            Dim count = 0
            ' The loop stops after the first child list that contains any network, so the count
            ' covers that list only; lists holding 0, 2 and 3 networks give 2.
            For Each list As IEnumerable(Of Braretix.Network.Data.INetworkObject) In server.GetChildLists()
                For Each entity As Braretix.Network.Data.INetworkObject In list
                    If TypeOf entity Is Braretix.Network.Data.INetwork Then
                        count += 1
                    End If
                Next

                ' only check if there multiple networks
                If count > 0 Then
                    Exit For
                End If
            Next

            Return count

        End Function

        Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click

            ' With no device selected, the dialog stays open and shows an error instead of
            ' returning OK.
            If SelectedDevice Is Nothing Then
                MessageBox.Show("No device has been selected.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End Sub


        Private Sub Double_Click(sender As Object, e As EventArgs) Handles utwNetwork.DoubleClick

            ' In multiple-selection mode a double-click never closes the dialog; only OK confirms.
            If Not AllowMultipleSelection AndAlso SelectedDevice IsNot Nothing Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End Sub

        Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click

            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()

        End Sub

        Private Sub chkFilter_CheckedChanged(sender As Object, e As EventArgs) Handles chkFilter.CheckedChanged

            ' The refresh is skipped while the tree is empty, as when Load clears the check box
            ' before LoadTreeView runs.
            If utwNetwork.Nodes.Count > 0 Then

                ' BeginUpdate and EndUpdate wrap the visibility and count refresh so the tree
                ' repaints once.
                utwNetwork.BeginUpdate()
                utwNetwork.UpdateNodesVisibility()

                UpdateSelectedDeviceCount()

                utwNetwork.EndUpdate()


            End If
        End Sub

        Private Sub utwNetwork_AddingNetworkEntityNode(sender As Object, e As Gpl.UI.Utils.AddingNetworkObjectNodeEventArgs) Handles utwNetwork.AddingNetworkObjectNode

            ' An unsupported device is always dropped. The compatibility test applies only while
            ' the filter box is checked and a platform exists.
            If TypeOf (e.Object) Is Braretix.Network.Data.IDevice Then
                Dim newdevice = DirectCast(e.Object, Braretix.Network.Data.IDevice)
                If Not SchApplication.IsDeviceSupported(newdevice) Then
                    e.Cancel = True
                End If

                If chkFilter.Checked AndAlso SchApplication.PlatForm IsNot Nothing AndAlso Not newdevice.IsCompatibleWith(SchApplication.PlatForm.Device) Then
                    e.Cancel = True
                End If
            End If
        End Sub

        Private Sub utwNetwork_AfterCheck(sender As Object, e As Infragistics.Win.UltraWinTree.NodeEventArgs) Handles utwNetwork.AfterCheck
            UpdateSelectedDeviceCount()
        End Sub

        Private Sub UpdateSelectedDeviceCount()
            ' The plural text is used above one, so 0 gives "0 device selected" and 2 gives "2
            ' devices selected".
            If utwNetwork.CheckedDeviceNodes.Count > 1 Then
                lblNumberOfDevices.Text = utwNetwork.CheckedDeviceNodes.Count & " devices selected"
            Else
                lblNumberOfDevices.Text = utwNetwork.CheckedDeviceNodes.Count & " device selected"
            End If

        End Sub
    End Class
End Namespace
