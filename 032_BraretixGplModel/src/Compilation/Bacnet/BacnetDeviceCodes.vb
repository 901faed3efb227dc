Namespace Compilation.Bacnet

    ''' <summary>
    '''   Properties of a sunblind output, given to PUSHA / POPA.
    ''' </summary>
    Public Enum EBacnetSunblindProperty
        Translation = 1
        Rotation = 2
        TranslationFeedback = 3
        RotationFeedback = 4
        Priority = 5
        Reliability = 6
        StatusFlags = 7
        Runtime = 8
        Trigger = 9
        [Function] = 10
    End Enum

    ''' <summary>
    '''   Properties of a SmartButton, given to PUSHA / POPA.
    ''' </summary>
    Public Enum EBacnetSmartButtonProperty
        Value = 1
        WriteValue = 2
        Reliability = 3
        StatusFlags = 4
    End Enum

    ''' <summary>
    '''   Bit position of a flag in a BACnet StatusFlags value (in-alarm 0, fault 1, overridden 2,
    '''   out-of-service 3): the number of bits to shift to bring it to bit 0.
    ''' </summary>
    Public Enum EBacnetHelperShift
        Fault = 1
        OutOfService = 3
    End Enum

    ''' <summary>
    '''   Leaf of a SmartVue element, given to PUSHA / POPA.
    ''' </summary>
    Public Enum SmartVueLeafIndex
        Input = 1
        InputReliability = 2
        InputStatusFlag = 3
        AlarmSetpoint = 4
        Condition = 5
        Elevation = 6
        RegisterOutput = 7
        RegisterUpdate = 8
    End Enum

    ''' <summary>
    '''   Offset of a module's value within its instance, given to PUSHA / POPA.
    ''' </summary>
    Public Enum BacnetInstanceOffset
        DifferentialPressureModule_Value = 0
        DifferentialPressureModule_SpecificCommand = 1
    End Enum
End Namespace
