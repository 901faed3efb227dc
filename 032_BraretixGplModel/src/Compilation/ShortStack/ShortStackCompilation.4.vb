Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Network.BACnet
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Gpl.Model.Compilation.BACnet.StackBased.Compilers.ShortStack

Namespace Compilation.ShortStack
  Partial Public Class ShortStackCompilation


#Region "Wireless Module"
    ''' <summary>
    ''' Generates the code for a WirelessModule.
    ''' </summary>
    ''' <param name="compiler">The compiler used for the compilation.</param>
    ''' <param name="node">The node containing information about the block to generate.</param>
    ''' <param name="generationMode">The mode of generation, read or write a value.</param>
    ''' <param name="port">The port to generate the code for.</param>
    Private Sub GenerateWirelessModule(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
      ' CType throws if the node's block is not a wireless module, so only such nodes may be
      ' dispatched here.
      Dim [module] As ShortStackWirelessModule = CType(node.Block, ShortStackWirelessModule)
      Dim inputIndex As Integer = [module].GetInputIndexFromPortName(port.Name)
      Dim portType As ShortStackWirelessModulePortType = [module].GetPortTypeFromPortName(port.Name)
      ' Every instruction is emitted inside this branch, so in write mode this method adds
      ' nothing.
      If generationMode = InstructionGenerationMode.ReadValue Then
        Select Case portType
          Case ShortStackWirelessModulePortType.Fault
            'If the sensor's status flags are not 0000, no fault
            'Read the StatusFlags of the Wireless Input
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {inputIndex} to specify the index of the element to read.", New ShortStackDataParameter(inputIndex)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, $"Read the StatusFlags of the Wireless Input", New LiteralParameter(22, 1)))
            ' Shift right by 1 and AND 1 isolates bit 1 of the flags. For example, flags 10
            ' (binary 1010) >> 1 = 5, and 5 And 1 = 1, so a fault is reported.
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {1} to specify the number of bits to shift.", New ShortStackDataParameter(1))) 'The fault flag is the second least significant bit.
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))
            Return

          Case ShortStackWirelessModulePortType.OutOfService
            'Read the StatusFlags of the Wireless Input
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {inputIndex} to specify the index of the element to read.", New ShortStackDataParameter(inputIndex)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, $"Read the StatusFlags of the Wireless Input", New LiteralParameter(22, 1)))
            ' Shift right by 3 and AND 1 isolates bit 3. For example, flags 10 (binary 1010) >> 3
            ' = 1, and 1 And 1 = 1, so the input is out of service.
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {3} to specify the number of bits to shift.", New ShortStackDataParameter(3)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))

            Return

          Case ShortStackWirelessModulePortType.Reliability
            'Read the Reliability property of the Wireless Input.
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {inputIndex} to specify the index of the element to read.", New ShortStackDataParameter(inputIndex)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Reliability of the Wireless Input", New LiteralParameter(24, 1)))
            Return

          Case ShortStackWirelessModulePortType.Update
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {inputIndex} to specify the index of the element to read.", New ShortStackDataParameter(inputIndex)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, $"Read the port Update value.", New LiteralParameter(128, 1)))
            Return

          ' RSSI replaces the per-port input index with the module's own RSSI index. A value of -1
          ' means none is free: the error is reported and no instruction is emitted for this port.
          Case ShortStackWirelessModulePortType.RSSI
            inputIndex = [module].GetRSSIInputIndex()
            If inputIndex = -1 Then
              m_Compiler.Output.AddError(node.Block, Nothing, Nothing, node.Block.Document, "No more resource available for 'wireless input'. Maximum number of the wireless module resources are already in use.", ErrorSeverity.Critical)
              Return
            End If
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {inputIndex} to specify the index of the element to read.", New ShortStackDataParameter(inputIndex)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, $"Read the port RSSI value.", New LiteralParameter(170, 1)))
            Return

        End Select

        ' Only ports not matched above reach this point, because every Case returns. These ports
        ' read the plain input value at the index derived from the port name.
        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {inputIndex} to specify the index of the element to read.", New ShortStackDataParameter(inputIndex)))
        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the wireless input", New LiteralParameter(21, 1)))
      End If
    End Sub

#End Region

    ''' <summary>
    ''' Emits a register read or write for a generic extension. The register is looked up by port
    ''' name and by a direction that follows the generation mode, so a write-only register is not
    ''' found when reading.
    ''' </summary>
    Private Sub GenerateGenericExtension(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)

      'find out the register
      Dim registerResource As Configuration.ShortStack.ShortStackGenericExtensionRegisterResource = CType(CType(node.Block, Shapes.Blocks.ShortStack.ShortStackGenericExtension).IndexProperty.Resource, Configuration.ShortStack.ShortStackGenericExtensionResource).GetRegisterResourceByName(port.Name, If(generationMode = InstructionGenerationMode.WriteValue, Configuration.Common.GenericExtensionRegisterDirection.Input, Configuration.Common.GenericExtensionRegisterDirection.Output))
      Dim portIndex As Integer = registerResource.GetPortRegisterIndex(port.Name)

      If generationMode = InstructionGenerationMode.WriteValue Then
        'we are writing a value to the register so
        Select Case registerResource.DataType
          ' Real and UnsignedInteger share the numeric instruction. Every other data type,
          ' including any added later, takes the string instruction in Case Else.
          Case Configuration.Common.GenericExtensionRegisterDataType.Float, Configuration.Common.GenericExtensionRegisterDataType.UInteger
            'C-Text Instruction: SetReal Float16, Real, 0xAF
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {portIndex} to specify the index of the element to read.", New ShortStackDataParameter(portIndex)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, $"Write the register {port.Name}", New LiteralParameter(&HAF, 1)))
          Case Else
            ' C-Text Instruction: SetString LSStr,Char,0xAD
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {portIndex} to specify the index of the element to read.", New ShortStackDataParameter(portIndex)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, $"Write the register {port.Name}", New LiteralParameter(&HAD, 1)))
        End Select
      Else
        'we are reading a value from the register so
        Select Case registerResource.DataType
          Case Configuration.Common.GenericExtensionRegisterDataType.Float, Configuration.Common.GenericExtensionRegisterDataType.UInteger
            'C-Text Instruction:  PopReal Float16,Real, 0xB0
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {portIndex} to specify the index of the element to read.", New ShortStackDataParameter(portIndex)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, $"Read the register {port.Name}", New LiteralParameter(&HB0, 1)))
          Case Else
            'C-Text Instruction: PopString LSStr, Char, 0xAE
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {portIndex} to specify the index of the element to read.", New ShortStackDataParameter(portIndex)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, $"Read the register {port.Name}", New LiteralParameter(&HAE, 1)))
        End Select
      End If
    End Sub

