Imports Braretix.Gpl.Model.Compilation.ShortStack
Imports Braretix.Gpl.Model.Compilation.StackBased

''' <summary>
''' The compiler sizes and encodes each instruction as the device reads it: a stack operand
''' above 254 takes the 0xFF escape form, data values are little-endian Singles, and DROPX
''' removes as many stack entries as its operand says.
''' </summary>
Public Class StackInstructionTests

    <Fact>
    Public Sub LargeStackOperandTakesEscapeFormAndCountsInSize()
        Dim instruction As New ShortStackInstruction(ShortStackInstructionCode.DropCount, "Drop 300", New LiteralParameter(300, 1))

        Assert.Equal(New Byte() {&HFF, &H2C, &H1}, instruction.GetParameterBytes(instruction.Parameters(0)))
        Assert.Equal(4, instruction.TotalInstructionSize)
        Assert.Equal(-300, instruction.GetInstructionStackModifierCount())
        Assert.Equal("DROPX", instruction.GetInstructionText())
    End Sub

    <Fact>
    Public Sub DataParameterIsLittleEndianSingle()
        Dim instruction As New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1.5", New ShortStackDataParameter(1.5))

        Assert.Equal(New Byte() {0, 0, &HC0, &H3F}, instruction.GetParameterBytes(instruction.Parameters(0)))
        Assert.Equal(1, instruction.GetInstructionStackModifierCount())
    End Sub

End Class
