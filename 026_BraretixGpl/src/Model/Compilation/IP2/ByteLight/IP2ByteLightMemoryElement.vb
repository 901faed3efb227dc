' Numeric memory element codes for byte-light group alarm limits and deadband.
Namespace Model.Compilation.IP2.ByteLight
    Public Enum IP2ByteLightMemoryElement
        ByteLightGroupAlarmValueHighLimit = 289
        ByteLightGroupAlarmValueLowLimit = 290
        ByteLightGroupAlarmValueDeadband = 291

    End Enum
End Namespace
