Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Compilation

Namespace Compilation.ShortStack
    ''' <summary>
    ''' Represents the output of the compilation process.
    ''' </summary>
    Public Class ShortStackOutput
        Inherits StackBased.StackBasedOutput

        ''' <inheritdoc/>
        Public Overrides ReadOnly Property TotalCodeSize() As Integer
            Get
                ' DirectCast of Nothing yields Nothing, so an output with no instructions takes
                ' the Else branch.
                Dim convertedInstruction As ShortStackInstruction = DirectCast(LastCodeInstruction, ShortStackInstruction)

                If (convertedInstruction IsNot Nothing) Then
                    Return convertedInstruction.Address + convertedInstruction.TotalInstructionSize
                Else
                    ' Nothing converts to 0 for Integer, so an empty output reports size 0. With
                    ' instructions, a last instruction at address 120 with 5 bytes gives 125.
                    Return Nothing
                End If
            End Get
        End Property


        ''' <summary>
        ''' Initializes a new <see cref="ShortStackOutput"/>.
        ''' </summary>
        ''' <param name="document">The <see cref="IDrawingDocument"/> for which to record the output.</param>
        ''' <param name="projectCompiler">The <see cref="IProjectCompiler"/> currently being used.</param>
        Public Sub New(ByVal document As IDrawingDocument, ByVal projectCompiler As IProjectCompiler)
            MyBase.New(document, projectCompiler)
        End Sub


        ''' <inheritdoc/>
        Public Overrides Sub AddDebugPoint(ByVal output As IOutputPort)
            ' There is at most one debug point per output port, and later calls for the same port
            ' add nothing.
            If (Not Me.ContainsDebugPoint(output)) Then
                Dim accumulateDebugValueInstruction As New ShortStackInstruction(ShortStackInstructionCode.AccumulateDebugValue)

                ' The accumulate instruction is appended at the current end of code, so its
                ' position depends on when AddDebugPoint is called during generation.
                Me.AddCodeInstruction(accumulateDebugValueInstruction)

                Me.DebugPoints.Add(output, New Braretix.Gpl.Model.Debug.ShortStack.ShortStackDebugPoint(output.Block, output, accumulateDebugValueInstruction))
            End If
        End Sub


        ''' <inheritdoc/>
        Public Overrides Sub BeginCompilation()
            MyBase.BeginCompilation()

            ' Reserves six zero bytes for CRC, runtime version and code length, so code starts at
            ' CodeStartPosition. AddTotalAndCRC fills them when generation ends.
            Dim headerData As Byte() = New Byte(ShortStackProjectCodeCompiler.CodeStartPosition - 1) {}
            Me.ByteCodeDuringCompilation.Write(headerData, 0, headerData.Length)
        End Sub


        ''' <summary>
        ''' Returns the size of the compiled code.
        ''' </summary>
        ''' <param name="includeHeader">True to include the whole header in the size calculation, false to leave out the CRC and runtime version bytes that precede the code length.</param>
        Public Function GetCompiledCodeSize(ByVal includeHeader As Boolean) As Integer
            Dim codeSize As Integer

            If (Me.ByteCode IsNot Nothing) Then
                codeSize = Me.ByteCode.Length
            ElseIf (Me.ByteCodeDuringCompilation IsNot Nothing) Then
                codeSize = CInt(Me.ByteCodeDuringCompilation.Length)
            End If

            ' Without the header, the size counts from the code length field onward: 100 code
            ' bytes give 106 - 4 = 102.
            If (Not includeHeader) Then
                codeSize -= ShortStackProjectCodeCompiler.CodeLengthPosition
            End If

            Return codeSize
        End Function

    End Class
End Namespace
