' Treats a BACnet device as reachable only while both its own connection service and the
' connection service of its root are open. Starting tracking fetches both services. Because both
' are held WithEvents, a state change on either one triggers a new evaluation. Evaluation throws
' if tracking is disabled or either reference is missing.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Services
Imports Braretix.Gpl.Model.Platforms

Namespace Platforms.Bacnet
    Public Class BacnetDeviceReachabilityTracker : Inherits DeviceReachabilityTracker

        Public Sub New(ByVal device As IDevice)
            MyBase.New(device)
        End Sub

        Public Sub New(ByVal device As IDevice, ByVal start As Boolean)
            MyBase.New(device, start)
        End Sub

        Private WithEvents m_DeviceConnectionService As IConnectionService
        Private WithEvents m_ServerConnectionService As IConnectionService

        Private Sub OnConnectionStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _
            m_DeviceConnectionService.ConnectionStateChanged, _
            m_ServerConnectionService.ConnectionStateChanged

            RefreshReachabilityState(False)
        End Sub

        Public Overrides Sub InternalStartTracking()
            m_DeviceConnectionService = Device.GetService(Of IConnectionService)()
            ' The device can be open while the root is closed, and in that case it still counts as
            ' unreachable.
            m_ServerConnectionService = Device.GetRoot().GetService(Of IConnectionService)()
        End Sub

        Public Overrides Sub InternalStopTracking()
            ' Setting a WithEvents field to Nothing unhooks its ConnectionStateChanged handler, so
            ' no refresh fires after tracking stops.
            m_DeviceConnectionService = Nothing
            m_ServerConnectionService = Nothing
        End Sub

        Protected Overrides Function EvaluateReachabilityState() As Boolean
            If Not IsTrackingEnabled Then
                Throw New InvalidOperationException("Cannot evaluate device reachability when tracking is disabled")
            End If

            If m_ServerConnectionService Is Nothing OrElse m_DeviceConnectionService Is Nothing Then
                Throw New InvalidOperationException("Missing connection service references")
            End If

            Return m_ServerConnectionService.IsOpen AndAlso _
                m_DeviceConnectionService.IsOpen

        End Function

    End Class
End Namespace
