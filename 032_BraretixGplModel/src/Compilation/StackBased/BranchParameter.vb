Namespace Compilation.StackBased
    ''' <summary>
    ''' Represents the parameter of a branch instruction
    ''' </summary>
    ''' <remarks>This is particularly useful when we need to request at binary code generation time for the byte code value
    ''' of the instruction, since a branch instruction can't know anything about its destination instruction</remarks>
    Public MustInherit Class BranchParameter
        Inherits InstructionParameter

        ''' <summary>
        ''' The target is kept as an Instruction object rather than an address, because addresses
        ''' are assigned only after all code is built and merged; the target's address is read from
        ''' this instruction when code is generated.
        ''' </summary>
        Private m_Instruction As Instruction
        ''' <summary>
        ''' Gets the instruction that is represented by this parameter
        ''' </summary>
        ''' <value>The targeted instruction</value>
        ''' <returns>The targeted instruction</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Instruction() As Instruction
            Get
                Return m_Instruction
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of the BranchParameter
        ''' </summary>
        ''' <param name="instruction">The instruction referenced by this parameter</param>
        ''' <remarks></remarks>
        Protected Sub New(ByVal instruction As Instruction)
            ' The target is stored exactly as given; no check is made here that it is not Nothing.
            m_Instruction = instruction
        End Sub
    End Class
End Namespace
