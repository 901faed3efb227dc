Imports Braretix.Network.Data
Imports Braretix.Network.Data.BacToolkit
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus

Namespace Platforms.Bacnet
    Public Class ProductRevisionHelper
        ''' <summary>
        '''     This function returns the BACnet device's product revision.
        ''' </summary>
        Public Shared Function ReadDeviceProductRevision(ByVal device As IDevice) As Integer
            Try
                ' The request is sent with an empty payload.
                Dim vendorReply As Byte() = device.GetService(Of IBacnetService)().SendPrivateData(27, New Byte() {})

                ' An empty reply reads as revision 0. Otherwise only the first byte is used, so
                ' revisions range from 0 to 255.
                If vendorReply.Length = 0 Then
                    Return 0
                End If

                Return vendorReply(0)
            Catch Ex As FieldBusTransactionException
                ' A device that rejects this proprietary service also reads as revision 0; every
                ' other transaction error is rethrown.
                If Ex.ErrorClass = ErrorClass.Services AndAlso Ex.ErrorCode = ErrorCode.ServiceRequestDenied Then
                    Return 0
                Else
                    Throw
                End If
            End Try

        End Function

        ''' <summary>
        '''     Returns true if the given firmware file and the given device are compatible.
        ''' </summary>
        Public Shared Function IsProductRevisionCompatibleWithDevice(ByVal firmware As FirmwareFile, ByVal device As IDevice) As Boolean
            Dim deviceProductRevision As Integer = ReadDeviceProductRevision(device)
            ' Compatibility is exact equality, so a device reading 0 matches only firmware with
            ' revision 0.
            Return firmware.ProductRevision = deviceProductRevision
        End Function

        ''' <summary>
        '''     Returns true if the given firmware file and the given device are compatible.
        ''' </summary>
        Public Shared Function IsProductRevisionCompatibleWithDevice(ByVal firmware As FirmwareFile, ByVal device As IDevice, ByRef deviceProductRevision As Integer) As Boolean
            ' Receives the revision that was read. If the read throws, the caller's value is left
            ' unchanged.
            deviceProductRevision = ReadDeviceProductRevision(device)
            Return firmware.ProductRevision = deviceProductRevision
        End Function
    End Class
End Namespace
