' Emits stack instructions for generic BACnet IP network value blocks and for the SmartVue module,
' register, register selector, condition and condition selector blocks of an IP program. Each
' method casts the node's block to its concrete type. It then branches on whether the instruction
' generation mode is WriteValue, and on which port of the block is being compiled. The usual
' pattern is a PushData that places an index on the stack, followed by a PushDevice (read) or
' PopDevice (write) against a literal parameter; all instructions and errors go to
' m_Compiler.Output. The register and condition methods look names up in the
' IPSmartVueSceneConfigurationResource obtained from the project's ResourceManager. When a lookup
' fails they report a critical error, substitute a default object and still emit code, so one
' compilation can report several problems.
Imports System.Drawing
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Constants.IP
Imports Braretix.Gpl.Model.Device
Imports Braretix.Gpl.Model.Resources
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.Hvac
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports RALNEZO.Network.Data.Bacnet
Imports RALNEZO.Shared
Imports RALNEZO.Network.Data

Namespace Compilation.IP
    Partial Public Class IPCompilation

        Inherits Braretix.Gpl.Model.Compilation.Common.CommonCompilation

#Region " Declarations "

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Generates the code for the generic network value.
        ''' </summary>
        ''' <param name="compiler">The compiler.</param>
        ''' <param name="node">The node to generate into the compiler.</param>
        ''' <param name="generationMode">The generation mode.</param>
        ''' <param name="port">The port on which the instruction must be generated.</param>
        Protected Overridable Sub GenerateGenericNetworkValue(ByVal compiler As StackBased.StackBasedCodeCompiler, _
                                   ByVal node As Braretix.Gpl.Model.Compilation.StackBased.CompilationNode, _
                                   ByVal generationMode As Braretix.Gpl.Model.Compilation.StackBased.InstructionGenerationMode, _
                                   ByVal port As Braretix.Gpl.Model.Shapes.Blocks.IPort)

            ' DirectCast throws if the node's block is not a GenericBacnetIPNetworkValue, so
            ' callers must route only that block type here.
            Dim block As Gpl.Model.Shapes.Blocks.IP.GenericBacnetIPNetworkValue = DirectCast(node.Block, Gpl.Model.Shapes.Blocks.IP.GenericBacnetIPNetworkValue)
            ' Any mode other than WriteValue falls through to the read branch below. Each branch
            ' uses Select Case True, so a port that matches no Case emits no instruction at all.
            If generationMode = StackBased.InstructionGenerationMode.WriteValue Then
                Select Case True
                    ' Writes use PopDeviceWithPriority with literal 45, the same literal the
                    ' OutputOutput read uses below. Only the trigger input uses plain PopDevice.
                    Case port Is block.InputInput
                        m_Compiler.Output.AddCodeInstruction( _
                                    New IPInstruction( _
                                    IPInstructionCode.PopDeviceWithPriority, _
                                    "Writes the network value", _
                                    New LiteralParameter(45, 2)))
                    ' The trigger input takes the value left on the stack by the upstream
                    ' connection and pops it to device literal 93 without a priority.
                    Case port Is block.TriggerInput
                        m_Compiler.Output.AddCodeInstruction( _
                                    New IPInstruction( _
                                    IPInstructionCode.PopDevice, _
                                    "Writes the network value trigger", _
                                    New LiteralParameter(93, 2)))
                    ' Trend-log triggering is delegated to the shared helper. The offset comes
                    ' from the trend-log resource for the BacnetIPNetworkValueResource type, so
                    ' this block and other resource types can share the helper with different
                    ' offsets.
                    Case port Is block.TriggerTrendLogInput
                        GenrateGenericTriggerTrendLogInstructions(node, port, BacnetIPTrendLogResource.GetResourceTrendLogOffset(GetType(BacnetIPNetworkValueResource)))

                End Select
            Else
                ' The read branch emits a single PushDevice per port and pushes no index first,
                ' unlike the SmartVue methods further down.
                Select Case True
                    ' OutputOutput reads literal 45, the literal that InputInput writes in the
                    ' branch above.
                    Case port Is block.OutputOutput
                        m_Compiler.Output.AddCodeInstruction( _
                                    New IPInstruction( _
                                    IPInstructionCode.PushDevice, _
                                    "Read the network value", _
                                    New LiteralParameter(45, 2)))
                    ' Status is read from its own literal, 92, next to the trigger literal 93.
                    Case port Is block.StatusOutput
                        m_Compiler.Output.AddCodeInstruction( _
                                    New IPInstruction( _
                                    IPInstructionCode.PushDevice, _
                                    "Read the network value status", _
                                    New LiteralParameter(92, 2)))
                    ' The update flag reads literal 94.
                    Case port Is block.UpdateOutput
                        m_Compiler.Output.AddCodeInstruction( _
                                    New IPInstruction( _
                                    IPInstructionCode.PushDevice, _
                                    "Read the network value update flag", _
                                    New LiteralParameter(94, 2)))
                End Select


            End If
        End Sub

        ''' <summary>
        ''' Generates the code for a smartVue module
        ''' </summary>
        ''' <param name="compiler">The compiler.</param>
        ''' <param name="node">The node to generate.</param>
        ''' <param name="generationMode">The generation mode.</param>
        ''' <param name="port">The port on which the  method is called.</param>
        Protected Overridable Sub GenerateSmartVueModule(ByVal compiler As StackBased.StackBasedCodeCompiler, _
                                   ByVal node As Braretix.Gpl.Model.Compilation.StackBased.CompilationNode, _
                                   ByVal generationMode As Braretix.Gpl.Model.Compilation.StackBased.InstructionGenerationMode, _
                                   ByVal port As Braretix.Gpl.Model.Shapes.Blocks.IPort)

            ' DirectCast throws unless the block is an IPSmartVueModule; block.Index is used below
            ' as a zero-based module position.
            Dim block As Gpl.Model.Shapes.Blocks.IP.IPSmartVueModule = DirectCast(node.Block, Gpl.Model.Shapes.Blocks.IP.IPSmartVueModule)

            ' Each module gets a block of ten indices starting at 5000. Index 0 gives 5010, index
            ' 1 gives 5020, index 2 gives 5030. Space temperature ports leave this base value
            ' unchanged.
            Dim registerIndex As Integer = 5000 + (block.Index + 1) * 10

            'set the register number depending of the block function
            If port Is block.HumidityOutput OrElse port Is block.HumidityReliabilityOutput OrElse _
                port Is block.HumidityOutOfServiceOutput OrElse port Is block.HumidityFaultOutput OrElse _
                port Is block.HumidityAlarmSetpoint OrElse port Is block.HumidityInAlarm Then
                ' Humidity ports use base + 1. For module index 0 that is 5011.
                registerIndex += 1
            End If

            ' This is a separate If rather than an ElseIf; each group is tested against the same
            ' unchanged port.
            If port Is block.CO2Output OrElse port Is block.CO2ReliabilityOutput OrElse _
                port Is block.CO2OutOfServiceOutput OrElse port Is block.CO2FaultOutput OrElse _
                port Is block.CO2AlarmSetpoint OrElse port Is block.CO2InAlarm Then
                ' CO2 ports use base + 2. For module index 1 that is 5020 + 2 = 5022.
                registerIndex += 2
            End If

            ' The occupancy group lists OccupancyAlarmValue where the other groups list an
            ' AlarmSetpoint port. That port still receives the +3 offset.
            If port Is block.OccupancyOutput OrElse port Is block.OccupancyReliabilityOutput OrElse _
                port Is block.OccupancyOutOfServiceOutput OrElse port Is block.OccupancyFaultOutput OrElse _
                port Is block.OccupancyAlarmValue OrElse port Is block.OccupancyInAlarm Then
                ' Occupancy ports use base + 3. For module index 0 that is 5013.
                registerIndex += 3
            End If

            'push the number of registery to access
            If generationMode = StackBased.InstructionGenerationMode.WriteValue Then
                ' In write mode only the four alarm setpoint/value ports and the elevation input
                ' produce instructions. Any other port emits nothing.
                Select Case True
                    ' All four sensor alarm inputs share one device literal and are told apart
                    ' only by the register index computed above.
                    Case port Is block.SpaceTempAlarmSetpoint, port Is block.HumidityAlarmSetpoint, port Is block.CO2AlarmSetpoint, port Is block.OccupancyAlarmValue
                        ' The index must be pushed before PopDevice, so that the pop finds both
                        ' the index and the value to write on the stack.
                        m_Compiler.Output.AddCodeInstruction( _
                                    New IPInstruction( _
                                    IPInstructionCode.PushData, _
                                    "Push " & registerIndex & " to specify the index of the element to read.", _
                                    New IPDataParameter(registerIndex)))

                        ' Pops the value to write through literal 115, using the index just
                        ' pushed. For module 0 and CO2 the index is 5012.
                        m_Compiler.Output.AddCodeInstruction( _
                                    New IPInstruction( _
                                    IPInstructionCode.PopDevice, _
                                    "Write the SmartVue AlarmSetpoint Input", _
                                    New LiteralParameter(115, 2)))

                    ' The elevation input does not use registerIndex; it builds its own packed
                    ' value.
                    Case port Is block.ElevationInput
                        ' The module index goes in the upper 16 bits and 6 in the lower bits.
                        ' Module 0 gives 6; module 1 gives 65536 Or 6 = 65542.
                        Dim val As Integer = (block.Index << 16) Or 6

                        m_Compiler.Output.AddCodeInstruction( _
                            New IPInstruction( _
                            IPInstructionCode.PushData, _
                            "Push " & val & " for the index of the module and the register.", _
                            New IPDataParameter(val)))

                        ' Literal 83 is also the literal that GenerateSmartVueRegister uses to
                        ' write registers with the same (index << 16) Or register packing.
                        m_Compiler.Output.AddCodeInstruction( _
                            New IPInstruction( _
                            IPInstructionCode.PopDevice, _
                            "Write the " & port.Name & " input value.", _
                            New LiteralParameter(83, 2)))
                End Select
            Else
                ' In read mode every sensor port first pushes registerIndex. The status ports then
                ' decode one bit of a flags word.
                Select Case True
                    ' For the main value ports the index is pushed first, then read through
                    ' literal 17. Module 0 space temperature reads index 5010, and humidity reads
                    ' 5011.
                    Case port Is block.SpaceTempOutput, port Is block.HumidityOutput, port Is block.CO2Output, port Is block.OccupancyOutput
                        m_Compiler.Output.AddCodeInstruction( _
                                    New IPInstruction( _
                                    IPInstructionCode.PushData, _
                                    "Push " & registerIndex & " for the index of the module and the input.", _
                                    New IPDataParameter(registerIndex)))

                        ' PushDevice consumes the pushed index and leaves the sensor value on the
                        ' stack as the port's output.
                        m_Compiler.Output.AddCodeInstruction( _
                                    New IPInstruction( _
                                    IPInstructionCode.PushDevice, _
                                    "Read the " & port.Name & " value.", _
                                    New LiteralParameter(17, 2)))

                    ' Reliability uses the same per-sensor index as the value, but reads literal
                    ' 20 instead of 17.
                    Case port Is block.SpaceTempReliabilityOutput, port Is block.HumidityReliabilityOutput, port Is block.CO2ReliabilityOutput, port Is block.OccupancyReliabilityOutput
                        m_Compiler.Output.AddCodeInstruction( _
                             New IPInstruction( _
                             IPInstructionCode.PushData, _
                             "Push " & registerIndex & " to specify the index of the element to read.", _
                             New IPDataParameter(registerIndex)))

                        ' The reliability value is left on the stack as read, without any bit
                        ' masking.
                        m_Compiler.Output.AddCodeInstruction( _
                            New IPInstruction( _
                            IPInstructionCode.PushDevice, _
                            "Read the Reliability of the Sensor Input", _
                            New LiteralParameter(20, 2)))

                    ' Out-of-service, fault and in-alarm all read the same flags word through
                    ' literal 18. They differ only in the shift count used before masking with 1.
                    Case port Is block.SpaceTempOutOfServiceOutput, port Is block.HumidityOutOfServiceOutput, port Is block.CO2OutOfServiceOutput, port Is block.OccupancyOutOfServiceOutput
                        m_Compiler.Output.AddCodeInstruction( _
                             New IPInstruction( _
                             IPInstructionCode.PushData, _
                             "Push " & registerIndex & " to specify the index of the element to read.", _
                             New IPDataParameter(registerIndex)))

                        ' After this read the flags word is on top of the stack and becomes the
                        ' operand that the following shift acts on.
                        m_Compiler.Output.AddCodeInstruction( _
                            New IPInstruction( _
                            IPInstructionCode.PushDevice, _
                            "Read the StatusFlags of the Sensor Input", _
                            New LiteralParameter(18, 2)))

                        ' A shift of 3 followed by AND 1 isolates bit 3. For flags 10 (binary
                        ' 1010) this gives 10 >> 3 = 1, and 1 And 1 = 1.
                        Dim shiftVal As Integer = 3
                        m_Compiler.Output.AddCodeInstruction( _
                            New IPInstruction( _
                            IPInstructionCode.PushData, _
                             "Push " & shiftVal & " to specify the number of bits to shift.", _
                            New IPDataParameter(shiftVal)))

                        ' BitShiftRight takes no inline parameters; it combines the flags and the
                        ' shift count already on the stack.
                        m_Compiler.Output.AddCodeInstruction( _
                            New IPInstruction( _
                            IPInstructionCode.BitShiftRight, _
                             "Shift the flags to read the OutOfService", _
                            New InstructionParameter() {}))

                        ' Masking with 1 reduces the shifted word to 0 or 1, so the port outputs a
                        ' single boolean-like bit.
                        m_Compiler.Output.AddCodeInstruction( _
                           New IPInstruction( _
                           IPInstructionCode.PushData, _
                           "Push 1 to mask the bit.", _
                           New IPDataParameter(1)))

                        ' After the AND, one value remains on the stack for this port: the
                        ' extracted flag bit.
                        m_Compiler.Output.AddCodeInstruction( _
                            New IPInstruction( _
                            IPInstructionCode.BitwiseAnd, _
                             "Mask the bit.", _
                            New InstructionParameter() {}))

                    ' The fault sequence mirrors the out-of-service one, with a different shift
                    ' count.
                    Case port Is block.SpaceTempFaultOutput, port Is block.HumidityFaultOutput, port Is block.CO2FaultOutput, port Is block.OccupancyFaultOutput
                        m_Compiler.Output.AddCodeInstruction( _
                            New IPInstruction( _
                            IPInstructionCode.PushData, _
                            "Push " & registerIndex & " to specify the index of the element to read.", _
                            New IPDataParameter(registerIndex)))

                        m_Compiler.Output.AddCodeInstruction( _
                             New IPInstruction( _
                             IPInstructionCode.PushDevice, _
                             "Read the StatusFlags of the Sensor Input", _
                             New LiteralParameter(18, 2)))

                        ' A shift of 1 isolates bit 1. For flags 10 (binary 1010) this gives 10 >>
                        ' 1 = 5, and 5 And 1 = 1.
                        Dim shiftVal As Integer = 1
                        m_Compiler.Output.AddCodeInstruction( _
                             New IPInstruction( _
                             IPInstructionCode.PushData, _
                              "Push " & shiftVal & " to specify the number of bits to shift.", _
                             New IPDataParameter(shiftVal)))

                        m_Compiler.Output.AddCodeInstruction( _
                            New IPInstruction( _
                            IPInstructionCode.BitShiftRight, _
                             "Shift the flags to read the Fault", _
                            New InstructionParameter() {}))

                        m_Compiler.Output.AddCodeInstruction( _
                          New IPInstruction( _
                          IPInstructionCode.PushData, _
                          "Push 1 to mask the bit.", _
                          New IPDataParameter(1)))

                        m_Compiler.Output.AddCodeInstruction( _
                             New IPInstruction( _
                             IPInstructionCode.BitwiseAnd, _
                             "Mask the bit.", _
                             New InstructionParameter() {}))
                    ' The in-alarm sequence reads the same flags word and keeps the lowest bit.
                    Case port Is block.SpaceTempInAlarm, port Is block.HumidityInAlarm, port Is block.CO2InAlarm, port Is block.OccupancyInAlarm
                        m_Compiler.Output.AddCodeInstruction( _
                             New IPInstruction( _
                             IPInstructionCode.PushData, _
                             "Push " & registerIndex & " to specify the index of the element to read.", _
                             New IPDataParameter(registerIndex)))

                        m_Compiler.Output.AddCodeInstruction( _
                            New IPInstruction( _
                            IPInstructionCode.PushDevice, _
                            "Read the StatusFlags of the Sensor Input", _
                            New LiteralParameter(18, 2)))

                        ' A shift of 0 leaves the word unchanged, so the AND takes bit 0. For
                        ' flags 10 this gives 10 And 1 = 0.
                        Dim shiftVal As Integer = 0
                        m_Compiler.Output.AddCodeInstruction( _
                             New IPInstruction( _
                             IPInstructionCode.PushData, _
                              "Push " & shiftVal & " to specify the number of bits to shift.", _
                             New IPDataParameter(shiftVal)))

                        m_Compiler.Output.AddCodeInstruction( _
                            New IPInstruction( _
                            IPInstructionCode.BitShiftRight, _
                             "Shift the flags to read the InAlarm", _
                            New InstructionParameter() {}))

                        m_Compiler.Output.AddCodeInstruction( _
                          New IPInstruction( _
                          IPInstructionCode.PushData, _
                          "Push 1 to mask the bit.", _
                          New IPDataParameter(1)))

                        m_Compiler.Output.AddCodeInstruction( _
                             New IPInstruction( _
                             IPInstructionCode.BitwiseAnd, _
                             "Mask the bit.", _
                             New InstructionParameter() {}))
                    ' NumberOutput only pushes the one-based module number as a constant and reads
                    ' no device: module index 0 outputs 1, index 3 outputs 4.
                    Case port Is block.NumberOutput
                        m_Compiler.Output.AddCodeInstruction( _
                                    New IPInstruction( _
                                    IPInstructionCode.PushData, _
                                    "Push " & block.Index + 1 & " to specify the index for the Number output.", _
                                    New IPDataParameter(block.Index + 1)))

                End Select

            End If

        End Sub


        ''' <summary>
        ''' Generates the code for a smartVue register.
        ''' </summary>
        ''' <param name="compiler">The compiler.</param>
        ''' <param name="node">The node to generate.</param>
        ''' <param name="generationMode">The generation mode.</param>
        ''' <param name="port">The port on which the  method is called.</param>
        Protected Overridable Sub GenerateSmartVueRegister(ByVal compiler As StackBased.StackBasedCodeCompiler, _
                    ByVal node As Braretix.Gpl.Model.Compilation.StackBased.CompilationNode, _
                                    ByVal generationMode As Braretix.Gpl.Model.Compilation.StackBased.InstructionGenerationMode, _
                                    ByVal port As Braretix.Gpl.Model.Shapes.Blocks.IPort)

            ' DirectCast throws unless the block is an IPSmartVueRegister. block.Index becomes the
            ' upper half of the packed value below.
            Dim block As Gpl.Model.Shapes.Blocks.IP.IPSmartVueRegister = DirectCast(node.Block, Gpl.Model.Shapes.Blocks.IP.IPSmartVueRegister)

            'get the smartvue scene resource with the registers.
            Dim sceneResource As IPSmartVueSceneConfigurationResource = CType(block.Project.ResourceManager.CreateNextResource(GetType(IPSmartVueSceneConfigurationResource), Nothing), IPSmartVueSceneConfigurationResource)

            ' Stays Nothing if the register name is empty, so the empty case reaches the same
            ' error path as a name that is not found.
            Dim register As SmartVueRegister = Nothing

            'find the register
            If Not String.IsNullOrEmpty(block.Register) Then
                ' The lookup is by name in the scene manager of the scene configuration resource
                ' returned just above.
                register = sceneResource.SceneManager.GetRegister(block.Register)
            End If
            ' This covers both an empty name and a name the scene manager does not know.
            If register Is Nothing Then
                ' The error is Critical, but the method continues and emits instructions, so later
                ' blocks are still compiled and reported.
                m_Compiler.Output.AddError(node.Block, Nothing, Nothing, node.Block.Document, "The register '" & block.Register & "' cannot be found.", ErrorSeverity.Critical)
                ' The fallback register only supplies an index so that code generation can finish;
                ' the critical error already recorded marks the result as failed.
                register = New SmartVueValueRegister()
            End If

            ' Packs the module index into the upper 16 bits and the register's index into the
            ' lower bits. Module 2 with register index 5 gives 131072 Or 5 = 131077. The two parts
            ' stay apart only while the register index is below 65536.
            Dim val As Integer = (block.Index << 16) Or register.GetIndex(True)

            ' In write mode the instructions do not depend on the port; every write targets the
            ' register as a whole.
            If generationMode = StackBased.InstructionGenerationMode.WriteValue Then

                'if the register is read only then an error occured
                If register.IsDefaultRegister Then
                    ' The read-only error is attached to InputInput. Code for the write is still
                    ' emitted after this error.
                    m_Compiler.Output.AddError(node.Block, Nothing, block.InputInput, node.Block.Document, "The register '" & block.Register & "' is read only.", ErrorSeverity.Critical)
                End If

                ' The packed value must be on the stack before PopDevice, which takes the index
                ' and the value to write from it.
                m_Compiler.Output.AddCodeInstruction( _
                        New IPInstruction( _
                        IPInstructionCode.PushData, _
                        "Push " & val & " for the index of the module and the register.", _
                        New IPDataParameter(val)))

                ' Literal 83 matches the literal used by the module's elevation input, which uses
                ' the same packed index layout.
                m_Compiler.Output.AddCodeInstruction( _
                        New IPInstruction( _
                        IPInstructionCode.PopDevice, _
                        "Write the " & block.Name & " input value.", _
                        New LiteralParameter(83, 2)))
            Else

                ' In read mode the packed index is pushed before the port is examined, so it is
                ' emitted for every port, including ones that match no Case below.
                m_Compiler.Output.AddCodeInstruction( _
                        New IPInstruction( _
                        IPInstructionCode.PushData, _
                      "Push " & val & " for the index of the module and the register.", _
                        New IPDataParameter(val)))

                ' Both outputs consume the same pushed index and differ only in the device literal
                ' read.
                Select Case True
                    Case port Is block.OutOutput
                        m_Compiler.Output.AddCodeInstruction( _
                            New IPInstruction( _
                            IPInstructionCode.PushDevice, _
                            "Read the " & block.Name & " output value.", _
                            New LiteralParameter(83, 2)))

                    ' The update output reads literal 108 with the same packed index used by the
                    ' value read.
                    Case port Is block.UpdateOutput
                        m_Compiler.Output.AddCodeInstruction( _
                               New IPInstruction( _
                               IPInstructionCode.PushDevice, _
                               "Read the " & block.Name & " update value.", _
                               New LiteralParameter(108, 2)))
                End Select


            End If

        End Sub

        ''' <summary>
        ''' Generates the code for a smartVue register selector.
        ''' </summary>
        ''' <param name="compiler">The compiler.</param>
        ''' <param name="node">The node to generate.</param>
        ''' <param name="generationMode">The generation mode.</param>
        ''' <param name="port">The port on which the  method is called.</param>
        Protected Overridable Sub GenerateSmartVueRegisterSelector(ByVal compiler As StackBased.StackBasedCodeCompiler, _
                                     ByVal node As Braretix.Gpl.Model.Compilation.StackBased.CompilationNode, _
                                    ByVal generationMode As Braretix.Gpl.Model.Compilation.StackBased.InstructionGenerationMode, _
                                    ByVal port As Braretix.Gpl.Model.Shapes.Blocks.IPort)

            ' DirectCast throws unless the block is an IPSmartVueRegisterSelector. Unlike the
            ' register block, block.Index is not used here.
            Dim block As Gpl.Model.Shapes.Blocks.IP.IPSmartVueRegisterSelector = DirectCast(node.Block, Gpl.Model.Shapes.Blocks.IP.IPSmartVueRegisterSelector)

            'get the smartvue scene resource with the registers.
            Dim sceneResource As IPSmartVueSceneConfigurationResource = CType(block.Project.ResourceManager.CreateNextResource(GetType(IPSmartVueSceneConfigurationResource), Nothing), IPSmartVueSceneConfigurationResource)

            Dim register As SmartVueRegister = Nothing

            'find the register
            If Not String.IsNullOrEmpty(block.Register) Then
                ' The lookup mirrors GenerateSmartVueRegister: it is skipped for an empty name,
                ' which then reports as not found.
                register = sceneResource.SceneManager.GetRegister(block.Register)
            End If
            ' A missing register adds a critical error but still lets the selector emit an index
            ' from the fallback register.
            If register Is Nothing Then
                m_Compiler.Output.AddError(node.Block, Nothing, Nothing, node.Block.Document, "The register '" & block.Register & "' cannot be found.", ErrorSeverity.Critical)
                ' The fallback register's GetIndex result is what gets pushed when the name is
                ' unknown.
                register = New SmartVueValueRegister()
            End If
            'push the index (the index returned by the get register is zero based)
            If generationMode = StackBased.InstructionGenerationMode.ReadValue Then

                ' Converts to one-based numbering: register index 0 pushes 1, index 4 pushes 5.
                ' Only read mode emits anything; write mode produces no instructions.
                Dim index As Integer = register.GetIndex(True) + 1
                m_Compiler.Output.AddCodeInstruction( _
                        New IPInstruction( _
                        IPInstructionCode.PushData, _
                        "Push " & index & " for the index of the SmartVue Register.", _
                        New IPDataParameter(index)))
            End If

        End Sub

        ''' <summary>
        ''' Generates the code for a smartVue condition.
        ''' </summary>
        ''' <param name="compiler">The compiler.</param>
        ''' <param name="node">The node to generate.</param>
        ''' <param name="generationMode">The generation mode.</param>
        ''' <param name="port">The port on which the  method is called.</param>
        Protected Overridable Sub GenerateSmartVueCondition(ByVal compiler As StackBased.StackBasedCodeCompiler, _
                          ByVal node As Braretix.Gpl.Model.Compilation.StackBased.CompilationNode, _
                                    ByVal generationMode As Braretix.Gpl.Model.Compilation.StackBased.InstructionGenerationMode, _
                                    ByVal port As Braretix.Gpl.Model.Shapes.Blocks.IPort)

            ' DirectCast throws unless the block is an IPSmartVueCondition. block.Index supplies
            ' the upper half of the packed value.
            Dim block As Gpl.Model.Shapes.Blocks.IP.IPSmartVueCondition = DirectCast(node.Block, Gpl.Model.Shapes.Blocks.IP.IPSmartVueCondition)

            'get the smartvue scene resource with the registers.
            Dim sceneResource As IPSmartVueSceneConfigurationResource = CType(block.Project.ResourceManager.CreateNextResource(GetType(IPSmartVueSceneConfigurationResource), Nothing), IPSmartVueSceneConfigurationResource)

            'find the condition
            Dim condition As SmartVueCondition = sceneResource.SceneManager.GetCondition(block.Condition)

            ' Unlike the register lookup, GetCondition is called even when the name is empty. A
            ' Nothing result raises the error, and this error is attached to the port being
            ' compiled.
            If condition Is Nothing Then
                m_Compiler.Output.AddError(node.Block, Nothing, port, node.Block.Document, "The condition '" & block.Condition & "' cannot be found.", ErrorSeverity.Critical)
                ' The fallback condition supplies its Index so that emission can continue after
                ' the critical error is recorded.
                condition = New SmartVueCondition()
            End If

            ' Uses the same packing as the register block: module index 1 with condition index 3
            ' gives 65536 Or 3 = 65539. The layout needs the condition index to be below 65536.
            Dim val As Integer = (block.Index << 16) Or condition.Index

            ' Write and read use the same literal, 84, and differ only in PopDevice versus
            ' PushDevice. The port is not inspected in either mode.
            If generationMode = StackBased.InstructionGenerationMode.WriteValue Then
                m_Compiler.Output.AddCodeInstruction( _
                        New IPInstruction( _
                        IPInstructionCode.PushData, _
                        "Push " & val & " for the index of the module and the condition.", _
                        New IPDataParameter(val)))

                m_Compiler.Output.AddCodeInstruction( _
                        New IPInstruction( _
                        IPInstructionCode.PopDevice, _
                        "Write the " & block.Name & " input value.", _
                        New LiteralParameter(84, 2)))
            Else

                ' In read mode the packed index is pushed first, so that PushDevice can replace it
                ' with the condition's value.
                m_Compiler.Output.AddCodeInstruction( _
                        New IPInstruction( _
                        IPInstructionCode.PushData, _
                      "Push " & val & " for the index of the module and the condition.", _
                        New IPDataParameter(val)))

                m_Compiler.Output.AddCodeInstruction( _
                        New IPInstruction( _
                        IPInstructionCode.PushDevice, _
                        "Read the " & block.Name & " output value.", _
                        New LiteralParameter(84, 2)))
            End If
        End Sub


        ''' <summary>
        ''' Generates the code for a smartVue condition selector.
        ''' </summary>
        ''' <param name="compiler">The compiler.</param>
        ''' <param name="node">The node to generate.</param>
        ''' <param name="generationMode">The generation mode.</param>
        ''' <param name="port">The port on which the  method is called.</param>
        Protected Overridable Sub GenerateSmartVueConditionSelector(ByVal compiler As StackBased.StackBasedCodeCompiler, _
                                    ByVal node As Braretix.Gpl.Model.Compilation.StackBased.CompilationNode, _
                                   ByVal generationMode As Braretix.Gpl.Model.Compilation.StackBased.InstructionGenerationMode, _
                                   ByVal port As Braretix.Gpl.Model.Shapes.Blocks.IPort)

            ' DirectCast throws unless the block is an IPSmartVueConditionSelector; only the
            ' condition's index is used, not the block's own index.
            Dim block As Gpl.Model.Shapes.Blocks.IP.IPSmartVueConditionSelector = DirectCast(node.Block, Gpl.Model.Shapes.Blocks.IP.IPSmartVueConditionSelector)

            'get the smartvue scene resource with the registers.
            Dim sceneResource As IPSmartVueSceneConfigurationResource = CType(block.Project.ResourceManager.CreateNextResource(GetType(IPSmartVueSceneConfigurationResource), Nothing), IPSmartVueSceneConfigurationResource)

            'find the condition
            Dim condition As SmartVueCondition = sceneResource.SceneManager.GetCondition(block.Condition)

            ' The lookup failure is reported on the compiled port, as in
            ' GenerateSmartVueCondition, and generation continues with a fallback.
            If condition Is Nothing Then
                m_Compiler.Output.AddError(node.Block, Nothing, port, node.Block.Document, "The condition '" & block.Condition & "' cannot be found.", ErrorSeverity.Critical)
                ' The fallback condition's Index is what gets pushed when the name is unknown.
                condition = New SmartVueCondition()
            End If

            'compute the index to read or write.
            If generationMode = StackBased.InstructionGenerationMode.ReadValue Then

                ' Pushes the one-based condition number: condition index 0 pushes 1, index 7
                ' pushes 8. Only read mode emits this instruction; write mode emits nothing.
                Dim index As Integer = condition.Index + 1
                m_Compiler.Output.AddCodeInstruction( _
                        New IPInstruction( _
                        IPInstructionCode.PushData, _
                        "Push " & index & " for the index of the SmartVue condition.", _
                        New IPDataParameter(index)))

            End If
        End Sub
#End Region
    End Class
End Namespace
