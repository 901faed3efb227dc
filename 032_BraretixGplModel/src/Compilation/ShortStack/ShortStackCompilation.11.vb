' Emits ShortStack stack instructions for four kinds of block (internal actuator, null test,
' device info and light-and-sunblind module input) and checks that light and sunblind output
' blocks have a selected resource. Each generator casts the node's block to its concrete type and
' branches on the generation mode. It then picks the port by reference identity and appends
' instructions to m_Compiler.Output. A port that matches no case produces no instructions.
' Missing-resource errors are raised only once per block, using a Boolean compilation-state flag
' that the compiler keeps for that block. The verify methods check connections after that resource
' check, whether or not the check failed.
Imports RALNEZO.Shared

Imports Braretix.Common.Workflow
Imports Braretix.Gpl.Model.Common
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.Math
Imports Braretix.Gpl.Model.Shapes.Blocks.Conversion
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Network.Data.Bacnet


Namespace Compilation.ShortStack
    Partial Public Class ShortStackCompilation

        ''' <summary>
        ''' Generates the instructions to read or write the value for the given port of a ShortStack internal actuator block.
        ''' </summary>
        ''' <param name="compiler">The code compiler.</param>
        ''' <param name="node">The current node to include in the compilation output.</param>
        ''' <param name="generationMode">The generation mode.</param>
        ''' <param name="port">The port to generate.</param>
        Private Sub GenerateInternalActuator(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            Dim block = node.Block
            ' CType throws InvalidCastException if the node's block is not a
            ' ShortStackInternalActuator, so this method must only be dispatched for that block
            ' type.
            Dim internalActuatorBlock As ShortStackInternalActuator = CType(block, ShortStackInternalActuator)

            ' Write mode handles only the four input ports and any other mode handles only the
            ' output ports, so an output port in write mode, or an input port in read mode, emits
            ' nothing.
            If generationMode = InstructionGenerationMode.WriteValue Then
                ' Select Case True with Is compares port object references in order, and the first
                ' matching case wins; a port object not listed here falls through silently.
                Select Case True
                    Case port Is internalActuatorBlock.DamperCmdInput
                        ' The priority constant is pushed before the index, so the index ends up
                        ' on top of the stack when the priority-aware pop runs; swapping these two
                        ' pushes changes which value each one feeds.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 3 to specify the priority to write in the device.", New ShortStackDataParameter(3)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 6 to specify the index of the input in the device.", New ShortStackDataParameter(6)))
                        ' Only the damper command write uses PopDeviceWithPriority, which is why
                        ' only this case pushes the extra priority constant of 3.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDeviceWithPriority, "Write the damper cmd input", New LiteralParameter(78, 1)))
                    ' The speed, direction and initialize writes share one shape: a single index
                    ' push followed by a plain PopDevice whose literal parameter selects the
                    ' target value.
                    Case port Is internalActuatorBlock.SpeedInput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 6 to specify the index of the input in the device.", New ShortStackDataParameter(6)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the fast input", New LiteralParameter(81, 1)))
                    Case port Is internalActuatorBlock.DirectionInput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 6 to specify the index of the input in the device.", New ShortStackDataParameter(6)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the direction input", New LiteralParameter(82, 1)))
                    Case port Is internalActuatorBlock.InitializeInput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 6 to specify the index of the input in the device.", New ShortStackDataParameter(6)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Initialize the damper", New LiteralParameter(109, 1)))
                End Select
            Else
                ' Every read case uses the same pattern, a PushData of the index followed by a
                ' PushDevice whose literal parameter chooses the value read; only that literal
                ' differs between the five outputs.
                Select Case True
                    Case port Is internalActuatorBlock.DamperCmdOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 6 to specify the index of the input in the device.", New ShortStackDataParameter(6)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the damper command output", New LiteralParameter(78, 1)))
                    Case port Is internalActuatorBlock.DamperFeedbackOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 6 to specify the index of the input in the device.", New ShortStackDataParameter(6)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the damper feedback output", New LiteralParameter(90, 1)))
                    Case port Is internalActuatorBlock.OpeningOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 6 to specify the index of the input in the device.", New ShortStackDataParameter(6)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the get open output", New LiteralParameter(79, 1)))
                    Case port Is internalActuatorBlock.ClosingOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 6 to specify the index of the input in the device.", New ShortStackDataParameter(6)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the get close output", New LiteralParameter(80, 1)))
                    Case port Is internalActuatorBlock.PriorityOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 6 to specify the index of the input in the device.", New ShortStackDataParameter(6)))
                        ' The priority output reuses the closing output's instruction text but
                        ' reads with its own literal, so the generated listing text alone cannot
                        ' tell the two reads apart.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the get close output", New LiteralParameter(91, 1)))
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Generates the required instruction for the given block.
        ''' </summary>
        ''' <param name="compiler">The code compiler.</param>
        ''' <param name="node">The current node in the compilation output.</param>
        ''' <param name="generationMode">The generation mode.</param>
        ''' <param name="port">The port to generate.</param>
        Private Sub GenerateIsNull(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' Only read mode produces code; in write or any other mode this method appends
            ' nothing, and the node, block and port arguments are not consulted.
            If generationMode = InstructionGenerationMode.ReadValue Then
                ' A single IsNull instruction with no parameter or description text is appended
                ' per call.
                m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.IsNull))
            End If
        End Sub

        ''' <summary>
        ''' Generates the required instructions for the given Short Stack device info
        ''' block.
        ''' </summary>
        ''' <param name="compiler">The code compiler.</param>
        ''' <param name="node">The current node in the compilation output.</param>
        ''' <param name="generationMode">The generation mode.</param>
        ''' <param name="port">The port to generate.</param>
        Private Sub GenerateDeviceInfo(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            Dim block = node.Block
            ' The cast requires the node's block to be a ShortStackDeviceInfo; any other block
            ' type throws InvalidCastException here.
            Dim deviceInfoBlock As ShortStackDeviceInfo = CType(block, ShortStackDeviceInfo)

            ' Device info ports are read-only, so non-read modes emit nothing at all.
            If generationMode = InstructionGenerationMode.ReadValue Then

                Select Case True

                    Case port Is deviceInfoBlock.InternalVariablesQuantityOutput
                        ' The count is taken from the project's device platform while compiling
                        ' and embedded as a constant, not read from the device at run time; for
                        ' example, a platform limit of 32 yields a PushData of 32 with the text
                        ' "Push 32 to specify the maximum number of internal variables.".
                        Dim maxValue As Integer = deviceInfoBlock.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(InternalVariableResource))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & maxValue & " to specify the maximum number of internal variables.", New ShortStackDataParameter(maxValue)))

                    Case port Is deviceInfoBlock.BooleanValueQuantityOutput
                        ' Each quantity case follows the same pattern with a different resource
                        ' type passed to GetMaximumNumberOfResource, so adding a new quantity port
                        ' means adding one more case with its resource type.
                        Dim maxValue As Integer = deviceInfoBlock.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackBooleanValueResource))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & maxValue & " to specify the maximum number of boolean values.", New ShortStackDataParameter(maxValue)))

                    Case port Is deviceInfoBlock.EnumValueQuantityOutput
                        Dim maxValue As Integer = deviceInfoBlock.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackEnumValueResource))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & maxValue & " to specify the maximum number of enum values.", New ShortStackDataParameter(maxValue)))

                    Case port Is deviceInfoBlock.NumericValueQuantityOutput
                        Dim maxValue As Integer = deviceInfoBlock.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackNumericValueResource))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & maxValue & " to specify the maximum number of numeric values.", New ShortStackDataParameter(maxValue)))

                    ' The constant-quantity cases reuse the description text of the matching value
                    ' cases, so only the resource type distinguishes them in this code.
                    Case port Is deviceInfoBlock.BooleanConstantQuantityOutput
                        Dim maxValue As Integer = deviceInfoBlock.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackBooleanConstantResource))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & maxValue & " to specify the maximum number of boolean values.", New ShortStackDataParameter(maxValue)))

                    Case port Is deviceInfoBlock.EnumConstantQuantityOutput
                        Dim maxValue As Integer = deviceInfoBlock.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackEnumConstantResource))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & maxValue & " to specify the maximum number of enum values.", New ShortStackDataParameter(maxValue)))

                    Case port Is deviceInfoBlock.NumericConstantQuantityOutput
                        Dim maxValue As Integer = deviceInfoBlock.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackNumericConstantResource))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & maxValue & " to specify the maximum number of numeric values.", New ShortStackDataParameter(maxValue)))

                    Case port Is deviceInfoBlock.PidLoopQuantityOutput
                        Dim maxValue As Integer = deviceInfoBlock.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackPidResource))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & maxValue & " to specify the maximum number of PIDs.", New ShortStackDataParameter(maxValue)))

                    Case port Is deviceInfoBlock.OutputQuantityOutput
                        Dim maxValue As Integer = deviceInfoBlock.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackHardwareOutputResource))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & maxValue & " to specify the maximum number of outputs.", New ShortStackDataParameter(maxValue)))

                    Case port Is deviceInfoBlock.ScanTimeOutput
                        ' Scan time is the only device info value read at run time through a
                        ' dedicated GetScanTime instruction, with no preceding index push.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.GetScanTime, "Read code scan time", New LiteralParameter(2, 1)))

                    Case port Is deviceInfoBlock.InputQuantityOutput
                        Dim maxValue As Integer = deviceInfoBlock.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackHardwareInputResource))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & maxValue & " to specify the maximum number of inputs.", New ShortStackDataParameter(maxValue)))

                    Case port Is deviceInfoBlock.SubnetNodeIdOutput
                        ' A fresh scene manager is created on every generation of this port just
                        ' to look up its default register table.
                        Dim sceneManager As New SmartVueSceneManager
                        ' The register is located by a filter string matching its Name.Value, so
                        ' renaming that register in the scene manager's defaults changes which
                        ' register, if any, this finds.
                        Dim macAddressRegister As SmartVueRegister = sceneManager.DefaultRegisters.Find("Name.Value=""MAC Address""")

                        ' The register's ValueSelect is pushed as the index and also written into
                        ' the instruction text together with the register's name.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & macAddressRegister.ValueSelect & " to specify the SmartVue register index to read the " & macAddressRegister.Name.Value, New ShortStackDataParameter(macAddressRegister.ValueSelect)))
                        ' The PushDevice read consumes the register index pushed just before it;
                        ' both instructions must stay adjacent and in this order.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Subnet node ID output value.", New LiteralParameter(83, 1)))

                End Select
            End If
        End Sub

        ''' <summary>
        ''' Generates the required instructions for the given block.
        ''' </summary>
        ''' <param name="compiler">The code compiler.</param>
        ''' <param name="node">The current node in the compilation output.</param>
        ''' <param name="generationMode">The generation mode.</param>
        ''' <param name="port">The port to generate.</param>
        Private Sub GenerateLightSunblindInput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            Dim block = node.Block
            ' The cast requires a ShortStackLightSunblindModuleInput block; other block types
            ' throw InvalidCastException.
            Dim lightSunblindInput As ShortStackLightSunblindModuleInput = CType(block, ShortStackLightSunblindModuleInput)

            ' Both values keep the Integer default of zero when no resource is selected, and the
            ' instructions below are still generated with those values after the error is logged.
            Dim lightSunblindInputIndex As Integer
            Dim lightSunblindInputNumber As Integer

            ' The selected module input resource comes from the block's index property and is
            ' Nothing when the user has not picked one.
            Dim lightSunblindInputResource As ShortStackLightAndSunblindModuleInputResource = lightSunblindInput.IndexProperty.Resource

            ' Module and input numbers are one-based, so each is reduced by one and the module
            ' goes into the upper 16 bits and the input into the lower 16; for module 2, input 3
            ' this gives (1 << 16) Or 2 = 65538, and module 1, input 1 gives 0. Input numbers
            ' above 65536 would spill into the module bits.
            If lightSunblindInputResource IsNot Nothing Then
                ' The input is selected, compute the instruction parameters.
                lightSunblindInputIndex = (CInt(lightSunblindInputResource.ModuleNumber.Value - 1) << 16) Or CInt(lightSunblindInputResource.InputNumber.Value - 1)
                ' The resource's own Index is kept separately because the Number output reports it
                ' rather than the packed device index.
                lightSunblindInputNumber = lightSunblindInputResource.Index
            Else
                ' Only report the error once.
                If Not m_Compiler.GetCompilationState(Of Boolean)(lightSunblindInput) Then
                    m_Compiler.SetCompilationState(Of Boolean)(lightSunblindInput, True)
                    ' The error is Critical and is attached to the block and its document.
                    m_Compiler.Output.AddError(node.Block, Nothing, Nothing, node.Block.Document, "A valid light and sunblind input must be selected.", ErrorSeverity.Critical)
                End If
            End If

            ' Any mode other than write generates reads; this block has no writable ports, so
            ' write mode emits nothing.
            If generationMode <> InstructionGenerationMode.WriteValue Then
                Select Case True
                    Case port Is lightSunblindInput.OutputOutput
                        ' The packed module/input value is pushed first so the following device
                        ' read has its element index on the stack.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & lightSunblindInputIndex & " to specify the index of the element to read.", New ShortStackDataParameter(lightSunblindInputIndex)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the LightAndSunblind module input", New LiteralParameter(165, 1)))

                    Case port Is lightSunblindInput.NumberOutput
                        ' The Number output needs no device access: it pushes the resource index
                        ' plus one as a constant, so a resource at index 4 pushes 5, and an
                        ' unselected input pushes 1.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & (lightSunblindInputNumber + 1) & " to specify the index for the Number output.", New ShortStackDataParameter(lightSunblindInputNumber + 1)))

                    Case port Is lightSunblindInput.FaultOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & lightSunblindInputIndex & " to specify the index of the element to read.", New ShortStackDataParameter(lightSunblindInputIndex)))
                        ' The Fault and OutOfService outputs both read the same status flag word
                        ' and then isolate one bit from it.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the StatusFlags of the LightAndSunblind module input", New LiteralParameter(166, 1)))
                        ' Shifting right by 1 and masking with 1 extracts bit 1; for a flag word
                        ' of 10 (binary 1010) the shift gives 5 and the mask gives 1.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 1 & " to specify the number of bits to shift.", New ShortStackDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                        ' The mask is needed because the shift leaves the higher flag bits in
                        ' place; without it the output would carry the other flags as well.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))

                    Case port Is lightSunblindInput.OutOfServiceOutput
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & lightSunblindInputIndex & " to specify the index of the element to read.", New ShortStackDataParameter(lightSunblindInputIndex)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the StatusFlags of the LightAndSunblind module input", New LiteralParameter(166, 1)))
                        ' Here the shift is 3, so bit 3 is extracted; with the same flag word of
                        ' 10 the shift gives 1 and the mask gives 1.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 3 & " to specify the number of bits to shift.", New ShortStackDataParameter(3)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(1)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))

                    Case port Is lightSunblindInput.ReliabilityOutput
                        ' Reliability is returned as the raw value of the device read, with no
                        ' shifting or masking.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & lightSunblindInputIndex & " to specify the index of the element to read.", New ShortStackDataParameter(lightSunblindInputIndex)))
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Reliability of the LightAndSunblind module input", New LiteralParameter(168, 1)))
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Verifies that the given light output is properly configured, and triggers a
        ''' critical compilation error if the index is not valid.
        ''' </summary>
        ''' <param name="compiler">The code compiler.</param>
        ''' <param name="block">The block to verify.</param>
        Private Sub VerifyLightOutput(compiler As StackBasedCodeCompiler, block As Block)
            ' The cast requires a ShortStackLightOutput block; any other type throws
            ' InvalidCastException.
            Dim lightOutputBlock As ShortStackLightOutput = CType(block, ShortStackLightOutput)
            ' Only the presence of a selected resource is checked here; the resource's own
            ' contents are not examined.
            If lightOutputBlock.IndexProperty.Resource Is Nothing Then
                ' The block's Boolean compilation state ensures the missing-output error is
                ' reported at most once per block, however many times verification runs.
                If Not m_Compiler.GetCompilationState(Of Boolean)(lightOutputBlock) Then
                    m_Compiler.SetCompilationState(Of Boolean)(lightOutputBlock, True)
                    m_Compiler.Output.AddError(lightOutputBlock, Nothing, Nothing, lightOutputBlock.Document,
                                               "A valid light output must be selected.", ErrorSeverity.Critical)
                End If
            End If
            ' Connection verification runs whether or not the resource check failed, so connection
            ' errors are still reported for a block without a selected output.
            m_Compiler.VerifyBlockConnections(compiler, block)
        End Sub

        ''' <summary>
        ''' Verifies that the given Sunblind output is properly configured, and triggers a
        ''' critical compilation error if the index is not valid.
        ''' </summary>
        ''' <param name="compiler">The code compiler.</param>
        ''' <param name="block">The block to verify.</param>
        Private Sub VerifySunblindOutput(compiler As StackBasedCodeCompiler, block As Block)
            ' The cast requires a ShortStackSunblindOutput block; it mirrors the light output
            ' check, but with its own block type and error text.
            Dim lightSunblindOutputBlock As ShortStackSunblindOutput = CType(block, ShortStackSunblindOutput)
            If lightSunblindOutputBlock.IndexProperty.Resource Is Nothing Then
                ' The same once-per-block flag pattern as the light output is used, keyed on this
                ' block's compilation state.
                If Not m_Compiler.GetCompilationState(Of Boolean)(lightSunblindOutputBlock) Then
                    m_Compiler.SetCompilationState(Of Boolean)(lightSunblindOutputBlock, True)
                    m_Compiler.Output.AddError(lightSunblindOutputBlock, Nothing, Nothing, lightSunblindOutputBlock.Document,
                                               "A valid sunblind output must be selected.", ErrorSeverity.Critical)
                End If
            End If
            ' As with the light output, connections are always verified after the resource check,
            ' using the compiler argument passed in.
            m_Compiler.VerifyBlockConnections(compiler, block)
        End Sub

    End Class
End Namespace
