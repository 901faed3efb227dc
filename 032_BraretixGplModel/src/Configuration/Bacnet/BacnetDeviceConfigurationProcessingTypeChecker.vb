Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Logging
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus
Imports Braretix.Network.Data.Bacnet.Services
Imports NLog

Namespace Configuration.Bacnet
''' <summary>
'''  Handles and caches device ids
'''  as keys and their corresponding processing types as values. 
''' </summary>
Public Class BacnetDeviceConfigurationProcessingTypeChecker
    Implements IDeviceConfigurationProcessingTypeChecker

    ''' <summary>
    ''' Keys are devices. The second constructor only bounds the cache size.
    ''' </summary>
    Private ReadOnly m_DeviceCache As New DeviceConfigurationProcessingTypeCache()
    Private ReadOnly m_Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Synchronization)

    Public Sub New()
    End Sub

    Public Sub New(ByVal maxCacheSize As Integer)
        m_DeviceCache.SetMaxSize(maxCacheSize)
    End Sub

    ''' <summary>
    ''' Returns the configuration processing type of the device. If the type cannot be found, attempts to find it. 
    ''' If the type cannot be determined, concludes that the device uses storage.
    ''' </summary>
    ''' <param name="device">The device.</param>
    ''' <returns>The processing type used by the device.</returns>
    Public Function GetDeviceConfigurationProcessingType(device As IDevice) As DeviceConfigurationProcessingType Implements IDeviceConfigurationProcessingTypeChecker.GetDeviceConfigurationProcessingType

        ' The lock is held during the network probe, so concurrent callers wait rather than probe
        ' the same device twice. Lookups for other devices also wait meanwhile.
        SyncLock m_DeviceCache.LockObject
            Dim processingType As DeviceConfigurationProcessingType
            ' If the probe throws, nothing is cached and the next call probes again.
            If Not m_DeviceCache.TryGetDeviceProcessingType(device, processingType) Then
                ' Not in cache, determine and add to cache
                processingType = CType(If(IsDeviceRelyingOnAsynchronousConfigurationProcessing(device), DeviceConfigurationProcessingType.Aynchronous, DeviceConfigurationProcessingType.Synchronous), DeviceConfigurationProcessingType)
                m_DeviceCache.AddDeviceEntry(device, processingType)
            End If
            Return processingType
        End SyncLock
    End Function

    ''' <summary>
    '''  Checks whether the device relies on asynchronous configuration processing.
    ''' </summary>
    ''' <param name = "device">The device.</param>
    ''' <returns>True if the device relies on asynchronous configuration processing.</returns>
    Private Function IsDeviceRelyingOnAsynchronousConfigurationProcessing(ByVal device As IDevice) As Boolean
        m_Logger.Debug($"Checking if device {device.Path} is relying on asynchronous configuration processing...")
        Try
            ' Any non-empty reply marks the device asynchronous, whatever its content. An empty
            ' reply falls through to Storage.
            Dim bytes = BacnetDeviceAsyncConfigurationHelper.SendBusyCheckRequest(device)

            'Check response length
            If bytes.Length <> 0 Then
                m_Logger.Debug($"Device {device.Path} is relying on asynchronous configuration processing")
                Return True
            End If
        Catch e As FieldBusTransactionException
            ' A device that denies the service is taken as Storage and cached as such. Any other
            ' field bus error propagates and leaves the cache unchanged.
            If e.ErrorClass = ErrorClass.Services AndAlso e.ErrorCode = ErrorCode.ServiceRequestDenied Then
                ' The device is not relying on asynchronous configuration processing
                m_Logger.Debug($"Device {device.Path} is not relying on asynchronous configuration processing")
                Return False
            Else
                ' An unexpected error occured. Rethrow
                m_Logger.Error($"An unexpected field bus error occurred while checking if device {device.AccessKeyValue} is relying on asynchronous configuration processing", e)
                Throw
            End If
        End Try

        ' Device is not relying on asynchronous configuration processing
        m_Logger.Debug($"Device {device.Path} is not relying on asynchronous configuration processing")
        Return False
    End Function

    ''' <summary>
    ''' Forgets the configuration type of the specified device from the cache, if the cache contains it.
    ''' </summary>
    ''' <param name="device">The device.</param>
    ''' <returns>Whether the device was removed from the cache.</returns>
    Public Function ForgetDeviceConfigurationProcessingType(device As IDevice) As Boolean
        Return m_DeviceCache.RemoveDeviceEntry(device)
    End Function

    ''' <summary>
    '''  Forgets all configuration processing types from the cache.
    ''' </summary>
    Public Sub ForgetAllDeviceConfigurationProcessingTypes()
        m_DeviceCache.Clear()
    End Sub
End Class
End Namespace