#Region "Smart Vue Module"

    ''' <summary>
    ''' Generates the code for a SmartVueModule.
    ''' </summary>
    ''' <param name="compiler">The compiler used for the compilation.</param>
    ''' <param name="node">The node containing information about the block to generate.</param>
    ''' <param name="generationMode">The mode of generation, read or write a value.</param>
    ''' <param name="port">The port to generate the code for.</param>
    Private Sub GenerateSmartVueModule(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
      Dim [module] As ShortStackSmartVueModule = CType(node.Block, ShortStackSmartVueModule)
      ' The module index goes in the upper 16 bits and a sensor selector in the low bits: 0 for
      ' space temperature (no bit set), 1 for humidity, 2 for CO2 and 3 for occupancy. For
      ' example, module index 2 on a CO2 port gives (2 << 16) Or 2 = 131074. An index of 32768 or
      ' more sets the sign bit and the pushed value turns negative.
      Dim portIndex As Integer = [module].Index << 16

      'Add the sensor's id + if the output value to read is humidity, co2, or occupancy
      If port Is [module].HumidityOutput OrElse port Is [module].HumidityReliabilityOutput OrElse port Is [module].HumidityOutOfServiceOutput OrElse port Is [module].HumidityFaultOutput Then
        portIndex = portIndex Or 1
      End If
      ' A port belongs to at most one sensor group, so only one of these ORs applies. Applying
      ' both 1 and 2 would give 3 and read the occupancy sensor instead.
      If port Is [module].CO2Output OrElse port Is [module].CO2ReliabilityOutput OrElse port Is [module].CO2OutOfServiceOutput OrElse port Is [module].CO2FaultOutput Then
        portIndex = portIndex Or 2
      End If
      If port Is [module].OccupancyOutput OrElse port Is [module].OccupancyReliabilityOutput OrElse port Is [module].OccupancyOutOfServiceOutput OrElse port Is [module].OccupancyFaultOutput Then
        portIndex = portIndex Or 3
      End If

      ' Only the elevation input is written. Any other port in write mode emits nothing.
      If generationMode = InstructionGenerationMode.WriteValue Then
        'For now the only module input is the elevation.
        If port Is [module].ElevationInput Then
          ' Set the index of the element to read: Use the sensor's ID and 6 to indicate the elevation register.
          Dim elevationPortIndex As Integer = ([module].Index << 16) Or 6
          m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {elevationPortIndex} for the index of the module and the register.", New ShortStackDataParameter(elevationPortIndex)))
          'PopDevice Float16
          m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, $"Write the {port.Name} input value.", New LiteralParameter(83, 1)))
        End If
      Else
        ' Select Case True runs only the first Case whose condition holds. Ports outside these
        ' groups emit nothing in read mode.
        Select Case True
          Case port Is [module].SpaceTempOutput OrElse port Is [module].HumidityOutput OrElse port Is [module].CO2Output OrElse port Is [module].OccupancyOutput
            'Set the index of the element to read: Use the sensor's ID to indicate which sensor's register to access.
            ' Read the value of the register
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {portIndex}for the index of the module and the input.", New ShortStackDataParameter(portIndex)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, $"Read the {port.Name} value.", New LiteralParameter(17, 1)))
          Case port Is [module].SpaceTempReliabilityOutput OrElse port Is [module].HumidityReliabilityOutput OrElse port Is [module].CO2ReliabilityOutput OrElse port Is [module].OccupancyReliabilityOutput
            'Set the index of the element to read: Use the sensor's ID to indicate which sensor's register to access.
            'Read the Reliability property of the Sensor Input.
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {portIndex} to specify the index of the element to read.", New ShortStackDataParameter(portIndex)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Reliability of the Sensor Input", New LiteralParameter(20, 1)))
          Case port Is [module].SpaceTempOutOfServiceOutput OrElse port Is [module].HumidityOutOfServiceOutput OrElse port Is [module].CO2OutOfServiceOutput OrElse port Is [module].OccupancyOutOfServiceOutput
            'Set the index of the element to read: Use the sensor's ID to indicate which sensor's register to access.
            'Read the Status Flags property of the Sensor Input.
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"push {portIndex} to specify the index of the element to read.", New ShortStackDataParameter(portIndex)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "read the statusflags of the sensor input", New LiteralParameter(18, 1)))
            ' Same bit as the wireless OutOfService read: bit 3 of the sensor status flags.
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"push {3} to specify the number of bits to shift.", New ShortStackDataParameter(3)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "shift the flags to read the outofservice"))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "push 1 to mask the bit.", New ShortStackDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "mask the bit."))
          Case port Is [module].SpaceTempFaultOutput OrElse port Is [module].HumidityFaultOutput OrElse port Is [module].CO2FaultOutput OrElse port Is [module].OccupancyFaultOutput
            'If the sensor's status flags are not 0000, no fault
            'Read the StatusFlags of the Sensor Input
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {portIndex} to specify the index of the element to read.", New ShortStackDataParameter(portIndex)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, $"Read the StatusFlags of the Sensor Input", New LiteralParameter(18, 1)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {1} to specify the number of bits to shift.", New ShortStackDataParameter(1))) 'The fault flag is the second least significant bit.
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))
          ' The Number output pushes Index + 1 as plain data and reads no device. For example,
          ' module index 0 pushes 1.
          Case port Is [module].NumberOutput
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {[module].Index + 1} to specify the index for the Number output.", New ShortStackDataParameter([module].Index + 1)))
        End Select
      End If
    End Sub

#End Region

#Region "Smart Vue Register"

    Private Sub GenerateSmartVueRegister(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
      'Get the block being generated.
      Dim block As ShortStackSmartVueRegister = CType(node.Block, ShortStackSmartVueRegister)

      'Get the compiler scene manager to retrieve information about the register.
      Dim smartVueResource As Configuration.ShortStack.SmartVueResource = CType(block.Project.ResourceManager.CreateNextResource(GetType(Configuration.ShortStack.SmartVueResource), Nothing), Configuration.ShortStack.SmartVueResource)
      Dim register As Configuration.Common.SmartVueRegister = Nothing

      ' A null or empty register name skips the lookup and goes straight to the not-found error,
      ' which then shows empty quotes.
      If Not String.IsNullOrEmpty(block.Register) Then
        register = smartVueResource.SceneManager.GetRegister(block.Register)
      End If

      If register Is Nothing Then
        'Register not found. Add an error, but generate the code using a dummy register.  This will generate readonly behavior.
        m_Compiler.Output.AddError(node.Block, Nothing, Nothing, node.Block.Document, $"The register '{block.Register}' cannot be found.", ErrorSeverity.Critical)
        register = New Configuration.Common.SmartVueValueRegister()
      End If

      'Add the sensor's id. Shift it by 16 bits to make room for the index of the register. The index is obtained through the resource reference of the scene manager.
      Dim portIndex As Integer = (block.Index << 16) Or register.GetIndex(True)

      ' The value is the sensor's ID << 16 Or the register index. For example, sensor 1 and
      ' register 4 give 65540. The register index must fit in 16 bits or it overlaps the sensor
      ' ID.
      If generationMode = InstructionGenerationMode.WriteValue Then
        ' The read-only error does not stop generation, and the write instructions below are still
        ' emitted.
        If register.IsDefaultRegister Then
          m_Compiler.Output.AddError(node.Block, Nothing, block.InputInput, node.Block.Document, $"The register '{block.Register}' is read only.", ErrorSeverity.Critical)
        End If

        ' Set the index of the element to read: Sensor's ID << 16 + register's index
        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {portIndex} for the index of the module and the register.", New ShortStackDataParameter(portIndex)))
        'PopDevice Float16
        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, $"Write the {block.Name} input value.", New LiteralParameter(83, 1)))
      Else
        'Set the index of the element to read: Use the sensor's ID to indicate which sensor's register to access.
        '  , and the last two bytes indicate the index of the register to access.
        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {portIndex} for the index of the module and the register.", New ShortStackDataParameter(portIndex)))
        ' The index is pushed before this Select for every port. Any port other than these two
        ' gets no device read after it.
        Select Case True
          ' Code 83 is also used for the write. The direction comes from PushDevice versus
          ' PopDevice.
          Case port Is block.OutOutput
            ' Read the value of the register
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, $"Read the {block.Name} output value.", New LiteralParameter(83, 1)))
          Case port Is block.UpdateOutput
            ' Read the update of the register
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, $"Read the {block.Name} update value.", New LiteralParameter(108, 1)))
        End Select
      End If

    End Sub

    Private Sub GenerateSmartVueRegisterSelector(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
      'Get the block being generated.
      Dim block As ShortStackSmartVueRegisterSelector = CType(node.Block, ShortStackSmartVueRegisterSelector)

      'Get the compiler scene manager to retrieve information about the register.
      Dim smartVueResource As Configuration.ShortStack.SmartVueResource = CType(block.Project.ResourceManager.CreateNextResource(GetType(Configuration.ShortStack.SmartVueResource), Nothing), Configuration.ShortStack.SmartVueResource)
      Dim register As Configuration.Common.SmartVueRegister = Nothing
      If Not String.IsNullOrEmpty(block.Register) Then
        register = smartVueResource.SceneManager.GetRegister(block.Register)
      End If
      ' The error is reported, but generation continues with a fallback register so an instruction
      ' is still pushed.
      If register Is Nothing Then
        'Register not found. Add an error, but generate the code using a dummy register.  This will generate readonly behavior.
        m_Compiler.Output.AddError(node.Block, Nothing, Nothing, node.Block.Document, "The register '" + block.Register + "' cannot be found.", ErrorSeverity.Critical)
        register = New Configuration.Common.SmartVueValueRegister()
      End If

      ' The selector only pushes the register index plus one, with no module ID and no device
      ' read. For example, register index 4 pushes 5. In write mode nothing is emitted.
      If generationMode = InstructionGenerationMode.ReadValue Then
        ' The index of the register
        Dim portIndex As Integer = register.GetIndex(True) + 1
        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {portIndex} for the index of the SmartVue Register.", New ShortStackDataParameter(portIndex)))
      End If

    End Sub

#End Region

    ''' <summary>
    ''' Generates the code for a SmartVue Condition.
    ''' </summary>
    ''' <param name="compiler">The compiler used for the compilation.</param>
    ''' <param name="node">The node containing information about the block to generate.</param>
    ''' <param name="generationMode">The mode of generation, read or write a value.</param>
    ''' <param name="port">The port to generate the code for.</param>
    Private Sub GenerateSmartVueCondition(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
      'Get the block being generated.
      Dim block As ShortStackSmartVueCondition = CType(node.Block, ShortStackSmartVueCondition)

      'Get the compiler scene manager to retrieve information about the condition.
      Dim smartVueResource As Configuration.ShortStack.SmartVueResource = CType(block.Project.ResourceManager.CreateNextResource(GetType(Configuration.ShortStack.SmartVueResource), Nothing), Configuration.ShortStack.SmartVueResource)
      ' Unlike registers, the condition name is passed to the lookup without checking for null or
      ' empty.
      Dim condition As Configuration.Common.SmartVueCondition = smartVueResource.SceneManager.GetCondition(block.Condition)

      If condition Is Nothing Then
        ' The error is attached to the port being generated, not only to the block.
        m_Compiler.Output.AddError(node.Block, Nothing, port, node.Block.Document, $"The condition '{block.Condition}' cannot be found.", ErrorSeverity.Critical)
        condition = New Configuration.Common.SmartVueCondition()
      End If

      ' The module index goes in the upper 16 bits and the condition index in the lower 16. For
      ' example, module 1 and condition 5 give 65541. A condition index above 65535 would overlap
      ' the module bits.
      Dim portIndex As Integer = (block.Index << 16) Or condition.Index

      ' Both directions use code 84. Only PopDevice versus PushDevice decides whether the
      ' condition is written or read.
      If generationMode = InstructionGenerationMode.WriteValue Then
        'Add the module's id + the condition index
        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {portIndex} for the index of the module and the condition.", New ShortStackDataParameter(portIndex)))
        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, $"Write the {block.Name} input value.", New LiteralParameter(84, 1)))
      Else
        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, $"Push {portIndex} for the index of the module and the condition.", New ShortStackDataParameter(portIndex)))
        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, $"Read the {block.Name} output value.", New LiteralParameter(84, 1)))
      End If
    End Sub

  End Class
End Namespace
