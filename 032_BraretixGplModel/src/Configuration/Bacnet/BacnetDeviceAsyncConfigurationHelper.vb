Imports System.Threading
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Logging
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.BcpProtocol.v3
Imports NLog

Namespace Configuration.Bacnet
''' <summary>
'''  The helper manages issues related to the occurrence of asynchronous device configuration processing. 
''' </summary>
Public Class BacnetDeviceAsyncConfigurationHelper

    ''' <summary>
    ''' The retry loop runs from 0 to this count, so the shared overload makes up to three attempts,
    ''' with 50 ms between timed-out ones.
    ''' </summary>
    Private Const BusyCheckTimeOutRetryCount As Integer = 2
    Private Shared ReadOnly _DefaultConfigurationProcessingTimeout As TimeSpan = TimeSpan.FromSeconds(160)
    Private Shared ReadOnly _BusyCheckTimeOutRetryDelay As TimeSpan = TimeSpan.FromMilliseconds(50)
    Private Shared ReadOnly _Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Synchronization)

    Public Shared ReadOnly Property DefaultConfigurationProcessingTimeout As TimeSpan
        Get
            Return _DefaultConfigurationProcessingTimeout
        End Get
    End Property

    Private Shared ReadOnly Property BusyCheckTimeOutRetryDelay As TimeSpan
        Get
            Return _BusyCheckTimeOutRetryDelay
        End Get
    End Property

    Public ReadOnly Property ConfigurationProcessingTypeChecker As IDeviceConfigurationProcessingTypeChecker
        Get
            Return m_ConfigurationProcessingTypeChecker
        End Get
    End Property

    Private ReadOnly m_ConfigurationProcessingTypeChecker As IDeviceConfigurationProcessingTypeChecker

    Public Sub New(ByVal configurationProcessingTypeChecker As IDeviceConfigurationProcessingTypeChecker)
        m_ConfigurationProcessingTypeChecker = configurationProcessingTypeChecker
    End Sub

    ''' <summary>
    '''  Checks if the device relies on asynchronous configuration processing.
    ''' </summary>
    ''' <param name = "device">The device.</param>
    ''' <returns>True if it relies on asynchronous configuration processing.</returns>
    Public Function IsConfigurationProcessedAsynchronously(ByVal device As IDevice) As Boolean
        Return m_ConfigurationProcessingTypeChecker.GetDeviceConfigurationProcessingType(device) = DeviceConfigurationProcessingType.Aynchronous
    End Function

    ''' <summary>
    '''  Waits until the device is done processing the asynchronous configuration. 
    '''  This does nothing if the device isn't configured to process the configuration asynchronously.
    ''' </summary>
    ''' <param name = "device">The device.</param>
    ''' <returns>True if the configuration was processed. False if it couldn't be processed within a given timeframe.</returns>
    Public Function WaitForConfigurationToBeProcessed(ByVal device As IDevice) As Boolean
        Return WaitForConfigurationToBeProcessed(device, DefaultConfigurationProcessingTimeout)
    End Function

    ''' <summary>
    '''  Waits until the device is done processing the asynchronous configuration, or times out. 
    '''  This does nothing if the device isn't configured to process the configuration asynchronously.
    ''' </summary>
    ''' <param name = "device">The device.</param>
    ''' <param name = "timeout">The maximum timeout.</param>
    ''' <returns>True if the configuration was processed. False if it couldn't be processed within a given timeframe.</returns>
    Public Function WaitForConfigurationToBeProcessed(ByVal device As IDevice, ByVal timeout As TimeSpan) As Boolean

        ' The first time, the type check may itself send a busy check to the device. After that
        ' the checker serves its cached answer.
        If Not IsConfigurationProcessedAsynchronously(device) Then
            Return True
        End If

        _Logger.Info("Waiting for device configuration to be processed...")

        Dim stopWatch As New Stopwatch()
        stopWatch.Start()

        Dim retriesCount = 0

        Try
            ' Each pass sends a busy check. Exceptions from it, such as a final timeout or a bad
            ' response length, leave the loop and propagate, and Finally still stops the
            ' stopwatch.
            While IsBusyProcessingConfiguration(device)
                retriesCount += 1

                Dim delay = 1000
                Thread.Sleep(delay)

                ' The timeout is tested only after the 1 s sleep and without a fresh busy check,
                ' so the wait can overrun it by about a second plus request time. With a zero
                ' timeout, a busy device still costs one second before False. A device idle at the
                ' first check returns True with no sleep.
                If stopWatch.Elapsed > timeout Then
                    _Logger.Warn($"The device is taking too long to process the configuration (Exceeding {CInt(timeout.TotalMilliseconds)}ms). Stopping waiting for it.")
                    Return False
                End If

                _Logger.Trace($"Device configuration processing check. Retry #{retriesCount}")
            End While
        Finally
            stopWatch.Stop()
        End Try

        _Logger.Debug($"Device configuration processing took {CInt(stopWatch.Elapsed.TotalMilliseconds)}ms.")

        _Logger.Info("Device configuration processed.")

        Return True
    End Function

    ''' <summary>
    '''  Checks whether the device is busy processing an asynchronous configuration. Returns always False if the device isn't configured to performed asynchronous configuration processing.
    ''' </summary>
    ''' <param name = "device">The device.</param>
    ''' <returns>True if the device is busy.</returns>
    Public Function IsBusyProcessingConfiguration(ByVal device As IDevice) As Boolean
        If Not IsConfigurationProcessedAsynchronously(device) Then
            Return False
        End If

        Dim bytes = SendBusyCheckRequest(device)

        'Check response length
        If bytes.Length <> 1 Then
            ' Empty responses also land here. This reuses the Services/ServiceRequestDenied pair
            ' that the type checker reads as a non-asynchronous device. That checker calls
            ' SendBusyCheckRequest directly, so this throw does not reach its catch.
            Throw New FieldBusTransactionException("Unexpected private transfer 26 response length", ErrorClass.Services, ErrorCode.ServiceRequestDenied)
        End If

        'Check response state
        Return bytes(0) <> 0
    End Function

    ''' <summary>
    '''  Sends a busy check request to the device. This will throw if the action failed.
    ''' </summary>
    ''' <param name = "device">The device.</param>
    ''' <returns>The raw response.</returns>
    Public Shared Function SendBusyCheckRequest(ByVal device As IDevice) As Byte()
        Return SendBusyCheckRequest(device, BusyCheckTimeOutRetryCount, BusyCheckTimeOutRetryDelay)
    End Function

    ''' <summary>
    '''  Sends a busy check request to the device. This will throw if the action failed.
    ''' </summary>
    ''' <param name = "device">The device.</param>
    ''' <param name = "retryCount">The time outs retries.</param>
    ''' <param name = "retryDelay">The retry delay.</param>
    ''' <returns>The raw response.</returns>
    Public Shared Function SendBusyCheckRequest(ByVal device As IDevice, ByVal retryCount As Integer, ByVal retryDelay As TimeSpan) As Byte()

        Const serviceId = 26

        Dim bacnetService = device.GetService(Of IBacnetService)()

        _Logger.Debug("Sending busy check request...")

        Dim response As Byte() = Nothing

        Try
            ' The loop makes retryCount + 1 attempts. With a negative retryCount nothing is sent
            ' and Nothing is returned.
            For retry = 0 To retryCount
                Try
                    _Logger.Trace($">>> Executing private transfer {serviceId}.")
                    ' The response is only logged here, not validated; callers check its length.
                    response = bacnetService.SendPrivateData(serviceId, New Byte() {})

                    If response IsNot Nothing AndAlso response.Length() = 1 Then
                        _Logger.Trace($"<<< Private transfer {serviceId} replied: {response(0)}")
                    Else
                        _Logger.Trace($"<<< Private transfer {serviceId} replied with an unexpected response length ({response?.Length})")
                    End If

                    ' Any reply ends the loop, even one with an unexpected length. Only timeouts
                    ' are retried.
                    Exit For
                Catch e As BcpTransactionTimeOutException
                    If retry < retryCount Then
                        _Logger.Trace($"Private transfer {serviceId} execution timed out. Waiting {retryDelay.TotalMilliseconds}ms before reattempting.")
                        ' The delay is truncated to whole milliseconds and must not be negative.
                        ' Thread.Sleep treats -1 as infinite and rejects other negative values.
                        Thread.Sleep(CInt(retryDelay.TotalMilliseconds))
                        _Logger.Trace($"Private transfer {serviceId}. Retry #{retry + 1}")
                        Continue For
                    Else
                        _Logger.Debug("Busy check request execution timed out.")
                        Throw
                    End If
                Catch e As Exception
                    _Logger.Error($"Busy check request execution error: {e.Message}", e)
                    Throw
                End Try
            Next
        Finally
            _Logger.Debug("Done sending busy check request.")
        End Try

        Return response ' Should never be null or empty at this point
    End Function

End Class
End Namespace
