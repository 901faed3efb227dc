' Provides an object creator that reuses the BACnet/IP creator but decides online state from the
' device's RestDeviceInformationService, where only the Operational status counts as online.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest
Imports Braretix.Network.Data.Rest.Enumerations
Imports Braretix.Network.Data.Rest.Services.V2.IP
Imports Braretix.Scheduler.PlatForms.IP

Namespace PlatForms.IP2
    Public Class IP2ObjectCreator
        Inherits BacnetIPObjectCreator
        Public Sub New(ByVal device As IDevice)
            MyBase.New(device)
        End Sub

        ''' <summary>
        ''' Check whether a device is online.
        ''' </summary>
        Public Overrides Function IsDeviceOnline(ByVal refresh As Boolean) As Boolean
            If Device Is Nothing Then
                Return False
            End If
            ' A refresh updates the service state synchronously before it is read; with no device
            ' the check reports offline.
            If refresh Then
                Device.GetService(Of RestDeviceInformationService)().RefreshState()
            End If

            Return Device.GetService(Of RestDeviceInformationService)().State = RestDeviceStatus.Operational
        End Function
    End Class
End Namespace
