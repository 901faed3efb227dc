' Names each IP2 runtime object kind and, through the IP2DeviceCollectionName attribute, gives the
' device collection name it maps to. Members take implicit values in declaration order. Each
' member except Undefined carries exactly one collection name.
Namespace Configuration.IP2
    ''' <summary>
    ''' Represents the various IP2 runtime object types.
    ''' </summary>
    Public Enum IP2RuntimeObjectType
        ''' <summary>
        ''' Undefined is 0, the enum's default value, and has no collection name. Each later
        ''' member's value comes from its position, so inserting a member in the middle renumbers
        ''' every member after it.
        ''' </summary>
        Undefined
        <IP2DeviceCollectionName("hardware-inputs")>
        HardwareInput
        <IP2DeviceCollectionName("hardware-outputs")>
        HardwareOutput
        <IP2DeviceCollectionName("floating-outputs")>
        FloatingOutput
        <IP2DeviceCollectionName("analog-values")>
        AnalogValue
        <IP2DeviceCollectionName("binary-values")>
        BinaryValue
        <IP2DeviceCollectionName("multi-state-values")>
        MultiStateValue
        <IP2DeviceCollectionName("network-values")>
        NetworkValue
        <IP2DeviceCollectionName("smartvues")>
        SmartVue
        <IP2DeviceCollectionName("smartvue-inputs")>
        SmartVueInput
        <IP2DeviceCollectionName("calendars")>
        Calendar
        <IP2DeviceCollectionName("schedules")>
        Schedule
        ''' <summary>
        ''' The collection name does not follow the member name here, as also with Lcd and
        ''' SmartSense below. The attribute, not the member name, gives the device collection.
        ''' </summary>
        <IP2DeviceCollectionName("loops")>
        Pid
        <IP2DeviceCollectionName("timers")>
        Timer
        <IP2DeviceCollectionName("multisensors")>
        MultiSensor
        <IP2DeviceCollectionName("light-sunblind-inputs")>
        LightSunblindInput
        <IP2DeviceCollectionName("light-outputs")>
        LightOutput
        <IP2DeviceCollectionName("sunblind-outputs")>
        SunblindOutput
        <IP2DeviceCollectionName("sunblind-output-objects")>
        SunblindOutputObject
        <IP2DeviceCollectionName("numeric-variables")>
        NumericVariable
        <IP2DeviceCollectionName("trend-logs")>
        TrendLog
        <IP2DeviceCollectionName("notification-classes")>
        NotificationClass
        <IP2DeviceCollectionName("modbus-points")>
        ModbusPoint
        <IP2DeviceCollectionName("ecx-displays")>
        Lcd
        <IP2DeviceCollectionName("generic-extension-points")>
        GenericExtensionPoint
        <IP2DeviceCollectionName("byte-light-groups")>
        ByteLightGroup
        <IP2DeviceCollectionName("bacnet-byte-light-groups")>
        BacnetByteLightGroup
        <IP2DeviceCollectionName("m-bus-devices")>
        MbusDevice
        <IP2DeviceCollectionName("m-bus-points")>
        MbusPoint
        <IP2DeviceCollectionName("ble-room-devices")>
        SmartSense
        <IP2DeviceCollectionName("ble-room-device-inputs")>
        SmartSenseInput
        <IP2DeviceCollectionName("internal-sensors")>
        InternalSensor
        <IP2DeviceCollectionName("led-lights")>
        LedLights
        ''' <summary> The control numeric arrays and their sorted views (collection names follow numeric-variables). </summary>
        <IP2DeviceCollectionName("numeric-arrays")>
        NumericArray
        ''' <summary>
        ''' Member order matters for values, so new kinds belong after this one if stored integer
        ''' values must stay stable.
        ''' </summary>
        <IP2DeviceCollectionName("sort-numeric-arrays")>
        SortNumericArray
    End Enum
End Namespace
