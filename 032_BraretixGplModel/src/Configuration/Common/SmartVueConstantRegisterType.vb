Namespace Configuration.Common
    ''' <summary>
    ''' Register positions the Bacnet scene configurator reads from the scene manager's register
    ''' lists. Values guessed (no file settles them): past the five constant registers, and the free
    ''' default-register slot 6 for NetworkSync.
    ''' </summary>
    Public Enum SmartVueConstantRegisterType
        WirelessCommissioningExited = 5
        WirelessCommissionedNewDeviceText = 6
        NetworkSync = 6
    End Enum
End Namespace
