Namespace Configuration.Bacnet
''' <summary>
''' Service numbers of the private transfers sent to a BACnet device.
''' </summary>
Public Enum BacnetPrivateDataType
    ''' <summary>
    ''' Makes the device rebuild its object list after its configuration files were written.
    ''' </summary>
    RebuildObjectList = 1
End Enum
End Namespace
