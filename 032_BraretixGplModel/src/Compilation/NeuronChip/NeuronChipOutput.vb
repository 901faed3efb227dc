' Collects compiled Neuron Chip code and its debug points. BeginCompilation reserves header bytes
' at the start of the byte stream, and AddDebugPoint inserts one debug instruction per output
' port. The size members measure the code either by instruction address or by stream length.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Debug
Imports Braretix.Gpl.Model.Debug.NeuronChip
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Compilation.NeuronChip
    Public Class NeuronChipOutput
        Inherits StackBasedOutput

        Public Overrides ReadOnly Property TotalCodeSize As Integer
            Get
                Dim lastInstruction As NeuronChipInstruction

                lastInstruction = CType(Me.LastCodeInstruction, NeuronChipInstruction)

                If lastInstruction IsNot Nothing Then
                    ' Code ends just past the last instruction, so Page 2, Address 100 and a
                    ' 3-byte instruction give 103. An output with no instructions gives 0.
                    Return lastInstruction.AbsoluteAddress + lastInstruction.TotalInstructionSize
                Else
                    Return 0
                End If
            End Get
        End Property

        Public Sub New(ByVal document As IDrawingDocument, ByVal projectCompiler As IProjectCompiler)
            MyBase.New(document, projectCompiler)
        End Sub

        Public Overrides Sub AddDebugPoint(ByVal output As IOutputPort)
            Dim instruction As NeuronChipInstruction

            ' Each output port gets at most one debug point, so repeat calls for the same port add
            ' nothing.
            If Not Me.ContainsDebugPoint(output) Then
                instruction = New NeuronChipInstruction(NeuronChipInstructionCode.AccumulateDebugValue)
                ' The debug instruction is appended at the current code position and stored in the
                ' debug point together with its block and port.
                Me.AddCodeInstruction(instruction)
                Me.DebugPoints.Add(output, New NeuronChipDebugPoint(output.Block, output, instruction))
            End If
        End Sub


        Public Overrides Sub BeginCompilation()
            MyBase.BeginCompilation()

            ' Write the length of the variables to the page 1, Take room for the following:
            ' 4th byte CheckSum
            ' 5th byte Length Bit Lo
            ' 6th byte Length Bit Hi
            Dim variablesPage As Byte() = New Byte(5) {}
            ' These six zero bytes go into the stream before any code, so every instruction
            ' written later follows them.
            Me.ByteCodeDuringCompilation.Write(variablesPage, 0, variablesPage.Length)

        End Sub

        Public Function GetCompiledCodeSize(ByVal includeHeader As Boolean) As Integer
            Dim size As Integer

            ' The finished ByteCode wins over the in-progress stream. If neither exists, size
            ' stays 0 before the header adjustment.
            If ByteCode IsNot Nothing Then
                size = ByteCode.Length
            ElseIf ByteCodeDuringCompilation IsNot Nothing Then
                size = CInt(ByteCodeDuringCompilation.Length)
            End If
            If Not includeHeader Then
                size -= 4 'Length of header
            End If

            Return size
        End Function
    End Class
End Namespace
