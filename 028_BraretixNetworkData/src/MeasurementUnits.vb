''' <summary>
''' What the values of a BACnet SmartVue module's memory elements measure: a register holds a number of words, its
''' update flag a reset count, a condition an enabled/disabled state. Each member is the code of the memory element
''' that holds such a value (the numbers of the BACnet memory elements SmartVueRegister, SmartVueRegisterUpdate and
''' SmartVueCondition), so the generic SmartVue blocks pass it as their memory element.
''' </summary>
Public Enum MeasurementUnits
    NumberOfWords = 83
    Disabled = 84
    ResetCount = 108
End Enum
