' Emits stack-based IP instructions that read or write the ports of a floating output, an LCD
' screen, a code scan time block and a real-time clock, one port per call. Each generator receives
' the compilation node and the port being compiled, and appends instructions to m_Compiler.Output
' in call order. Device reads push an element index first and then a device instruction whose
' literal selects which value is read. The scan time and clock reads each use a single dedicated
' instruction instead. The LCD and scan time generators return at once in write mode, while the
' clock generator ignores the mode.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP

Namespace Compilation.IP

    Partial Public Class IPCompilation

        ''' <summary>
        ''' Generates the code for a read or write to a floating output.
        ''' </summary>
        ''' <param name="compiler">The code compiler.</param>
        ''' <param name="node">The graph compilation node.</param>
        ''' <param name="generationMode">The code generation mode.</param>
        ''' <param name="port">The port for which the output is generated.</param>
        Protected Overridable Sub GenerateFloatingOutput(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            Dim floatingOutput = TryCast(node.Block, BacnetIPFloatingOutput)
            ' Both indexes stay 0, the Integer default, when no floating pair resource is
            ' selected, and generation below continues with those zeros after the error is
            ' reported.
            Dim closeOutputIndex As Integer
            Dim openOutputIndex As Integer
            ' If the resource index check fails, generation for this port ends with nothing
            ' emitted.
            If Not VerifyResourceIndex(compiler, CType(node.Block, ILimitedResource)) Then Return
            If floatingOutput.IndexProperty.Resource IsNot Nothing Then
                ' The selected floating pair resource supplies separate element indexes for the
                ' open and close outputs. The priority, override and effective output reads below
                ' use these indexes instead of the block's own Index.
                Dim resource = TryCast(floatingOutput.IndexProperty.Resource, BacnetIPFloatingOutputResource)
                closeOutputIndex = resource.CloseOutput.Value
                openOutputIndex = resource.OpenOutput.Value
            Else
                ' The per-block Boolean compilation state works as a reported flag. Once it is
                ' set, later ports of the same block skip this error, so a missing pair is
                ' reported once per block rather than once per port.
                If Not m_Compiler.GetCompilationState(Of Boolean)(floatingOutput) Then
                    m_Compiler.SetCompilationState(Of Boolean)(floatingOutput, True)
                    m_Compiler.Output.AddError(node.Block, Nothing, Nothing, node.Block.Document, "A valid floating pair must be selected.", 0)
                End If
            End If
            ' In write mode, only the position input emits code and the priority port is
            ' validated; every other port falls through without instructions.
            If generationMode = InstructionGenerationMode.WriteValue Then
                ' A priority value cannot be written alone. If the position input is unconnected,
                ' the error points at PositionInput and nothing is emitted. When it is connected,
                ' the priority port itself still emits nothing here.
                If port Is floatingOutput.PriorityInput AndAlso Not floatingOutput.IsPositionInputConnected() Then
                    m_Compiler.Output.AddError(node.Block, Nothing,
                                               floatingOutput.PositionInput, node.Block.Document,
                                               "Input position port must also be connected when priority port is connected", 0)

                    Return
                End If

                If port Is floatingOutput.PositionInput Then
                    ' The block Index is pushed first, so it is on the stack when
                    ' PopDeviceWithPriority with literal 73 performs the write.
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushData,
                                          "Push " & floatingOutput.Index &
                                          " to specify the index of the element to write.",
                                          New IPDataParameter(floatingOutput.Index)))
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PopDeviceWithPriority, "Write the Position value.", New LiteralParameter(73, 2)))
                End If
            Else
                ' Each read below follows the same two steps: push the element index, then
                ' PushDevice with a literal that picks which value of that element is read. A port
                ' matching none of the branches emits nothing.
                If port Is floatingOutput.PositionOutput Then
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushData,
                                          "Push " & floatingOutput.Index &
                                          " to specify the index of the element to read.",
                                          New IPDataParameter(floatingOutput.Index)))
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushDevice, "Read the Position value.", New LiteralParameter(73, 2)))
                ElseIf port Is floatingOutput.NumberOutput Then
                    ' The Number output emits only a single push, with no device read. It pushes
                    ' the pair resource's Index plus one, e.g. a resource Index of 4 pushes 5.
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushData,
                                          "Push " & (floatingOutput.Index + 1) & " to specify the index for the Number output.",
                                            New IPDataParameter(DirectCast(floatingOutput.IndexProperty.Resource, BacnetIPFloatingOutputResource).Index + 1)))
                ElseIf port Is floatingOutput.CloseStateOutput Then
                    ' The close and open state reads use the block's own Index, like the position
                    ' read, rather than the pair indexes.
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushData,
                                          "Push " & floatingOutput.Index & " to specify the index of the element to read.",
                                          New IPDataParameter(floatingOutput.Index)))
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushDevice, "Read the Close state.", New LiteralParameter(75, 2)))
                ElseIf port Is floatingOutput.OpenStateOutput Then
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushData,
                                          "Push " & floatingOutput.Index & " to specify the index of the element to read.",
                                          New IPDataParameter(floatingOutput.Index)))
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushDevice, "Read the Open state.", New LiteralParameter(74, 2)))
                ElseIf port Is floatingOutput.OpenPriorityOutput Then
                    ' The open and close priority reads share literal 88. Only the pushed index,
                    ' openOutputIndex or closeOutputIndex, tells them apart.
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushData,
                                          "Push " & openOutputIndex & " to specify the index of the element to read.",
                                          New IPDataParameter(openOutputIndex)))
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushDevice, "Read the Open Priority value.", New LiteralParameter(88, 2)))
                ElseIf port Is floatingOutput.ClosePriorityOutput Then
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushData,
                                          "Push " & closeOutputIndex & " to specify the index of the element to read.",
                                          New IPDataParameter(closeOutputIndex)))
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushDevice, "Read the Close Priority value.", New LiteralParameter(88, 2)))
                ElseIf port Is floatingOutput.OpenOverrideSwitch Then
                    ' The open-side override switch, override potentiometer and effective output
                    ' reads use literals 111, 110 and 112 against openOutputIndex.
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushData,
                                          "Push " & openOutputIndex & " to specify the index of the element to read.",
                                          New IPDataParameter(openOutputIndex)))
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushDevice, "Read the override switch", New LiteralParameter(111, 2)))
                ElseIf port Is floatingOutput.OpenOverridePotentiometer Then
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushData,
                                          "Push " & openOutputIndex & " to specify the index of the element to read.",
                                          New IPDataParameter(openOutputIndex)))
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushDevice, "Read the override potentiometer", New LiteralParameter(110, 2)))
                ElseIf port Is floatingOutput.OpenEffectiveOutput Then
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushData,
                                          "Push " & openOutputIndex & " to specify the index of the element to read.",
                                          New IPDataParameter(openOutputIndex)))
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushDevice, "Read the effective output value", New LiteralParameter(112, 2)))
                ElseIf port Is floatingOutput.CloseOverrideSwitch Then
                    ' The close-side override and effective reads mirror the open-side ones with
                    ' the same literals 111, 110 and 112, differing only in pushing
                    ' closeOutputIndex.
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushData,
                                          "Push " & closeOutputIndex & " to specify the index of the element to read.",
                                          New IPDataParameter(closeOutputIndex)))
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushDevice, "Read the override switch", New LiteralParameter(111, 2)))
                ElseIf port Is floatingOutput.CloseOverridePotentiometer Then
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushData,
                                          "Push " & closeOutputIndex & " to specify the index of the element to read.",
                                          New IPDataParameter(closeOutputIndex)))
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushDevice, "Read the override potentiometer", New LiteralParameter(110, 2)))
                ElseIf port Is floatingOutput.CloseEffectiveOutput Then
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushData,
                                          "Push " & closeOutputIndex & " to specify the index of the element to read.",
                                          New IPDataParameter(closeOutputIndex)))
                    m_Compiler.Output.AddCodeInstruction(
                        New IPInstruction(IPInstructionCode.PushDevice, "Read the effective output value", New LiteralParameter(112, 2)))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Generates the code for a read from the LCD Screen.
        ''' </summary>
        Protected Overridable Sub GenerateLcdScreen(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            ' Only the ReliabilityOutput port produces code, and only when reading. Write mode and
            ' any other port emit nothing once the resource index check has run.
            Dim lcdscreen = TryCast(node.Block, IPLcdScreen)
            ' The resource index check runs before the mode test, so it applies in write mode too.
            If Not VerifyResourceIndex(compiler, CType(node.Block, ILimitedResource)) Then Return
            If generationMode = InstructionGenerationMode.WriteValue Then
                Return
            End If
            If port Is lcdscreen.ReliabilityOutput Then
                ' As with the floating output reads, the LCD's Index is pushed before PushDevice
                ' with literal 164 so that the device read finds it on the stack.
                m_Compiler.Output.AddCodeInstruction(
                New IPInstruction(IPInstructionCode.PushData,
                                  "Push " & lcdscreen.Index & " to specify the index of the element to read.",
                                  New IPDataParameter(lcdscreen.Index)))
                m_Compiler.Output.AddCodeInstruction(
                    New IPInstruction(IPInstructionCode.PushDevice, "Read the Reliability of the LCD", New LiteralParameter(164, 2)))
            End If
        End Sub

        ''' <summary>
        ''' Reads the code scan time with a single GetScanTime instruction, passing the block's
        ''' ScanTimeUnit as its literal; no element index is pushed. Write mode emits nothing.
        ''' Unlike the other generators here, this method is Private and performs no resource index
        ''' check.
        ''' </summary>
        Private Sub GenerateCodeScanTime(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.WriteValue Then
                Return
            End If

            Dim scanTimeBlock = TryCast(node.Block, CodeScanTime)
            m_Compiler.Output.AddCodeInstruction(
                New IPInstruction(
                    IPInstructionCode.GetScanTime,
                    "Read code scan time",
                    New LiteralParameter(scanTimeBlock.ScanTimeUnit, 1)))
        End Sub

        ''' <summary>
        ''' Maps the clock output port to an IPRealTimeClockComponent and emits one
        ''' ReadRealTimeClock instruction. That instruction carries the component as its literal and
        ''' the component's name in its text. The generation mode is not checked, so the same read
        ''' is emitted in either mode.
        ''' </summary>
        Protected Overridable Sub GenerateRealTimeClock(ByVal compiler As StackBased.StackBasedCodeCompiler, ByVal node As StackBased.CompilationNode, ByVal generationMode As StackBased.InstructionGenerationMode, ByVal port As Shapes.Blocks.IPort)
            ' DirectCast throws an InvalidCastException if the block is not a
            ' BacnetIPRealTimeClock, unlike the TryCast used by the other generators, which yields
            ' Nothing.
            Dim clock = DirectCast(node.Block, BacnetIPRealTimeClock)
            Dim component As IPRealTimeClockComponent
            Dim instr As IPInstruction

            ' Select Case True takes the first Case whose reference comparison holds, e.g. port
            ' being clock.HourOutput selects Hour. A port matching no Case leaves component at its
            ' default enum value.
            Select Case True
                Case port Is clock.YearOutput
                    component = IPRealTimeClockComponent.Year
                Case port Is clock.MonthOutput
                    component = IPRealTimeClockComponent.Month
                Case port Is clock.DayOutput
                    component = IPRealTimeClockComponent.Day
                Case port Is clock.HourOutput
                    component = IPRealTimeClockComponent.Hour
                Case port Is clock.MinuteOutput
                    component = IPRealTimeClockComponent.Minute
                Case port Is clock.SecondOutput
                    component = IPRealTimeClockComponent.Second
                Case port Is clock.DayOfWeekOutput
                    component = IPRealTimeClockComponent.DayOfWeek
            End Select

            ' component.ToString() gives the enum member name, so a Month read is labelled "Read
            ' the Month from the RTC".
            instr = New IPInstruction(IPInstructionCode.ReadRealTimeClock, "Read the " & component.ToString() & " from the RTC", New LiteralParameter(component, 2))
            m_Compiler.Output.AddCodeInstruction(instr)
        End Sub

    End Class

End Namespace
