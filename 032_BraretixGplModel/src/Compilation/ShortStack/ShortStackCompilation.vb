' Plugs ShortStack code generation into a stack-based compiler by handing it lookup tables and an
' instruction translator. The compiler given to the constructor is kept for the object's lifetime,
' and the generators append instructions to that compiler's Output. GetCompilationMethods maps
' block types to generator callbacks, and GetConnectionVerificationMethods maps block types to
' connection checks. GetInstruction turns generic instruction codes into ShortStack instructions.
' GenerateAdvancedMath is the handler shared by the math block family and emits a single opcode
' chosen from the block's runtime type.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Gpl.Info.ShortStack
Imports Braretix.Gpl.Info

Namespace Compilation.ShortStack
    Partial Public Class ShortStackCompilation

#Region "Private members"

        ''' <summary>
        ''' Holds the compiler passed to the constructor; generator handlers such as
        ''' GenerateAdvancedMath write into its Output, so it must be set before any handler runs.
        ''' </summary>
        Private m_Compiler As StackBased.StackBasedCodeCompiler

#End Region

#Region "Public properties"

        ''' <summary>
        ''' Gives callers the same compiler instance held in m_Compiler; there is no setter, so
        ''' outside code cannot swap it after construction.
        ''' </summary>
        Public ReadOnly Property Compiler As StackBased.StackBasedCodeCompiler
            Get
                ' Returns Nothing if the constructor was given Nothing, since no default is
                ' substituted.
                Return Me.m_Compiler
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Takes the compiler that generated code will be written to; no check is made, so passing
        ''' Nothing defers the failure to the first handler that dereferences m_Compiler.Output.
        ''' </summary>
        Public Sub New(stackCompiler As StackBased.StackBasedCodeCompiler)
            ' Stored as given; a handler later reads Output from this instance rather than from
            ' the compiler argument it receives.
            m_Compiler = stackCompiler
        End Sub

#End Region

