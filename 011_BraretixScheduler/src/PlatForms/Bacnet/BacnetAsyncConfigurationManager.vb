Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data


Namespace PlatForms.Bacnet
Public Class BacnetAsyncConfigurationManager
#Region "Methods"

#Region "< Constructors >"

    ''' <summary>
    ''' A shared constructor runs once, before the class is first used, so _Helper is set before any
    ''' of these methods can call it.
    ''' </summary>
    Shared Sub New()

        ' Hook up the processing type checker to the configuration helper.
        _Helper = New BacnetDeviceAsyncConfigurationHelper(New BacnetDeviceConfigurationProcessingTypeChecker)

    End Sub

#End Region

#Region "< Configuration Processing Queries >"

    ''' <summary>
    ''' Indicates if a device's configuration is processed asynchronously.
    ''' </summary>
    ''' <param name="device">The target device.</param>
    ''' <returns>Whether the configuration is processed asynchronously for the specified <paramref name="device"/>.</returns>
    Public Function IsConfigurationProcessedAsynchronously(device As IDevice) As Boolean

        ' This is an instance method, yet it uses the shared helper, so every instance gives the
        ' same answer.
        Return _Helper.IsConfigurationProcessedAsynchronously(device)

    End Function


    ''' <summary>
    ''' Waits for the specified <paramref name="device"/> to be done processing configuration, and
    ''' returns a value indicating whether a result was obtained within the default timeout.
    ''' </summary>
    ''' <param name="device">The target device.</param>
    ''' <returns>Whether the device has processed its configuration within the default timeout.</returns>
    Public Shared Function WaitForConfigurationToBeProcessed(device As IDevice) As Boolean

        ' Uses the helper's own default timeout.
        Return _Helper.WaitForConfigurationToBeProcessed(device)

    End Function


    ''' <summary>
    ''' Waits for the specified <paramref name="device"/> to be done processing configuration, and
    ''' returns a value indicating whether a result was obtained within the specified <paramref name="timeout"/>.
    ''' </summary>
    ''' <param name="device">The target device.</param>
    ''' <param name="timeout">The maximum time to wait for a result.</param>
    ''' <returns>Whether the device has processed its configuration within the specified <paramref name="timeout"/>.</returns>
    ''' <remarks>Returns immediately if the specified <paramref name="device"/> is processing its configuration synchronously.</remarks>
    Public Shared Function WaitForConfigurationToBeProcessed(device As IDevice, timeout As TimeSpan) As Boolean

        Return _Helper.WaitForConfigurationToBeProcessed(device, timeout)

    End Function


    ''' <summary>
    ''' Indicates if the specified device is busy processing configuration segmentation.
    ''' </summary>
    ''' <param name="device">The target device.</param>
    ''' <returns>Whether the device is busy processing configuration.</returns>
    Public Shared Function IsBusyProcessingConfiguration(device As IDevice) As Boolean

        ' Goes to the same shared helper, so its state is shared across all callers.
        Return _Helper.IsBusyProcessingConfiguration(device)

    End Function

#End Region

#End Region

#Region "Private Shared Fields"

    ''' <summary>
    ''' Holds a reference to the BACnet configuration helper.
    ''' </summary>
    ''' <remarks>This reference is used by <see cref="BacnetAsyncConfigurationManager"/>'s convenience methods.</remarks>
    Private Shared _Helper As BacnetDeviceAsyncConfigurationHelper

#End Region

End Class
End Namespace
