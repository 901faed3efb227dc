' Monitors one message tag on an AX device by handing update delivery to a
' MessageTagUpdateManager. The manager is created in the constructor for the device's network and
' device handles, and its code filter starts with the given message code. StartMonitoring links
' the tag to the local device first, then starts the manager, then subscribes to its updates.
' StopMonitoring unsubscribes before stopping the manager. Registering or unregistering a code
' only edits the manager's filter.
Namespace Lon.AX.Protocol.v3
    Public Class BcpMessageTagMonitor
        Inherits MessageTagMonitor

        Private m_Manager As MessageTagUpdateManager

        Public Sub New(device As AXDevice, messageTagName As String, messageCode As Integer)
            MyBase.New(device, messageTagName, messageCode)

            ' The casts require the device's object server to be an AXObjectServer whose
            ' communication layer is a BcpCommunicationManager, and the device's network to be an
            ' AXNetwork; otherwise construction throws InvalidCastException.
            m_Manager = New MessageTagUpdateManager(CType(CType(device.ObjectServer, AXObjectServer).CommunicationLayer, BcpProtocol.v3.BcpCommunicationManager), 0, CType(device.Network, AXNetwork).Handle, device.Handle)
            m_Manager.MessageCodesFilter.Add(messageCode)

        End Sub


        Public Overrides Sub StartMonitoring()
            ' Link the messagetag to the local device.
            LinkToLocalLonDevice()

            ' Start the manager.
            m_Manager.Start()

            AddHandler m_Manager.MessageTagUpdateReceived, AddressOf OnManagerMessageTagUpdateReceived

        End Sub

        Public Overrides Sub StopMonitoring()

            RemoveHandler m_Manager.MessageTagUpdateReceived, AddressOf OnManagerMessageTagUpdateReceived

            ' Stop the manager.
            m_Manager.Stop()
        End Sub

        Protected Overrides Sub InternalRegisterMessageCode(code As Integer)
            m_Manager.MessageCodesFilter.Add(code)
        End Sub

        Protected Overrides Sub InternalUnRegisterMessageCode(code As Integer)
            m_Manager.MessageCodesFilter.Remove(code)
        End Sub


        ''' <summary>
        ''' Links the local device to the given messagetag.
        ''' </summary>
        Private Sub LinkToLocalLonDevice()

            ' Create the xml request.
            Dim request As New AddMessageTagLinkRequest()
            ' Copy message tag information from the device.
            request.NetworkInterfaceName = CType(Device.Network, AXNetwork).InterfaceName
            request.DeviceHandle = CType(Device, AXDevice).Handle
            request.DeviceNodeId = CType(Device, AXDevice).NodeId
            request.DeviceSubnetId = CType(Device, AXDevice).SubnetId
            request.SourceTagName = MessageTagName

            ' Execute the transaction.
            Dim transaction As BcpProtocol.v3.BcpTransaction = CType(CType(Device.ObjectServer, AXObjectServer).CommunicationLayer, Protocol.v3.LonBcpCommunicationManager).CreateTransaction(request)
            transaction.Execute()

            ' Read and analyze the response.
            Dim response As AddMessageTagLinkSuccessResponse = CType(transaction.ResponseObject, AddMessageTagLinkSuccessResponse)

            ' A null or empty job handle means no database job follows the link. Otherwise the
            ' call blocks until the job finishes, so the manager is started only after the binding
            ' exists.
            If Not String.IsNullOrEmpty(response.JobHandle) Then

                Dim databaseManager As New BcpProtocol.v3.Database.DatabaseJobManager(CType(CType(Device.ObjectServer, AXObjectServer).CommunicationLayer, BcpProtocol.v3.BcpCommunicationManager), response.JobHandle)
                databaseManager.JobName = "create message tag binding"

                databaseManager.WaitForJobToComplete()
            End If
        End Sub

        Private Sub OnManagerMessageTagUpdateReceived(sender As Object, e As MessageTagUpdateReceivedEventArgs)

            ' Re-raises the update with this monitor's device in place of the manager as source,
            ' and passes the raw value and message code through unchanged.
            OnUpdateReceived(New MessageTagUpdateReceivedEventArgs(Device, e.RawValue, e.MessageCode))

        End Sub
    End Class
End Namespace
