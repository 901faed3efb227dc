' Assigns each of four MBus memory elements a fixed integer code, set explicitly so reordering
' members keeps values.
Namespace Model.Compilation.IP.MBus

    ''' <summary>
    ''' Consecutive codes 0x113–0x116 (275–278).
    ''' </summary>
    Public Enum MBusMemoryElement
        MBusPointValue = &H113
        MbusPointReliability = &H114
        MbusPointValueUpdate = &H115
        MBusTrigger = &H116
    End Enum

End Namespace
