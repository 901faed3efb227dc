Namespace Compilation.StackBased
<Flags()>
Public Enum InstructionGenerationMode
    None            = 0
    ''' <summary>
    ''' Read and write are separate bits, so value 3 requests both.
    ''' </summary>
    ReadValue       = 2 ^ 0
    WriteValue      = 2 ^ 1
    ''' <summary> The name the SmartSense compilation uses for WriteValue. </summary>
    [Set]           = WriteValue
    ''' <summary>
    ''' The multi-value-point pass the EnOcean device block skips. No file settles the value: the next bit.
    ''' </summary>
    MVPOperation    = 2 ^ 2

End Enum
End Namespace
