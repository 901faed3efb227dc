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

End Enum
End Namespace
