Namespace Configuration.Bacnet
''' <summary>
''' Service numbers of the private transfers sent to a BACnet device.
''' </summary>
Public Enum BacnetPrivateDataType
    ''' <summary>
    ''' Makes the device rebuild its object list after its configuration files were written.
    ''' </summary>
    RebuildObjectList = 1
    ''' <summary>
    ''' Reads the firmware version (ASCII) of the component whose id is sent; the number is the
    ''' ShortStack private transfer GetFirmwareVersion's.
    ''' </summary>
    Version = 8
End Enum
End Namespace
