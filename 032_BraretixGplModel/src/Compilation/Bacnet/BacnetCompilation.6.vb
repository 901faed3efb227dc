' Emits stack-based BACnet instructions for a floating output, several SmartVue blocks and a
' differential pressure block, and checks one block's priority wiring, within the partial
' BacnetCompilation class. Each Generate method gets a compilation node, the port being compiled
' and a generation mode, and appends instructions to m_Compiler.Output rather than to the compiler
' argument. WriteValue produces write sequences and other modes produce read sequences. SmartVue
' generators pack an address into one integer, with the block Index shifted left 16 bits and a
' small element number added by Or, push it with PushData, and then read or write a device leaf
' named by SmartVueLeafIndex. When a named register or condition is not found, a Critical error is
' added and a newly created object is used instead, so generation carries on.
Imports RALNEZO.Gpl.Model.ShapeWrapper.Bacnet
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.CoreBlocks
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports RALNEZO.Shared.v1.Constants
Imports Braretix.Gpl.Model.DescriptionAttributes

Namespace Compilation.Bacnet
    Partial Public Class BacnetCompilation

        ''' <summary>
        ''' Generates instructions for one port of a GenericBacnetFloatingOutput. The literal on
        ''' each device instruction selects the element: the position is written and read through
        ''' 73, the open state through 74 and the close state through 75. Unlike the SmartVue
        ''' methods below, no index is pushed before the device instruction. Ports not matched in
        ''' the current mode emit nothing.
        ''' </summary>
        Private Sub GenerateGenericFloatingOutput(ByVal compiler As StackBased.StackBasedCodeCompiler, ByVal node As StackBased.CompilationNode, ByVal generationMode As StackBased.InstructionGenerationMode, ByVal port As IPort)

            Dim block As GenericBacnetFloatingOutput = node.Block

            If generationMode = StackBased.InstructionGenerationMode.WriteValue Then

                ' Compiling the priority port while the position input is unconnected reports a
                ' Critical error on the position input. When the position input is connected, the
                ' priority port itself emits nothing here, and the write is emitted when the
                ' position port is compiled.
                If port Is block.PriorityInput AndAlso Not block.IsPositionInputConnected() Then
                    m_Compiler.Output.AddError(node.Block, Nothing, block.PositionInput, node.Block.Document, "Input position port must also be connected when priority port is connected", ErrorSeverity.Critical)
                ElseIf port Is block.PositionInput Then
                    ' PopDeviceWithPriority is used here, while the other write paths in this file
                    ' use plain PopDevice.
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDeviceWithPriority, "Write the Position value.", New InstructionParameter() {New LiteralParameter(73, 1)}))
                End If
            Else

                ' On the read side, the position output reads the same element (73) that the
                ' position input writes.
                If port Is block.PositionOutput Then
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Position value.", New StackBased.InstructionParameter() {New LiteralParameter(73, 1)}))
                ElseIf port Is block.CloseStateOutput Then
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Close state.", New StackBased.InstructionParameter() {New LiteralParameter(75, 1)}))
                ElseIf port Is block.OpenStateOutput Then
                    m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Open state.", New StackBased.InstructionParameter() {New LiteralParameter(74, 1)}))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Requires that a connected priority input on a GenericMemoryElementBlock has at least one
        ''' priority-using input also physically connected. It then runs the common
        ''' VerifyBlockConnections checks with the compiler argument, whether or not the priority
        ''' error was raised.
        ''' </summary>
        Private Sub VerifyGenericMemoryElementConnections(compiler As StackBased.StackBasedCodeCompiler, block As Shapes.Blocks.Block)
            Dim genericMemoryElement As GenericMemoryElementBlock = block
            ' Nothing is checked here when the priority input has no physical connection.
            If genericMemoryElement.PriorityInput.IsConnectedPhysically() Then
                ' Starts False. The loop sets it at the first input that both uses priority and is
                ' physically connected, then exits. If no input uses priority, the flag stays
                ' False and the error is raised. For example, with inputs A and B where only B
                ' uses priority, connecting A alone still raises the error.
                Dim isOneInputConnected As Boolean
                For Each port As ExportedInputPort In genericMemoryElement.InputPorts
                    If genericMemoryElement.IsInputUsingPriority(port) AndAlso port.IsConnectedPhysically() Then
                        isOneInputConnected = True
                        Exit For
                    End If
                Next
                If Not isOneInputConnected Then
                    m_Compiler.Output.AddError(block, Nothing, genericMemoryElement.PriorityInput, block.Document, "At least one input port must also be connected when priority port is connected", ErrorSeverity.Critical)
                End If
            End If

            ' Runs last and unconditionally, so the priority check never skips the generic
            ' connection checks.
            m_Compiler.VerifyBlockConnections(compiler, block)
        End Sub

        ''' <summary>
        ''' Generates instructions for one port of a BacnetSmartVueModule. The address is Index
        ''' shifted left 16 bits, combined by Or with a sensor code: 1 for the humidity ports, 2 for
        ''' CO2 and 3 for occupancy. The space temperature ports match none of the branches below
        ''' and keep 0.
        ''' </summary>
        Private Sub GenerateSmartVueModule(compiler As StackBased.StackBasedCodeCompiler, node As CompilationNode, generationMode As StackBased.InstructionGenerationMode, port As IPort)
            Dim block As BacnetSmartVueModule = node.Block
            ' Example: Index 2 gives 2 << 16 = 131072. A humidity port then makes it 131072 Or 1 =
            ' 131073, and a space temperature port keeps 131072.
            Dim moduleOffset As Integer = block.Index << 16

            If (port Is block.HumidityOutput OrElse
                port Is block.HumidityReliabilityOutput OrElse
                port Is block.HumidityOutOfServiceOutput OrElse
                port Is block.HumidityFaultOutput OrElse
                port Is block.HumidityAlarmSetpoint OrElse
                port Is block.HumidityInAlarm) Then
                moduleOffset = moduleOffset Or 1
            ElseIf (port Is block.CO2Output OrElse
                port Is block.CO2ReliabilityOutput OrElse
                port Is block.CO2OutOfServiceOutput OrElse
                port Is block.CO2FaultOutput OrElse
                port Is block.CO2AlarmSetpoint OrElse
                port Is block.CO2InAlarm) Then
                moduleOffset = moduleOffset Or 2
            ElseIf (port Is block.OccupancyOutput OrElse
                port Is block.OccupancyReliabilityOutput OrElse
                port Is block.OccupancyOutOfServiceOutput OrElse
                port Is block.OccupancyFaultOutput OrElse
                port Is block.OccupancyAlarmValue OrElse
                port Is block.OccupancyInAlarm) Then
                moduleOffset = moduleOffset Or 3
            End If

            ' In WriteValue mode only the four alarm setpoint inputs and the elevation input emit
            ' code.
            If generationMode = StackBased.InstructionGenerationMode.WriteValue Then

                Select Case True
                    ' All four setpoints write the same AlarmSetpoint leaf, so only the sensor
                    ' code in moduleOffset tells them apart.
                    Case port Is block.SpaceTempAlarmSetpoint,
                         port Is block.HumidityAlarmSetpoint,
                         port Is block.CO2AlarmSetpoint,
                         port Is block.OccupancyAlarmValue
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & moduleOffset & " to specify the index of the element to read.", New InstructionParameter() {New BacnetDataParameter(moduleOffset)}))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the SmartVue AlarmSetpoint Input", New InstructionParameter() {New LiteralParameter(SmartVueLeafIndex.AlarmSetpoint, 1)}))

                    Case port Is block.ElevationInput
                        ' Elevation uses a fixed low part of 6 instead of the sensor code.
                        ' Example: Index 1 gives (1 << 16) Or 6 = 65542.
                        Const RegisterOffset As Integer = 6
                        Dim Offset As Integer = (block.Index << 16 Or RegisterOffset)
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & Offset & " for the index of the module and the register.", New InstructionParameter() {New BacnetDataParameter(Offset)}))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the " & port.Name & " input value.", New InstructionParameter() {New LiteralParameter(SmartVueLeafIndex.Elevation, 1)}))
                End Select
            Else

                ' Each group of four ports below shares one leaf, and the sensor code in
                ' moduleOffset picks the sensor.
                Select Case True
                    Case port Is block.SpaceTempOutput,
                    port Is block.HumidityOutput,
                    port Is block.CO2Output,
                    port Is block.OccupancyOutput
                        ' The sensor value comes from the Input leaf. For a module with Index 0,
                        ' the four sensors use addresses 0, 1, 2 and 3.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & moduleOffset & "for the index of the module and the input.", New InstructionParameter() {New BacnetDataParameter(moduleOffset)}))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the " & port.Name & " value.", New InstructionParameter() {New LiteralParameter(SmartVueLeafIndex.Input, 1)}))

                    Case port Is block.SpaceTempReliabilityOutput,
                    port Is block.HumidityReliabilityOutput,
                    port Is block.CO2ReliabilityOutput,
                    port Is block.OccupancyReliabilityOutput
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & moduleOffset & " to specify the index of the element to read.", New InstructionParameter() {New BacnetDataParameter(moduleOffset)}))
                        ' Reliability is pushed as read, without the shifting and masking used for
                        ' the status flag outputs.
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Reliability of the Sensor Input", New InstructionParameter() {New LiteralParameter(SmartVueLeafIndex.InputReliability, 1)}))

                    ' The status flags are shifted right and masked with 1 to give one bit as 0 or
                    ' 1. The shift is 3 for out of service, 1 for fault and 0 for in alarm,
                    ' matching the bit order of the BACnet StatusFlags property. Example: flags 9
                    ' (binary 1001) give (9 >> 3) And 1 = 1.
                    Case port Is block.SpaceTempOutOfServiceOutput,
                    port Is block.HumidityOutOfServiceOutput,
                    port Is block.CO2OutOfServiceOutput,
                    port Is block.OccupancyOutOfServiceOutput
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & moduleOffset & " to specify the index of the element to read.", New InstructionParameter() {New BacnetDataParameter(moduleOffset)}))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Sensor Input", New InstructionParameter() {New LiteralParameter(SmartVueLeafIndex.InputStatusFlag, 1)}))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 3 & " to specify the number of bits to shift.", New InstructionParameter() {New BacnetDataParameter(3D)}))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService", New InstructionParameter() {}))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New InstructionParameter() {New BacnetDataParameter(1D)}))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit.", New InstructionParameter() {}))

                    ' Same sequence with a shift of 1. For flags 9, (9 >> 1) And 1 = 0.
                    Case port Is block.SpaceTempFaultOutput,
                    port Is block.HumidityFaultOutput,
                    port Is block.CO2FaultOutput,
                    port Is block.OccupancyFaultOutput
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & moduleOffset & " to specify the index of the element to read.", New InstructionParameter() {New BacnetDataParameter(moduleOffset)}))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Sensor Input", New InstructionParameter() {New LiteralParameter(SmartVueLeafIndex.InputStatusFlag, 1)}))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 1 & " to specify the number of bits to shift.", New InstructionParameter() {New BacnetDataParameter(1D)}))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the Fault", New InstructionParameter() {}))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New InstructionParameter() {New BacnetDataParameter(1D)}))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit.", New InstructionParameter() {}))

                    ' A shift of 0 leaves the flags unchanged, so only the mask acts. For flags 9,
                    ' 9 And 1 = 1.
                    Case port Is block.SpaceTempInAlarm,
                    port Is block.HumidityInAlarm,
                    port Is block.CO2InAlarm,
                    port Is block.OccupancyInAlarm
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & moduleOffset & " to specify the index of the element to read.", New InstructionParameter() {New BacnetDataParameter(moduleOffset)}))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Sensor Input", New InstructionParameter() {New LiteralParameter(SmartVueLeafIndex.InputStatusFlag, 1)}))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 0 & " to specify the number of bits to shift.", New InstructionParameter() {New BacnetDataParameter(0D)}))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the InAlarm", New InstructionParameter() {}))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New InstructionParameter() {New BacnetDataParameter(1D)}))
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit.", New InstructionParameter() {}))

                    ' Reads no device value and pushes Index + 1 as a constant, so a module with
                    ' Index 2 pushes 3. Any port not matched in read mode emits nothing.
                    Case port Is block.NumberOutput
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & block.Index + 1 & " to specify the index for the Number output.", New InstructionParameter() {New BacnetDataParameter(block.Index + 1)}))
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Generates a read or write of a named register of the project's SmartVue resource. The
        ''' resource is obtained through CreateNextResource on the project's ResourceManager, and
        ''' the register is looked up by name in its SceneManager.
        ''' </summary>
        Private Sub GenerateSmartVueRegister(compiler As StackBased.StackBasedCodeCompiler, node As CompilationNode, generationMode As StackBased.InstructionGenerationMode, port As IPort)
            Dim block As BacnetSmartVueRegister = node.Block
            Dim smartVue As SmartVueResource = block.Project.ResourceManager.CreateNextResource(GetType(SmartVueResource), Nothing)

            Dim register As SmartVueRegister = Nothing
            ' An empty or Nothing name skips the lookup, so it ends in the same not-found error as
            ' an unknown name.
            If Not String.IsNullOrEmpty(block.Register) Then register = smartVue.SceneManager.GetRegister(block.Register)
            If register Is Nothing Then
                m_Compiler.Output.AddError(node.Block, Nothing, Nothing, node.Block.Document,
                    "The register '" & block.Register & "' cannot be found.",
                    ErrorSeverity.Critical)
                ' Using a new SmartVueValueRegister keeps GetIndex and IsDefaultRegister below
                ' callable after the error.
                register = New SmartVueValueRegister
            End If

            ' Example: Index 1 with a register whose GetIndex(True) returns 4 gives 65536 Or 4 =
            ' 65540. Writing and reading use the same address.
            Dim offset As Integer = block.Index << 16 Or register.GetIndex(True)
            If generationMode = StackBased.InstructionGenerationMode.WriteValue Then

                ' A default register is read only. The error is added, but the write instructions
                ' below are still emitted.
                If register.IsDefaultRegister Then
                    m_Compiler.Output.AddError(node.Block, Nothing, block.InputInput, node.Block.Document,
                        "The register '" & block.Register & "' is read only.",
                        ErrorSeverity.Critical)
                End If

                ' The write targets the RegisterOutput leaf, which is the same leaf that OutOutput
                ' reads below.
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & offset & " for the index of the module and the register.", New InstructionParameter() {New BacnetDataParameter(offset)}))
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the " & DirectCast(block, Shapes.Blocks.Block).Name & " input value.", New InstructionParameter() {New LiteralParameter(SmartVueLeafIndex.RegisterOutput, 1)}))

            Else

                ' The address is pushed once, before the leaf is chosen. UpdateOutput reads
                ' RegisterUpdate instead.
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & offset & " for the index of the module and the register.", New InstructionParameter() {New BacnetDataParameter(offset)}))

                Select Case True
                    Case port Is block.OutOutput
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the " & DirectCast(block, Shapes.Blocks.Block).Name & " output value.", New InstructionParameter() {New LiteralParameter(SmartVueLeafIndex.RegisterOutput, 1)}))

                    Case port Is block.UpdateOutput
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the " & DirectCast(block, Shapes.Blocks.Block).Name & " update value.", New InstructionParameter() {New LiteralParameter(SmartVueLeafIndex.RegisterUpdate, 1)}))
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Performs the same register lookup and fallback as GenerateSmartVueRegister but emits no
        ''' device access. In ReadValue mode it pushes the register's index plus one as a constant,
        ''' without the block Index. In any other mode it emits nothing.
        ''' </summary>
        Private Sub GenerateSmartVueRegisterSelector(compiler As StackBased.StackBasedCodeCompiler, node As CompilationNode, generationMode As StackBased.InstructionGenerationMode, port As IPort)
            Dim block As BacnetSmartVueRegisterSelector = node.Block
            Dim smartVue As SmartVueResource = block.Project.ResourceManager.CreateNextResource(GetType(SmartVueResource), Nothing)

            Dim register As SmartVueRegister = Nothing
            If Not String.IsNullOrEmpty(block.Register) Then register = smartVue.SceneManager.GetRegister(block.Register)
            If register Is Nothing Then
                m_Compiler.Output.AddError(node.Block, Nothing, Nothing, node.Block.Document,
                    "The register '" & block.Register & "' cannot be found.",
                    ErrorSeverity.Critical)
                register = New SmartVueValueRegister
            End If

            If generationMode = StackBased.InstructionGenerationMode.ReadValue Then
                ' Example: a register whose GetIndex(True) returns 4 pushes 5.
                Dim offset As Integer = register.GetIndex(True) + 1
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & offset & " for the index of the SmartVue Register.", New InstructionParameter() {New BacnetDataParameter(offset)}))
            End If
        End Sub

        ''' <summary>
        ''' Reads or writes a SmartVue condition. Unlike the register methods, GetCondition is
        ''' called even when the name is empty, and the not-found error is attached to the port
        ''' being compiled.
        ''' </summary>
        Private Sub GenerateSmartVueCondition(compiler As StackBased.StackBasedCodeCompiler, node As CompilationNode, generationMode As StackBased.InstructionGenerationMode, port As IPort)
            Dim block As BacnetSmartVueCondition = node.Block
            Dim smartVue As SmartVueResource = block.Project.ResourceManager.CreateNextResource(GetType(SmartVueResource), Nothing)
            Dim condition As SmartVueCondition = smartVue.SceneManager.GetCondition(block.Condition)
            If condition Is Nothing Then
                m_Compiler.Output.AddError(node.Block, Nothing, port, node.Block.Document, "The condition '" & block.Condition & "' cannot be found.", ErrorSeverity.Critical)
                condition = New SmartVueCondition()
            End If

            ' Example: Index 1 with condition Index 3 gives 65536 Or 3 = 65539.
            Dim offset As Integer = block.Index << 16 Or condition.Index

            ' Both branches push the same address and use the Condition leaf; only PopDevice
            ' versus PushDevice differs. Every mode other than WriteValue takes the read branch.
            If generationMode = StackBased.InstructionGenerationMode.WriteValue Then

                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & offset & " for the index of the module and the condition.", New InstructionParameter() {New BacnetDataParameter(offset)}))
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the " & DirectCast(block, Shapes.Blocks.Block).Name & " input value.", New InstructionParameter() {New LiteralParameter(SmartVueLeafIndex.Condition, 1)}))
            Else

                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & offset & " for the index of the module and the condition.", New InstructionParameter() {New BacnetDataParameter(offset)}))
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the " & DirectCast(block, Shapes.Blocks.Block).Name & " output value.", New InstructionParameter() {New LiteralParameter(SmartVueLeafIndex.Condition, 1)}))
            End If
        End Sub

        ''' <summary>
        ''' Does for conditions what the register selector does for registers. It resolves the
        ''' condition with the same error and fallback, and in ReadValue mode only pushes the
        ''' condition's Index plus one. Other modes emit nothing.
        ''' </summary>
        Private Sub GenerateSmartVueConditionSelector(compiler As StackBased.StackBasedCodeCompiler, node As CompilationNode, generationMode As StackBased.InstructionGenerationMode, port As IPort)
            Dim block As BacnetSmartVueConditionSelector = node.Block
            Dim smartVue As SmartVueResource = block.Project.ResourceManager.CreateNextResource(GetType(SmartVueResource), Nothing)
            Dim condition As SmartVueCondition = smartVue.SceneManager.GetCondition(block.Condition)
            If condition Is Nothing Then
                m_Compiler.Output.AddError(node.Block, Nothing, port, node.Block.Document, "The condition '" & block.Condition & "' cannot be found.", ErrorSeverity.Critical)
                condition = New SmartVueCondition()
            End If

            If generationMode = StackBased.InstructionGenerationMode.ReadValue Then
                ' Example: condition Index 3 pushes 4.
                Dim offset As Integer = condition.Index + 1
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & offset & " for the index of the SmartVue condition.", New InstructionParameter() {New BacnetDataParameter(offset)}))
            End If
        End Sub

        ''' <summary>
        ''' The pushed index is always 4, whatever the block or port. Writing targets the specific
        ''' command leaf, labelled zero calibration, and reading targets the value leaf. Because the
        ''' second branch tests ReadValue explicitly, any other mode emits nothing.
        ''' </summary>
        Private Sub GenerateDiffPressure(compiler As StackBased.StackBasedCodeCompiler, node As CompilationNode, generationMode As StackBased.InstructionGenerationMode, port As IPort)
            Dim block As BacnetDiffPressure = node.Block

            If generationMode = StackBased.InstructionGenerationMode.WriteValue Then

                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 4 to specify the index of the input in the device.", New InstructionParameter() {New BacnetDataParameter(4D)}))
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the zero calibration", New InstructionParameter() {New LiteralParameter(BacnetInstanceOffset.DifferentialPressureModule_SpecificCommand, 1)}))

            ElseIf generationMode = StackBased.InstructionGenerationMode.ReadValue Then
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 4 to specify the index of the input in the device.", New InstructionParameter() {New BacnetDataParameter(4D)}))
                m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the differential pressure output", New InstructionParameter() {New LiteralParameter(BacnetInstanceOffset.DifferentialPressureModule_Value, 1)}))
            End If
        End Sub
    End Class
End Namespace
