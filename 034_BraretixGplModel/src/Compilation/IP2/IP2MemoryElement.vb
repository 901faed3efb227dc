Namespace Compilation.IP2
    ''' <summary>
    ''' Exhaustive list of all the IP2 memory elements used in the smarteditor. Used in the generation and compilation
    ''' </summary>
    Public Enum IP2MemoryElement
        ''' <summary>
        ''' Values are explicit and not contiguous: 289 to 291 and 295 to 300 are skipped.
        ''' </summary>
        HardwareInputAlarmValueHighLimit = 280
        HardwareInputAlarmValueLowLimit = 281
        HardwareInputAlarmValueDeadband = 282
        HardwareOutputAlarmValueHighLimit = 283
        HardwareOutputAlarmValueLowLimit = 284
        HardwareOutputAlarmValueDeadband = 285
        AnalogValueAlarmValueHighLimit = 286
        AnalogValueAlarmValueLowLimit = 287
        AnalogValueAlarmValueDeadband = 288
        SmartVueInputAlarmValueHighLimit = 292
        SmartVueInputAlarmValueLowLimit = 293
        SmartVueInputAlarmValueDeadband = 294
        LightOutputDaliReliability = 301
        LightOutputDaliFlag = 302
        LightOutputRGBWColor = 303
        ''' <summary>
        ''' ControlNumericVariable is 48, far below the rest, so members are not in numeric order.
        ''' </summary>
        ControlNumericVariable = 48
        InternalSensor = 304
        LedLightsScene = 305
        LedLightsBrightness = 306

    End Enum
End Namespace
