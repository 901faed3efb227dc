Imports Braretix.Network.Data

''' <summary>
''' Represents the interface to select the device.
''' </summary>
Public Interface ISelectDeviceProvider

    ''' <summary>
    ''' Selects the device from the list of devices  detected.
    ''' </summary>
    ''' <returns>device to control.</returns>
    Function SelectDevice(ByVal application As SchedulerApplication) As IDevice

End Interface