#Region "Public methods"

        ''' <summary>
        ''' Builds a fresh dictionary on every call, so a caller that adds or removes entries does
        ''' not affect later callers. Keys are exact Type objects, so a lookup with a block's own
        ''' GetType() finds an entry only for these listed types, not for subclasses of them.
        ''' Several keys share one handler: the nine math types all go to GenerateAdvancedMath, the
        ''' ten psychrometric types to GeneratePsychrometric, and the three generic value and three
        ''' generic constant types each to one shared handler, so those handlers must branch on the
        ''' block type themselves.
        ''' </summary>
        Public Function GetCompilationMethods() As Dictionary(Of Type, BlockCompilationCallback)
            ' The From initializer calls Add for each pair, so listing the same type twice throws
            ' ArgumentException when this method runs. A new math type mapped to
            ' GenerateAdvancedMath also needs its own Case there, or that handler silently emits
            ' nothing for it.
            Return New Dictionary(Of Type, BlockCompilationCallback) From {
                {GetType(Power), New BlockCompilationCallback(AddressOf GenerateAdvancedMath)},
                {GetType(NaturalLog), New BlockCompilationCallback(AddressOf GenerateAdvancedMath)},
                {GetType(Log), New BlockCompilationCallback(AddressOf GenerateAdvancedMath)},
                {GetType(Sine), New BlockCompilationCallback(AddressOf GenerateAdvancedMath)},
                {GetType(Cosine), New BlockCompilationCallback(AddressOf GenerateAdvancedMath)},
                {GetType(Tangent), New BlockCompilationCallback(AddressOf GenerateAdvancedMath)},
                {GetType(ArcSine), New BlockCompilationCallback(AddressOf GenerateAdvancedMath)},
                {GetType(ArcCosine), New BlockCompilationCallback(AddressOf GenerateAdvancedMath)},
                {GetType(ArcTangent), New BlockCompilationCallback(AddressOf GenerateAdvancedMath)},
                {GetType(RelativeHumidity), New BlockCompilationCallback(AddressOf GeneratePsychrometric)},
                {GetType(AbsoluteHumidity), New BlockCompilationCallback(AddressOf GeneratePsychrometric)},
                {GetType(HumidityRatio), New BlockCompilationCallback(AddressOf GeneratePsychrometric)},
                {GetType(AirDensity), New BlockCompilationCallback(AddressOf GeneratePsychrometric)},
                {GetType(SaturationVaporPressure), New BlockCompilationCallback(AddressOf GeneratePsychrometric)},
                {GetType(ActualVaporPressure), New BlockCompilationCallback(AddressOf GeneratePsychrometric)},
                {GetType(HeatIndex), New BlockCompilationCallback(AddressOf GeneratePsychrometric)},
                {GetType(DewPoint2), New BlockCompilationCallback(AddressOf GeneratePsychrometric)},
                {GetType(WetBulb2), New BlockCompilationCallback(AddressOf GeneratePsychrometric)},
                {GetType(Enthalpy2), New BlockCompilationCallback(AddressOf GeneratePsychrometric)},
                {GetType(ShortStackHardwareInput), New BlockCompilationCallback(AddressOf GenerateHardwareInput)},
                {GetType(ShortStackHardwareOutput), New BlockCompilationCallback(AddressOf GenerateHardwareOutput)},
                {GetType(ShortStackFloatingOutput), New BlockCompilationCallback(AddressOf GenerateFloatingOutput)},
                {GetType(GenericShortStackHardwareInput), New BlockCompilationCallback(AddressOf GenerateGenericHardwareInput)},
                {GetType(GenericShortStackHardwareOutput), New BlockCompilationCallback(AddressOf GenerateGenericHardwareOutput)},
                {GetType(GenericShortStackFloatingOutput), New BlockCompilationCallback(AddressOf GenerateGenericFloatingOutput)},
                {GetType(ShortStackLcdScreen), New BlockCompilationCallback(AddressOf GenerateLcdScreen)},
                {GetType(ShortStackWirelessModule), New BlockCompilationCallback(AddressOf GenerateWirelessModule)},
                {GetType(ShortStackGenericExtension), New BlockCompilationCallback(AddressOf GenerateGenericExtension)},
                {GetType(ShortStackSmartVueModule), New BlockCompilationCallback(AddressOf GenerateSmartVueModule)},
                {GetType(ShortStackSmartVueCondition), New BlockCompilationCallback(AddressOf GenerateSmartVueCondition)},
                {GetType(ShortStackSmartVueConditionSelector), New BlockCompilationCallback(AddressOf GenerateSmartVueConditionSelector)},
                {GetType(ShortStackSmartVueRegister), New BlockCompilationCallback(AddressOf GenerateSmartVueRegister)},
                {GetType(ShortStackSmartVueRegisterSelector), New BlockCompilationCallback(AddressOf GenerateSmartVueRegisterSelector)},
                {GetType(InternalTimer), New BlockCompilationCallback(AddressOf GenerateInternalTimer)},
                {GetType(GenericInternalTimer), New BlockCompilationCallback(AddressOf GenerateGenericInternalTimer)},
                {GetType(ShortStackRealTimeClock), New BlockCompilationCallback(AddressOf GenerateRealTimeClock)},
                {GetType(ShortStackTimer), New BlockCompilationCallback(AddressOf GenerateTimer)},
                {GetType(GenericShortStackTimer), New BlockCompilationCallback(AddressOf GenerateGenericTimer)},
                {GetType(ShortStackCalendar), New BlockCompilationCallback(AddressOf GenerateCalendar)},
                {GetType(ShortStackSchedule), New BlockCompilationCallback(AddressOf GenerateSchedule)},
                {GetType(ShortStackPidLoop), New BlockCompilationCallback(AddressOf GeneratePidLoop)},
                {GetType(GenericShortStackPidLoop), New BlockCompilationCallback(AddressOf GenerateGenericPidLoop)},
                {GetType(ShortStackBooleanValue), New BlockCompilationCallback(AddressOf GenerateBooleanValue)},
                {GetType(ShortStackEnumValue), New BlockCompilationCallback(AddressOf GenerateEnumValue)},
                {GetType(ShortStackNumericValue), New BlockCompilationCallback(AddressOf GenerateNumericValue)},
                {GetType(GenericShortStackBooleanValue), New BlockCompilationCallback(AddressOf GenerateGenericValueObject)},
                {GetType(GenericShortStackEnumValue), New BlockCompilationCallback(AddressOf GenerateGenericValueObject)},
                {GetType(GenericShortStackNumericValue), New BlockCompilationCallback(AddressOf GenerateGenericValueObject)},
                {GetType(ShortStackBooleanConstant), New BlockCompilationCallback(AddressOf GenerateBooleanConstant)},
                {GetType(ShortStackEnumConstant), New BlockCompilationCallback(AddressOf GenerateEnumConstant)},
                {GetType(ShortStackNumericConstant), New BlockCompilationCallback(AddressOf GenerateNumericConstant)},
                {GetType(ShortStackSetpointConstant), New BlockCompilationCallback(AddressOf GenerateSetpointConstant)},
                {GetType(GenericShortStackBooleanConstant), New BlockCompilationCallback(AddressOf GenerateGenericConstantObject)},
                {GetType(GenericShortStackEnumConstant), New BlockCompilationCallback(AddressOf GenerateGenericConstantObject)},
                {GetType(GenericShortStackNumericConstant), New BlockCompilationCallback(AddressOf GenerateGenericConstantObject)},
                {GetType(ShortStackNetworkVariableInput), New BlockCompilationCallback(AddressOf GenerateNetworkVariableInput)},
                {GetType(ShortStackNetworkVariableOutput), New BlockCompilationCallback(AddressOf GenerateNetworkVariableOutput)},
                {GetType(GenericShortStackNetworkVariableInput), New BlockCompilationCallback(AddressOf GenerateGenericNetworkVariableInput)},
                {GetType(GenericShortStackNetworkVariableOutput), New BlockCompilationCallback(AddressOf GenerateGenericNetworkVariableOutput)},
                {GetType(InternalVariable), New BlockCompilationCallback(AddressOf GenerateInternalVariable)},
                {GetType(GenericMemoryElementReader), New BlockCompilationCallback(AddressOf GenerateGenericValueReader)},
                {GetType(GenericMemoryElementWriter), New BlockCompilationCallback(AddressOf GenerateGenericValueWriter)},
                {GetType(GenericNetworkVariableMemoryElementReader), New BlockCompilationCallback(AddressOf GenerateGenericNetworkVariableValueReader)},
                {GetType(GenericNetworkVariableMemoryElementWriter), New BlockCompilationCallback(AddressOf GenerateGenericNetworkVariableValueWriter)},
                {GetType(ShortStackSpaceComfortController), New BlockCompilationCallback(AddressOf GenerateSpaceComfortController)},
                {GetType(ShortStackGenericLonMarkObject), New BlockCompilationCallback(AddressOf GenerateGenericLonMarkObject)},
                {GetType(ShortStackDiffPressure), New BlockCompilationCallback(AddressOf GenerateDiffPressure)},
                {GetType(ShortStackInternalActuator), New BlockCompilationCallback(AddressOf GenerateInternalActuator)},
                {GetType(IsNull), New BlockCompilationCallback(AddressOf GenerateIsNull)},
                {GetType(ShortStackDeviceInfo), New BlockCompilationCallback(AddressOf GenerateDeviceInfo)},
                {GetType(ShortStackLightSunblindModuleInput), New BlockCompilationCallback(AddressOf GenerateLightSunblindInput)},
                {GetType(ShortStackLightOutput), New BlockCompilationCallback(AddressOf GenerateLightOutput)},
                {GetType(ShortStackSunblindOutput), New BlockCompilationCallback(AddressOf GenerateSunblindOutput)},
                {GetType(ShortStackSmartButton), New BlockCompilationCallback(AddressOf GenerateSmartButton)},
                {GetType(ShortStackMultiSensor), New BlockCompilationCallback(AddressOf GenerateMultiSensor)},
                {GetType(DynamicAssemblyLoader), New BlockCompilationCallback(AddressOf GenerateDynamicAssemblyLoader)}
            }
        End Function

        ''' <summary>
        ''' Like GetCompilationMethods, returns a new dictionary each call, here with connection
        ''' checks for just two block types: light output and sunblind output. Types absent from
        ''' this table get no entry in the lookup.
        ''' </summary>
        Public Function GetConnectionVerificationMethods() As Dictionary(Of Type, BlockConnectionVerificationCallback)
            ' Keys are exact types, and a duplicate key would make the initializer's Add throw
            ' ArgumentException.
            Return New Dictionary(Of Type, BlockConnectionVerificationCallback) From {
                {GetType(ShortStackLightOutput), New BlockConnectionVerificationCallback(AddressOf VerifyLightOutput)},
                {GetType(ShortStackSunblindOutput), New BlockConnectionVerificationCallback(AddressOf VerifySunblindOutput)}
            }
        End Function

        ''' <summary>
        ''' Maps each supported generic code to the ShortStack code of the same name, creating a new
        ''' ShortStackInstruction on every call, so callers never share an instruction object. For
        ''' example, GetInstruction(InstructionCode.Push) yields a new instruction built from
        ''' ShortStackInstructionCode.Push. Being Shared, it needs no compiler instance. The math
        ''' opcodes emitted by GenerateAdvancedMath are not produced here; that handler builds them
        ''' directly.
        ''' </summary>
        Public Shared Function GetInstruction(code As InstructionCode) As Instruction
            ' Every Case assigns result and Case Else throws, so result is always set by the time
            ' of the Return.
            Dim result As Instruction
            ' Adding a member to InstructionCode without a Case here makes this method throw for
            ' it at compile time of the user's program, not at build time.
            Select Case code
                Case InstructionCode.Push
                    result = New ShortStackInstruction(ShortStackInstructionCode.Push)
                Case InstructionCode.Exchange
                    result = New ShortStackInstruction(ShortStackInstructionCode.Exchange)
                Case InstructionCode.Move
                    result = New ShortStackInstruction(ShortStackInstructionCode.Move)
                Case InstructionCode.PushReverse
                    result = New ShortStackInstruction(ShortStackInstructionCode.PushReverse)
                Case InstructionCode.ReadResetPersistentValueFlag
                    result = New ShortStackInstruction(ShortStackInstructionCode.ReadResetPersistentValueFlag)
                Case InstructionCode.WritePersistentData
                    result = New ShortStackInstruction(ShortStackInstructionCode.WritePersistentData)
                ' The three branch codes map one to one, like the rest; this method only picks the
                ' opcode and creates the instruction.
                Case InstructionCode.Branch
                    result = New ShortStackInstruction(ShortStackInstructionCode.Branch)
                Case InstructionCode.BranchNotZero
                    result = New ShortStackInstruction(ShortStackInstructionCode.BranchNotZero)
                Case InstructionCode.BranchZero
                    result = New ShortStackInstruction(ShortStackInstructionCode.BranchZero)
                Case InstructionCode.Drop
                    result = New ShortStackInstruction(ShortStackInstructionCode.Drop)
                Case InstructionCode.DropCount
                    result = New ShortStackInstruction(ShortStackInstructionCode.DropCount)
                Case InstructionCode.PushData
                    result = New ShortStackInstruction(ShortStackInstructionCode.PushData)
                Case InstructionCode.PopReverse
                    result = New ShortStackInstruction(ShortStackInstructionCode.PopReverse)
                Case InstructionCode.ReadPersistentData
                    result = New ShortStackInstruction(ShortStackInstructionCode.ReadPersistentData)
                Case InstructionCode.NoOperation
                    result = New ShortStackInstruction(ShortStackInstructionCode.NoOperation)
                Case InstructionCode.Addition
                    result = New ShortStackInstruction(ShortStackInstructionCode.Addition)
                Case InstructionCode.Subtraction
                    result = New ShortStackInstruction(ShortStackInstructionCode.Subtraction)
                Case InstructionCode.Multiplication
                    result = New ShortStackInstruction(ShortStackInstructionCode.Multiplication)
                Case InstructionCode.MulDiv
                    result = New ShortStackInstruction(ShortStackInstructionCode.MulDiv)
                Case InstructionCode.Division
                    result = New ShortStackInstruction(ShortStackInstructionCode.Division)
                Case InstructionCode.SquareRoot
                    result = New ShortStackInstruction(ShortStackInstructionCode.SquareRoot)
                Case InstructionCode.Absolute
                    result = New ShortStackInstruction(ShortStackInstructionCode.Absolute)
                Case InstructionCode.Equal
                    result = New ShortStackInstruction(ShortStackInstructionCode.Equal)
                Case InstructionCode.Minimum
                    result = New ShortStackInstruction(ShortStackInstructionCode.Minimum)
                Case InstructionCode.Maximum
                    result = New ShortStackInstruction(ShortStackInstructionCode.Maximum)
                Case InstructionCode.Average
                    result = New ShortStackInstruction(ShortStackInstructionCode.Average)
                Case InstructionCode.Limit
                    result = New ShortStackInstruction(ShortStackInstructionCode.Limit)
                Case InstructionCode.Linear
                    result = New ShortStackInstruction(ShortStackInstructionCode.Linear)
                Case InstructionCode.Modulus
                    result = New ShortStackInstruction(ShortStackInstructionCode.Modulus)
                ' And, Or, Not and Xor are Visual Basic keywords, so both enum members are written
                ' in brackets to be usable as identifiers.
                Case InstructionCode.[And]
                    result = New ShortStackInstruction(ShortStackInstructionCode.[And])
                Case InstructionCode.[Or]
                    result = New ShortStackInstruction(ShortStackInstructionCode.[Or])
                Case InstructionCode.BitwiseAnd
                    result = New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd)
                Case InstructionCode.BitwiseOr
                    result = New ShortStackInstruction(ShortStackInstructionCode.BitwiseOr)
                Case InstructionCode.BitShiftLeft
                    result = New ShortStackInstruction(ShortStackInstructionCode.BitShiftLeft)
                Case InstructionCode.BitShiftRight
                    result = New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight)
                Case InstructionCode.[Not]
                    result = New ShortStackInstruction(ShortStackInstructionCode.[Not])
                Case InstructionCode.[Xor]
                    result = New ShortStackInstruction(ShortStackInstructionCode.[Xor])
                Case InstructionCode.NotEqual
                    result = New ShortStackInstruction(ShortStackInstructionCode.NotEqual)
                Case InstructionCode.LessThan
                    result = New ShortStackInstruction(ShortStackInstructionCode.LessThan)
                Case InstructionCode.LessOrEqual
                    result = New ShortStackInstruction(ShortStackInstructionCode.LessOrEqual)
                Case InstructionCode.GreaterThan
                    result = New ShortStackInstruction(ShortStackInstructionCode.GreaterThan)
                Case InstructionCode.GreaterOrEqual
                    result = New ShortStackInstruction(ShortStackInstructionCode.GreaterOrEqual)
                Case InstructionCode.Switch
                    result = New ShortStackInstruction(ShortStackInstructionCode.Switch)
                Case InstructionCode.SendDebugMessage
                    result = New ShortStackInstruction(ShortStackInstructionCode.SendDebugMessage)
                ' Reached for any InstructionCode value with no Case above, including a numeric
                ' value that matches no named member.
                Case Else
                    ' The {0} placeholder formats the enum through ToString, giving the member
                    ' name, or the bare number when the value has no named member.
                    Throw New NotImplementedException(String.Format("Instruction code {0} is not implemented.", code))
            End Select
            ' Returns the instruction created in the matching Case; no caching is done, so two
            ' calls with the same code give two distinct objects.
            Return result
        End Function

