Namespace Platforms.IP

    ''' <summary>
    ''' Contains the IDs of the BACnet Private transfer services used to manage the
    ''' application via the builder
    ''' </summary>
    Public Enum PrivateTransferService As Integer
        ''' <summary>
        ''' Each number is the service ID the device receives, so never renumber; 12-14, 16, 17, 19
        ''' and 21 are unused here.
        ''' </summary>
        RebuildObjectList = 1
        DebugCommand = 2
        LearnCommand = 3
        RetreiveModelType = 4
        ResetPersistentValue = 5
        ReadWriteMemoryElement = 6 'Used by GBC IP
        GetHardwareID = 7
        GetFirmwareVersion = 8
        SetFileAccess = 9
        InitializeDamper = 10
        ReinitializeObjectValues = 11
        GetExternalPointsValues = 15 'Used by VND IP
        ResetPIDs = 18
        GetExternalDeviceData = 20
        GetExternalDeviceDataByType = 22
    End Enum

End Namespace
