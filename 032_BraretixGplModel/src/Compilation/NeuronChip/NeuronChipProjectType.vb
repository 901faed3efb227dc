Namespace Compilation.NeuronChip

    ''' <summary>
    '''   The kind of device element a PUSHA / POPA instruction addresses (first parameter).
    '''   Where a name matches one of <see cref="MemoryDevice"/> it keeps that code.
    ''' </summary>
    Public Enum NeuronChipProjectType
        NetworkVariableInput = MemoryDevice.NetworkVariableInput
        NetworkVariableOutput = MemoryDevice.NetworkVariableOutput
        FastOutput = 9
        PulseCountInput = 10
        Timer = MemoryDevice.Timer
        Pid = MemoryDevice.PidInput
        PidOutputLimit = MemoryDevice.PidLowValue
        InternalTimer = MemoryDevice.InternalTimer
        NumericGlobalConstant = MemoryDevice.GlobalAnalogConstant
        EnumGlobalConstant = MemoryDevice.GlobalEnumerationConstant
        OverridenValuePulseCountInput = 17
    End Enum
End Namespace
