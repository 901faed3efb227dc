' Checks that IsBranchInstruction matches an IP instruction only against the generic stack opcode
' of the same branch kind, never against a different branch kind or for a non-branch opcode.
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Gpl.Model.Compilation.StackBased

''' <summary>The IP controller's branch opcodes as the stack compiler finds them when it resolves jumps (033).</summary>
Public Class IPInstructionTests

    <Fact>
    Public Sub EachBranchKindIsFoundOnItsOwnOpcode()
        Assert.True(New IPInstruction(IPInstructionCode.Branch).IsBranchInstruction(InstructionCode.Branch))
        Assert.True(New IPInstruction(IPInstructionCode.BranchZero).IsBranchInstruction(InstructionCode.BranchZero))
        Assert.True(New IPInstruction(IPInstructionCode.BranchNotZero).IsBranchInstruction(InstructionCode.BranchNotZero))

        ' The same branch family is not enough: an unconditional branch does not match the
        ' zero-test branch.
        Assert.False(New IPInstruction(IPInstructionCode.Branch).IsBranchInstruction(InstructionCode.BranchZero))
        Assert.False(New IPInstruction(IPInstructionCode.PushData).IsBranchInstruction(InstructionCode.Branch))
    End Sub

End Class
