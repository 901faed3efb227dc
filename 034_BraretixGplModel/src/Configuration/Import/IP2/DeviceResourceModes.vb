Namespace Configuration.Import.IP2

    ''' <summary>
    ''' How an IP2 device keeps the resources of a type, tested by the import against the bits of
    ''' Platform.GetResourceMode: one resource (Single), one resource per bound variable
    ''' (SingleFromBoundVariable), or many under an extended index (MultipleExtended). The bits lie
    ''' above the ones ResourceMode uses itself.
    ''' </summary>
    <Flags()>
    Public Enum DeviceResourceModes
        [Single] = 2 ^ 10
        SingleFromBoundVariable = 2 ^ 11
        MultipleExtended = 2 ^ 12
    End Enum

End Namespace