#End Region

#Region "Private methods"

        ''' <summary>
        ''' Registered in GetCompilationMethods for the nine math block types, and selects one
        ''' opcode from the runtime type of node.Block. Only InstructionGenerationMode.ReadValue
        ''' produces output; in every other mode the call returns having emitted nothing. The
        ''' instruction goes to the Output of the compiler stored at construction, not to the
        ''' stackCompiler argument, and the port argument does not influence the result.
        ''' </summary>
        Private Sub GenerateAdvancedMath(stackCompiler As StackBased.StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' Any generation mode other than ReadValue skips the whole Select, so no instruction
            ' is added for those modes.
            If generationMode = InstructionGenerationMode.ReadValue Then
                ' Select Case True runs the first Case whose TypeOf test is True, so if one of
                ' these block types ever derived from another listed above it, the earlier Case
                ' would win. A block that matches none of the tests falls through without an error
                ' and without an instruction.
                Select Case True
                    Case TypeOf node.Block Is Power
                        ' Power block: appends the ShortStack Power opcode to m_Compiler.Output;
                        ' each branch below follows the same pattern with its own opcode.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.Power))
                    Case TypeOf node.Block Is NaturalLog
                        ' Natural logarithm and base logarithm map to separate opcodes, NaturalLog
                        ' here and Log in the next branch.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.NaturalLog))
                    Case TypeOf node.Block Is Log
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.Log))
                    Case TypeOf node.Block Is Sine
                        ' The trigonometric blocks each emit exactly one instruction with no extra
                        ' conversion instructions added here.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.Sine))
                    Case TypeOf node.Block Is Cosine
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.Cosine))
                    Case TypeOf node.Block Is Tangent
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.Tangent))
                    Case TypeOf node.Block Is ArcSine
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.ArcSine))
                    Case TypeOf node.Block Is ArcCosine
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.ArcCosine))
                    Case TypeOf node.Block Is ArcTangent
                        ' ArcTangent is the last tested type; a new math block type registered for
                        ' this handler needs its own Case after this point or it produces no code.
                        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.ArcTangent))
                End Select
            End If
        End Sub

#End Region

    End Class
End Namespace
