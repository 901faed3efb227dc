' Turns a SmartSense module block into IP stack instructions, one port at a time. RegisterMethods
' links the SmartSenseModule block type to CompileSmartSenseModule, and the stack-based compiler
' then calls it with a node, a Set or Read mode and the port being handled. In Set mode a port is
' first checked for a dynamic reset binding. Otherwise each port is matched to a pair of
' instructions: push an address, then read or write a memory element. Status-flag ports add a
' shift and a mask to isolate one bit. EncodeModuleValueIdentifier packs the module and value
' positions into the one integer that the enable, value and elevation addresses use.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense

Namespace Compilation.IP.SmartSense

''' <summary>
''' Holds the SmartSense compile callback and its helpers, with no state of its own, so one instance
''' can serve every module node.
''' </summary>
Public Class SmartSenseCompilation
    ''' <summary>
    ''' Adds the SmartSenseModule entry to the extension's type-to-method table. The delegate is
    ''' bound to this instance, so an override of CompileSmartSenseModule in a subclass is the one
    ''' that runs.
    ''' </summary>
    Public Sub RegisterMethods(ByVal platformExtension As StackBasedPlatformExtension)
        Call platformExtension.CompilationMethods.Add(GetType(SmartSenseModule),
                                                      AddressOf CompileSmartSenseModule)
    End Sub

    ''' <summary>
    ''' Emits the instructions for one port of one SmartSense module node. In Set mode the address
    ''' pushed tells the write instruction where the value goes; in Read mode it tells the read
    ''' where to fetch from. A port that matches no case produces no instructions and no error.
    ''' </summary>
    Protected Overridable Sub CompileSmartSenseModule(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
        ' A direct cast, so a node whose block is not a SmartSenseModule throws here rather than
        ' being skipped.
        Dim oSmartSenseModule = CType(node.Block, SmartSenseModule)

        ' When the resource index check fails, or the port was handled as a reset port, nothing
        ' else is emitted. The reset check runs before any normal Set case, so a reset binding
        ' takes priority over the ordinary handling of the same port.
        If Not IPCompilation.VerifyResourceIndex(compiler, node.Block) OrElse
           TryCompileSmartSenseModuleValueResetInputPort(compiler, node, generationMode, port) Then
            Return
        End If

        Dim oSmartSenseModuleResource = CType(oSmartSenseModule.IndexProperty.Resource, SmartSenseModuleResource)


        ' Either lookup can return Nothing for ports that carry no input or value. Every case that
        ' uses them tests for Nothing first, so such ports drop through to a later case or to no
        ' output.
        Dim oSmartSenseObjectResource = oSmartSenseModule.GetInputResourceFromPort(CType(port, Port))
        Dim oSmartSenseValue = oSmartSenseModule.GetValueFromPort(CType(port, Port))

        If generationMode = InstructionGenerationMode.Set Then
            ' Select Case True takes the first branch whose expression is True, so branch order
            ' decides which one wins if a port satisfies more than one test.
            Select Case True

                Case port Is oSmartSenseModule.EnabledInput
                    ' The enable flag is addressed as value slot 0 of the module. For example,
                    ' module Index 2 gives (2 << 16) Or 0 = 131072.
                    Dim iIdentifier = EncodeModuleValueIdentifier(oSmartSenseModule.Index, 0)
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & iIdentifier & " to specify the index of the SmartSense module (Shifted by 16 bits).", New IPDataParameter(iIdentifier)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the SmartSense Enable.", New LiteralParameter(CInt(SmartSenseMemoryElement.SmartSenseEnable), 2)))
                    Return

                ' Alarm setpoint and alarm inhibit ports address the input object directly by its
                ' resource index, not by the packed module identifier.
                Case oSmartSenseModule.IsAlarmInputPort(port) AndAlso oSmartSenseObjectResource IsNot Nothing
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & oSmartSenseObjectResource.Index & " to specify the index of the SmartSense input.", New IPDataParameter(oSmartSenseObjectResource.Index)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the AlarmSetpoint of the SmartSense Input", New LiteralParameter(CInt(SmartSenseMemoryElement.SmartSenseInputAlarmValue), 2)))
                    Return

                Case oSmartSenseModule.IsAlarmInhibitInputPort(port) AndAlso oSmartSenseObjectResource IsNot Nothing
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & oSmartSenseObjectResource.Index & " to specify the index of the SmartSense input.", New IPDataParameter(oSmartSenseObjectResource.Index)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Writes the AlarmInhibit of the SmartSense Input", New LiteralParameter(CInt(SmartSenseMemoryElement.SmartSenseInputAlarmInhibit), 2)))
                    Return

                ' For example, module Index 1 and value Index 3 give (1 << 16) Or 3 = 65539.
                Case oSmartSenseModule.IsValueInputPort(port) AndAlso oSmartSenseValue IsNot Nothing
                    Dim iIdentifier = EncodeModuleValueIdentifier(oSmartSenseModule.Index, oSmartSenseValue.Index)
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & iIdentifier & " to specify the SmartSense module and value.", New IPDataParameter(iIdentifier)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the value of the SmartSense value.", New LiteralParameter(CInt(SmartSenseMemoryElement.SmartSenseValue), 2)))
                    Return

                ' Elevation is written through the same SmartSenseValue element as ordinary
                ' values, using the fixed slot 8. For example, module Index 2 gives 131080.
                Case port Is oSmartSenseModule.ElevationInput
                    Dim iIdentifier = EncodeModuleValueIdentifier(oSmartSenseModule.Index, 8)
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & iIdentifier & " to specify the SmartSense module and value.", New IPDataParameter(iIdentifier)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the value of the SmartSense value.", New LiteralParameter(CInt(SmartSenseMemoryElement.SmartSenseValue), 2)))
                    Return

            End Select
        Else ' Read
            ' Every Read branch leaves the result of a ReadResourceProperty on the stack. The flag
            ' branches then reduce it to 0 or 1.
            Select Case True

                ' Reads the raw input value, using the input resource index as the address.
                Case oSmartSenseModule.IsOutputPort(port) AndAlso oSmartSenseObjectResource IsNot Nothing
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & oSmartSenseObjectResource.Index & " to specify the index of the SmartSense input.", New IPDataParameter(oSmartSenseObjectResource.Index)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, "Read the value of the SmartSense Input.", New LiteralParameter(CInt(SmartSenseMemoryElement.SmartSenseInput), 2)))
                    Return

                Case oSmartSenseModule.IsReliabilityOutputPort(port) AndAlso oSmartSenseObjectResource IsNot Nothing
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & oSmartSenseObjectResource.Index & " to specify the index of the SmartSense input.", New IPDataParameter(oSmartSenseObjectResource.Index)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, "Read the Reliability of the SmartSense Input", New LiteralParameter(CInt(SmartSenseMemoryElement.SmartSenseInputReliability), 2)))
                    Return

                ' Takes bit 3 of the status flags: shift right by 3, then AND with 1. For example,
                ' flags 10 (binary 1010) shift to 1, and 1 And 1 = 1.
                Case oSmartSenseModule.IsOutOfServiceOutputPort(port) AndAlso oSmartSenseObjectResource IsNot Nothing
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & oSmartSenseObjectResource.Index & " to specify the index of the SmartSense input.", New IPDataParameter(oSmartSenseObjectResource.Index)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, "Read the StatusFlags of the SmartSense Input", New LiteralParameter(CInt(SmartSenseMemoryElement.SmartSenseInputFlag), 2)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & 3 & " to specify the number of bits to shift.", New IPDataParameter(3)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New IPDataParameter(1)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))

                    Return

                ' Same pattern for bit 1. Flags 10 shift to 5, and 5 And 1 = 1.
                Case oSmartSenseModule.IsFaultOutputPort(port) AndAlso oSmartSenseObjectResource IsNot Nothing
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & oSmartSenseObjectResource.Index & " to specify the index of the SmartSense input.", New IPDataParameter(oSmartSenseObjectResource.Index)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, "Read the StatusFlags of the SmartSense Input", New LiteralParameter(CInt(SmartSenseMemoryElement.SmartSenseInputFlag), 2)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & 1 & " to specify the number of bits to shift.", New IPDataParameter(1)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New IPDataParameter(1)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                    Return

                ' Bit 0 needs no real shift; the shift by 0 keeps this branch the same shape as
                ' the others. Flags 10 give 10 And 1 = 0.
                Case oSmartSenseModule.IsInAlarmOutputPort(port) AndAlso oSmartSenseObjectResource IsNot Nothing
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & oSmartSenseObjectResource.Index & " to specify the index of the SmartSense input.", New IPDataParameter(oSmartSenseObjectResource.Index)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, "Read the StatusFlags of the SmartSense Input", New LiteralParameter(CInt(SmartSenseMemoryElement.SmartSenseInputFlag), 2)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & 0 & " to specify the number of bits to shift.", New IPDataParameter(0)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the InAlarm"))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New IPDataParameter(1)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                    Return

                ' Value output and value-update output share the packed identifier and differ only
                ' in the memory element they read.
                Case oSmartSenseModule.IsValueOutputPort(port) AndAlso oSmartSenseValue IsNot Nothing
                    Dim iIdentifier = EncodeModuleValueIdentifier(oSmartSenseModule.Index, oSmartSenseValue.Index)
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & iIdentifier & " to specify the SmartSense module and value.", New IPDataParameter(iIdentifier)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, "Read the value of the SmartSense value", New LiteralParameter(CInt(SmartSenseMemoryElement.SmartSenseValue), 2)))
                    Return

                Case oSmartSenseModule.IsValueUpdateOutputPort(port) AndAlso oSmartSenseValue IsNot Nothing
                    Dim iIdentifier = EncodeModuleValueIdentifier(oSmartSenseModule.Index, oSmartSenseValue.Index)
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & iIdentifier & " to specify the SmartSense module and value.", New IPDataParameter(iIdentifier)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, "Read the Update of the SmartSense value", New LiteralParameter(CInt(SmartSenseMemoryElement.SmartSenseValueUpdate), 2)))
                    Return
                ' Module-level reliability is addressed by Index + 1, not by the shifted
                ' identifier, so module Index 0 pushes 1.
                Case port Is oSmartSenseModule.ReliabilityOutput
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & (oSmartSenseModule.Index + 1) & " to specify the SmartSense module Number.", New IPDataParameter(oSmartSenseModule.Index + 1)))
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, "Read the Reliability of the SmartSense module", New LiteralParameter(CInt(SmartSenseMemoryElement.SmartSenseReliability), 2)))
                    Return
                Case port Is oSmartSenseModule.NumberOutput
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & (oSmartSenseModule.Index + 1) & " to specify the SmartSense module Number.", New IPDataParameter(oSmartSenseModule.Index + 1)))
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Handles a Set on a port bound to a dynamic reset binding by emitting the reset instructions
    ''' for its elements. Returns True only when it emitted them, which tells the caller to stop.
    ''' </summary>
    Public Function TryCompileSmartSenseModuleValueResetInputPort(ByVal compiler As StackBasedCodeCompiler,
                                                                  ByVal node As CompilationNode,
                                                                  ByVal generationMode As InstructionGenerationMode,
                                                                  ByVal port As IPort) As Boolean
        Dim oSmartSenseModule = TryCast(node.Block, SmartSenseModule)
        ' Read mode and non-SmartSense blocks are never reset ports. TryCast makes a wrong block
        ' type return False rather than throw.
        If oSmartSenseModule Is Nothing OrElse generationMode <> InstructionGenerationMode.Set Then
            Return False
        End If

        Dim oBindingInfo As SmartSenseModuleDynamicPortBindingInfo = Nothing
        ' Ports without a dynamic binding are ordinary ports. The CType to Port throws if the port
        ' is some other IPort implementation.
        If Not oSmartSenseModule.DynamicPortBindings.TryGetValue(CType(port, Port), oBindingInfo) Then
            Return False
        End If

        ' Only the reset subtype of binding info carries ElementResetInfos; any other binding kind
        ' is left to the normal cases.
        Dim oResetBindingInfo = TryCast(oBindingInfo, SmartSenseModuleDynamicResetPortBindingInfo)
        If oResetBindingInfo Is Nothing Then
            Return False
        End If

        IPCompilation.GenerateResetElementValuesInstructions(compiler, oResetBindingInfo.ElementResetInfos)

        Return True
    End Function

    ''' <summary>
    ''' Packs the module index into the high bits and the value index into the low 16 bits. The two
    ''' parts stay separable only while valueIndex is below 65536. For example, (3, 5) gives 196608
    ''' Or 5 = 196613.
    ''' </summary>
    Public Shared Function EncodeModuleValueIdentifier(ByVal moduleIndex As Integer, ByVal valueIndex As Integer) As Integer
        Return (moduleIndex << 16) Or valueIndex
    End Function
End Class

End Namespace
