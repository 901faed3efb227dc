' Watches one message tag on an A-X device through a MessageTagUpdateManager that filters incoming
' updates by message code. Starting links the tag on the server, waits for any database job the
' link creates, starts the manager and only then subscribes to it; stopping unsubscribes before
' stopping. Each update is passed on as this monitor's own event, moved to the server's
' synchronizer when it needs invoking.
Imports Braretix.Network.Data.BcpProtocol.v3.Database
Imports Braretix.Network.Data.Lon.AX.Protocol

Namespace Lon.AX.Protocol.v3
    Public Class BcpMessageTagMonitor
        Inherits MessageTagMonitor

#Region "Members"
#End Region

#Region "Properties"
        Public Shadows ReadOnly Property Device As AXDevice
            Get
                Return DirectCast(MyBase.Device, AXDevice)
            End Get
        End Property

#End Region

#Region "Constructors"
        Public Sub New(device As AXDevice, messageTagName As String, messageCode As Integer)
            MyBase.New(device, messageTagName, messageCode)
            ' The manager is bound to the device's network and device handles, and the
            ' constructor's code is the first entry in its filter.
            m_Manager = New MessageTagUpdateManager(DirectCast(device.ObjectServer, AXObjectServer).CommunicationLayer, 0, DirectCast(device.Network, AXNetwork).Handle, device.Handle)
            m_Manager.MessageCodesFilter.Add(messageCode)
        End Sub
#End Region

#Region "Public methods"
        Public Overrides Sub StartMonitoring()
            LinkToLocalLonDevice()
            m_Manager.Start()
            ' We do hook the event afterwards to avoid receiving messages before the manager is properly started.
            AddHandler m_Manager.MessageTagUpdateReceived, AddressOf OnManagerMessageTagUpdateReceived
        End Sub

        Public Overrides Sub StopMonitoring()
            ' First unhook event to avoid receiving messages after the call to stop.
            RemoveHandler m_Manager.MessageTagUpdateReceived, AddressOf OnManagerMessageTagUpdateReceived
            m_Manager.Stop()
        End Sub

#End Region

#Region "Protected methods"
        Protected Overrides Sub InternalRegisterMessageCode(code As Integer)
            ' Registering only changes the manager's local filter; no request is sent to the
            ' server.
            m_Manager.MessageCodesFilter.Add(code)
        End Sub

        Protected Overrides Sub InternalUnRegisterMessageCode(code As Integer)
            m_Manager.MessageCodesFilter.Remove(code)
        End Sub
#End Region

#Region "Private methods"

        ''' <summary>
        ''' Builds the link request from the device's interface name, handle, node and subnet IDs
        ''' and the tag name; the layer must be a LonBcpCommunicationManager or the cast throws.
        ''' </summary>
        Private Sub LinkToLocalLonDevice()
            Dim addMessageTagLink = New AddMessageTagLinkRequest With {
                .NetworkInterfaceName = DirectCast(Device.Network, AXNetwork).InterfaceName,
                .DeviceHandle = Device.Handle,
                .DeviceNodeId = Device.NodeId,
                .DeviceSubnetId = Device.SubnetId,
                .SourceTagName = MessageTagName
            }

            Dim transaction = DirectCast(DirectCast(Device.ObjectServer, AXObjectServer).CommunicationLayer, LonBcpCommunicationManager).CreateTransaction(addMessageTagLink)
            transaction.Execute()

            ' A non-empty job handle means the server finishes the link as a database job, and
            ' this call blocks until that job completes; an empty handle means nothing is left to
            ' wait for.
            Dim addTagLinkResponse = DirectCast(transaction.ResponseObject, AddMessageTagLinkSuccessResponse)

            If Not String.IsNullOrEmpty(addTagLinkResponse.JobHandle) Then
                ' Wait for the end of the request.
                Dim jobMgr As New Braretix.Network.Data.BcpProtocol.v3.Database.DatabaseJobManager(DirectCast(Device.ObjectServer, AXObjectServer).CommunicationLayer, addTagLinkResponse.JobHandle) With {.JobName = "create message tag binding"}
                jobMgr.WaitForJobToComplete()
            End If
        End Sub


        Private m_Manager As MessageTagUpdateManager

        ''' <summary>
        ''' New event arguments are built so the update names this monitor's Device, while the raw
        ''' value and message code are kept from the manager's event.
        ''' </summary>
        Private Sub OnManagerMessageTagUpdateReceived(sender As Object, e As MessageTagUpdateReceivedEventArgs)
            If Device.ObjectServer.Synchronizer IsNot Nothing AndAlso Device.ObjectServer.Synchronizer.InvokeRequired Then
                Device.ObjectServer.Synchronizer.Invoke(Sub(arg As Object) OnUpdateReceived(DirectCast(arg, MessageTagUpdateReceivedEventArgs)), {New MessageTagUpdateReceivedEventArgs(Device, e.RawValue, e.MessageCode)})
            Else
                OnUpdateReceived(New MessageTagUpdateReceivedEventArgs(Device, e.RawValue, e.MessageCode))
            End If
        End Sub

#End Region
    End Class
End Namespace
