' Emits ShortStack instructions for value and constant blocks, with one method per block kind,
' each called with a compilation node, a generation mode and the port being compiled. Each method
' casts node.Block to its concrete block type and picks a branch by comparing the port by
' reference against that block's ports. It then appends instructions, in order, to
' Me.m_Compiler.Output, the one output list all these methods share. Indexed blocks push their
' Index as data before the device instruction, while the generic blocks emit the device
' instruction alone, with a literal chosen from their subtype. The setpoint method always emits
' its two instructions; the others emit only for input ports in WriteValue mode and for output or
' update ports otherwise, and emit nothing for a port that matches no case.
Option Strict On
Option Explicit On

Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.UI
Imports Braretix.Gpl.Model.Information
Imports Braretix.Gpl.Model.Extensions.Drawing
Imports Braretix.Gpl.Model.Drawing
Imports Braretix.Gpl.Model.Compilation.StackBased

Namespace Compilation.ShortStack
    Partial Public Class ShortStackCompilation

        ''' <summary>
        ''' Handles an indexed enum value block: every path that touches the device first pushes
        ''' enumValue.Index as data, so the device instruction comes right after the element's index
        ''' in the output.
        ''' </summary>
        Private Sub GenerateEnumValue(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            Dim enumValue As Blocks.ShortStack.ShortStackEnumValue = CType(node.Block, Blocks.ShortStack.ShortStackEnumValue)
            ' In WriteValue mode only the block's input port produces code; any other port passed
            ' in this mode adds nothing.
            If (generationMode = InstructionGenerationMode.WriteValue) Then
                If (enumValue.InputInput Is port) Then
                    'Write the index of the object to write to.
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & enumValue.Index & " to specify the index of the element to write.", New ShortStackDataParameter(enumValue.Index)))
                    ' Uses the same literal 8 as the read path on OutOutput, so writing and
                    ' reading the enum value go through one device literal and differ only in
                    ' PopDevice versus PushDevice.
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the enum value", New LiteralParameter(CDbl(8), 1)))
                End If
            Else
                ' Select Case True tests each Case in order and runs only the first whose
                ' reference comparison is True; if the port is none of the four outputs, no
                ' instruction is added.
                Select Case True
                    Case enumValue.OutOutput Is port
                        'Write the index of the object to read.
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & enumValue.Index & " to specify the index of the element to read.", New ShortStackDataParameter(enumValue.Index)))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the enum value", New LiteralParameter(CDbl(8), 1)))

                    ' The Number output emits only a data push of Index + 1 and no device read, so
                    ' the element is not accessed; for example Index 4 pushes 5.
                    Case enumValue.NumberOutput Is port
                        ' Push the index for the Number output.
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & CStr(enumValue.Index + 1) & " to specify the index for the Number output.", New ShortStackDataParameter(enumValue.Index + 1)))

                    ' Reads the flags with literal 9, shifts them right by 3 and ANDs with 1,
                    ' leaving 0 or 1 on the stack. For example, flags 12 (binary 1100) shift to 1
                    ' and mask to 1, while flags 6 (binary 0110) shift to 0 and mask to 0.
                    Case enumValue.OutOfServiceOutput Is port
                        'Write the index of the object to read.
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & enumValue.Index & " to specify the index of the element to read.", New ShortStackDataParameter(enumValue.Index)))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the StatusFlags of the MultiState Value", New LiteralParameter(CDbl(9), 1)))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & CStr(3) & " to specify the number of bits to shift.", New ShortStackDataParameter(CDbl(3))))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(CDbl(1))))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))

                    ' The Update output reads literal 97 at the same index as the value itself.
                    Case enumValue.Update Is port
                        'Write the index of the object to read.
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & enumValue.Index & " to specify the index of the element to read.", New ShortStackDataParameter(enumValue.Index)))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Update value.", New LiteralParameter(CDbl(97), 1)))
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Handles the generic value blocks, which push no index: only the device instruction is
        ''' emitted, with its literal taken from the block's subtype.
        ''' </summary>
        Private Sub GenerateGenericValueObject(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            Dim genericValueObject As Blocks.ShortStack.GenericShortStackValueObject = CType(node.Block, Blocks.ShortStack.GenericShortStackValueObject)
            ' The three literals start at 255 and BlockName starts empty; they keep these values
            ' when the block is none of the three subtypes tested below, and the descriptions then
            ' read with an empty name.
            Dim valueTypeCode As Double = 255
            Dim updateValueTypeCode As Double = 255
            Dim statusFlagsTypeCode As Double = 255
            Dim BlockName As String = String.Empty
            ' Each subtype fixes a triple of value, update and status flags literals: boolean
            ' 4/96/5, enum 8/97/9 and numeric 0/95/1. The enum triple is the same set of literals
            ' GenerateEnumValue uses.
            Select Case True
                Case TypeOf (genericValueObject) Is Blocks.ShortStack.GenericShortStackBooleanValue
                    valueTypeCode = CType(4, Double)
                    updateValueTypeCode = CType(96, Double)
                    statusFlagsTypeCode = CType(5, Double)
                    BlockName = "boolean"
                Case TypeOf (genericValueObject) Is Blocks.ShortStack.GenericShortStackEnumValue
                    valueTypeCode = CType(8, Double)
                    updateValueTypeCode = CType(97, Double)
                    statusFlagsTypeCode = CType(9, Double)
                    BlockName = "enum"
                Case TypeOf (genericValueObject) Is Blocks.ShortStack.GenericShortStackNumericValue
                    valueTypeCode = CType(0, Double)
                    updateValueTypeCode = CType(95, Double)
                    statusFlagsTypeCode = CType(1, Double)
                    BlockName = "numeric"
            End Select
            ' Write mode emits at most one PopDevice, and only for InputInput; no index is pushed
            ' first, unlike the indexed enum value.
            If (generationMode = InstructionGenerationMode.WriteValue) Then
                Select Case True
                    Case genericValueObject.InputInput Is port
                        'Write the value to the specified Input object.
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the " & BlockName & " value", New LiteralParameter(CDbl(valueTypeCode), 1)))
                    ' NumberInput is matched on purpose so that it falls into an empty branch and
                    ' adds no instruction.
                    Case genericValueObject.NumberInput Is port
                        'Nothing to do here, Class configuration parameter.
                End Select
            Else
                Select Case True
                    ' Each read branch picks the literal for its port from the triple set above,
                    ' so one method serves all three subtypes.
                    Case genericValueObject.OutputOutput Is port
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the " & BlockName & " value", New LiteralParameter(CDbl(valueTypeCode), 1)))
                    Case genericValueObject.Update Is port
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the " & BlockName & " update value.", New LiteralParameter(CDbl(updateValueTypeCode), 1)))
                    ' Same shift-by-3 and mask-with-1 sequence as the enum value's OutOfService
                    ' output, but the flags are read with the subtype's status literal and without
                    ' an index push.
                    Case genericValueObject.OutOfServiceOutput Is port
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the StatusFlags of the " & BlockName & " Value", New LiteralParameter(CDbl(statusFlagsTypeCode), 1)))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & CStr(3) & " to specify the number of bits to shift.", New ShortStackDataParameter(CDbl(3))))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(CDbl(1))))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Handles the generic constant blocks: one literal per subtype (boolean 120, enum 121,
        ''' numeric 119), the same literals the indexed constant methods below use, with no index
        ''' pushed.
        ''' </summary>
        Private Sub GenerateGenericConstantObject(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            Dim genericConstantObject As Blocks.ShortStack.GenericShortStackConstantObject = CType(node.Block, Blocks.ShortStack.GenericShortStackConstantObject)
            ' Stays 255, with an empty BlockName, when the block is none of the three constant
            ' subtypes.
            Dim valueTypeCode As Double = 255
            Dim BlockName As String = String.Empty
            Select Case True
                Case TypeOf (genericConstantObject) Is Blocks.ShortStack.GenericShortStackBooleanConstant
                    valueTypeCode = CType(120, Double)
                    BlockName = "boolean"
                Case TypeOf (genericConstantObject) Is Blocks.ShortStack.GenericShortStackEnumConstant
                    valueTypeCode = CType(121, Double)
                    BlockName = "enum"
                Case TypeOf (genericConstantObject) Is Blocks.ShortStack.GenericShortStackNumericConstant
                    valueTypeCode = CType(119, Double)
                    BlockName = "numeric"
            End Select
            If (generationMode = InstructionGenerationMode.WriteValue) Then
                Select Case True
                    Case genericConstantObject.InputInput Is port
                        'Write a constant number.
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the " & BlockName & " value", New LiteralParameter(CDbl(valueTypeCode), 1)))
                    ' NumberInput is matched so that it adds nothing rather than falling through
                    ' to any other handling.
                    Case genericConstantObject.NumberInput Is port
                        'Nothing to do here, Config parameter.
                End Select
            Else
                ' Read mode has a single output; any other port adds nothing.
                If (genericConstantObject.OutputOutput Is port) Then
                    'Read a constant number.
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the " & BlockName & " value", New LiteralParameter(CDbl(valueTypeCode), 1)))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Indexed boolean constant: both directions push booleanConstant.Index and then use
        ''' literal 120, differing only in PopDevice versus PushDevice.
        ''' </summary>
        Private Sub GenerateBooleanConstant(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            Dim booleanConstant As Blocks.ShortStack.ShortStackBooleanConstant = CType(node.Block, Blocks.ShortStack.ShortStackBooleanConstant)
            If (generationMode = InstructionGenerationMode.WriteValue) Then
                ' Only InputInput writes; in WriteValue mode other ports add nothing.
                If (booleanConstant.InputInput Is port) Then
                    'Write the index of the object to write to.
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & booleanConstant.Index & " to specify the index of the element to write.", New ShortStackDataParameter(booleanConstant.Index)))
                    'Write the boolean constant
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the boolean constant", New LiteralParameter(CDbl(120), 1)))
                End If
            Else
                Select Case True
                    Case booleanConstant.OutOutput Is port
                        ' Write the index of the object to read
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & booleanConstant.Index & " to specify the index of the element to read.", New ShortStackDataParameter(booleanConstant.Index)))
                        ' Read the value
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the boolean constant", New LiteralParameter(CDbl(120), 1)))

                    ' Like the enum value's Number output, this pushes only Index + 1 as data,
                    ' with no device access; Index 0 pushes 1.
                    Case booleanConstant.NumberOutput Is port
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & CStr(booleanConstant.Index + 1) & " to specify the index of the element.", New ShortStackDataParameter(booleanConstant.Index + 1)))

                End Select
            End If
        End Sub

        ''' <summary>
        ''' Indexed enum constant, built the same way as the boolean constant but with literal 121
        ''' for both reading and writing.
        ''' </summary>
        Private Sub GenerateEnumConstant(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            Dim actual As Blocks.ShortStack.ShortStackEnumConstant = CType(node.Block, Blocks.ShortStack.ShortStackEnumConstant)
            If (generationMode = InstructionGenerationMode.WriteValue) Then
                ' The index push precedes PopDevice, keeping the same order as the read branch
                ' below.
                If (actual.InputInput Is port) Then
                    'Write the index of the object to write to.
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & actual.Index & " to specify the index of the element to write.", New ShortStackDataParameter(actual.Index)))
                    'Write the enum constant
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the enum constant", New LiteralParameter(CDbl(121), 1)))
                End If
            Else
                Select Case True
                    Case actual.OutOutput Is port
                        ' Write the index of the object to read
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & actual.Index & " to specify the index of the element to read.", New ShortStackDataParameter(actual.Index)))
                        ' Read the enum constant
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the enum constant", New LiteralParameter(CDbl(121), 1)))

                    ' Pushes only Index + 1; for example Index 7 pushes 8, and no device
                    ' instruction follows.
                    Case actual.NumberOutput Is port
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & CStr(actual.Index + 1) & " to specify the index of the element.", New ShortStackDataParameter(actual.Index + 1)))

                End Select
            End If
        End Sub

        ''' <summary>
        ''' Indexed numeric constant, built the same way as the other two constants but with literal
        ''' 119.
        ''' </summary>
        Private Sub GenerateNumericConstant(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            Dim numericConstant As Blocks.ShortStack.ShortStackNumericConstant = CType(node.Block, Blocks.ShortStack.ShortStackNumericConstant)
            If (generationMode = InstructionGenerationMode.WriteValue) Then
                ' In WriteValue mode only the input port writes, first pushing the index and then
                ' emitting PopDevice.
                If (numericConstant.InputInput Is port) Then
                    'Write the index of the object to write to.
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & numericConstant.Index & " to specify the index of the element to write.", New ShortStackDataParameter(numericConstant.Index)))
                    'Write the numeric constant
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the numeric constant", New LiteralParameter(CDbl(119), 1)))
                End If
            Else
                Select Case True
                    Case numericConstant.OutOutput Is port
                        ' Write the index of the object to read
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & numericConstant.Index & " to specify the index of the element to read.", New ShortStackDataParameter(numericConstant.Index)))
                        ' Read the numeric constant
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the numeric constant", New LiteralParameter(CDbl(119), 1)))

                    ' Pushes Index + 1 as data only; no read of the constant follows.
                    Case numericConstant.NumberOutput Is port
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & CStr(numericConstant.Index + 1) & " to specify the index of the element.", New ShortStackDataParameter(numericConstant.Index + 1)))

                End Select
            End If
        End Sub

        ''' <summary>
        ''' Handles the setpoint constant block, whose six input/output port pairs share one device
        ''' literal and are told apart only by the index of a child node in the setpoint resource.
        ''' </summary>
        Private Sub GenerateSetpointConstant(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            Dim setpointConstant As Blocks.ShortStack.ShortStackSetpointConstant = CType(node.Block, Blocks.ShortStack.ShortStackSetpointConstant)
            ' The block's resource is cast with CType, which yields Nothing when the resource is
            ' Nothing and throws InvalidCastException when it is a different type.
            Dim setpointConstantResource As Configuration.ShortStack.ShortStackSetpointConstantResource = CType(setpointConstant.IndexProperty.Resource, Configuration.ShortStack.ShortStackSetpointConstantResource)
            Dim index As Integer = 0
            Dim blockName As String = String.Empty
            Dim instructionCode As ShortStackInstructionCode
            Dim generationModeName As String = String.Empty
            If (setpointConstantResource Is Nothing) Then
                ' When no resource is set, an inactive resource of the same type is created with
                ' argument 0, so the lookups below still have an object to read from.
                setpointConstantResource = CType(node.Block.Project.ResourceManager.CreateInactiveResource(GetType(Configuration.ShortStack.ShortStackSetpointConstantResource), 0), Configuration.ShortStack.ShortStackSetpointConstantResource)
            End If
            ' Each case lists both the input and the output port of one setpoint, so the same
            ' lookup serves write and read. The index is the position of that setpoint's node in
            ' Setpoint.ValueNode.Nodes, and blockName is its NodeInfo.Name. If no case matches,
            ' index stays 0 and blockName stays empty, yet the two instructions are still emitted.
            Select Case True
                Case setpointConstant.OccupiedCoolInput Is port, setpointConstant.OccupiedCoolOutput Is port
                    index = setpointConstantResource.Setpoint.ValueNode.Nodes.IndexOf(setpointConstantResource.OccupiedCool)
                    blockName = setpointConstantResource.OccupiedCool.NodeInfo.Name
                Case setpointConstant.StandbyCoolInput Is port, setpointConstant.StandbyCoolOutput Is port
                    index = setpointConstantResource.Setpoint.ValueNode.Nodes.IndexOf(setpointConstantResource.StandbyCool)
                    blockName = setpointConstantResource.StandbyCool.NodeInfo.Name
                Case setpointConstant.UnoccupiedCoolInput Is port, setpointConstant.UnoccupiedCoolOutput Is port
                    index = setpointConstantResource.Setpoint.ValueNode.Nodes.IndexOf(setpointConstantResource.UnoccupiedCool)
                    blockName = setpointConstantResource.UnoccupiedCool.NodeInfo.Name
                Case setpointConstant.OccupiedHeatInput Is port, setpointConstant.OccupiedHeatOutput Is port
                    index = setpointConstantResource.Setpoint.ValueNode.Nodes.IndexOf(setpointConstantResource.OccupiedHeat)
                    blockName = setpointConstantResource.OccupiedHeat.NodeInfo.Name
                Case setpointConstant.StandbyHeatInput Is port, setpointConstant.StandbyHeatOutput Is port
                    index = setpointConstantResource.Setpoint.ValueNode.Nodes.IndexOf(setpointConstantResource.StandbyHeat)
                    blockName = setpointConstantResource.StandbyHeat.NodeInfo.Name
                Case setpointConstant.UnoccupiedHeatInput Is port, setpointConstant.UnoccupiedHeatOutput Is port
                    index = setpointConstantResource.Setpoint.ValueNode.Nodes.IndexOf(setpointConstantResource.UnoccupiedHeat)
                    blockName = setpointConstantResource.UnoccupiedHeat.NodeInfo.Name
            End Select
            ' The mode only chooses the verb for the descriptions and whether PopDevice or
            ' PushDevice is used; the index logic is the same for both.
            If (generationMode = InstructionGenerationMode.WriteValue) Then
                generationModeName = "Write"
                instructionCode = ShortStackInstructionCode.PopDevice
            Else
                generationModeName = "Read"
                instructionCode = ShortStackInstructionCode.PushDevice
            End If

            ' The description lowercases the verb; for a write at index 2 it reads "Push 2 to
            ' specify the index of the element to write".
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, String.Format("Push {0} to specify the index of the element to {1}", index, generationModeName.ToLower()), New ShortStackDataParameter(index)))
            ' Literal 122 is used for all six setpoints in both directions, so the pushed index is
            ' the only thing that tells them apart in the output.
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(instructionCode, String.Format("{0} the setpoint {1} constant", generationModeName, blockName), New LiteralParameter(CDbl(122), 1)))

        End Sub

    End Class
End Namespace
