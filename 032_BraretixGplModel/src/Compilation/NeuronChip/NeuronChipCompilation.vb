' Turns graphical program blocks into Neuron-Chip stack-machine instructions for a stack-based
' compiler. GetCompilationMethods gives the compiler a table from block type to a generator
' callback. The compiler then calls a generator with a node, a port and a generation mode, and the
' generator appends instructions to the shared compiler's Output: to the code section, and for
' persisted values also to the initialization section. In ReadValue mode a generator leaves the
' port's value on the stack; in WriteValue mode it emits instructions that store or act on the
' value already there. The shared GetInstruction maps generic instruction codes one-to-one onto
' Neuron-Chip codes, and device selectors are often built by OR-ing flag bits into a block index.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Shared.Tools

Namespace Compilation.NeuronChip
    ''' <summary>
    ''' Holds one compiler and exposes its private generators only through the delegate table. Every
    ''' generator writes through m_Compiler, so all instructions for one compilation land in that
    ''' compiler's Output in the order the compiler asks for blocks and ports.
    ''' </summary>
    Public Class NeuronChipCompilation

#Region "Private members"
        ''' <summary>
        ''' The compiler whose Output receives every generated instruction, and whose
        ''' CreateDataParameter, CreateStackPointerParameter, CreateBranchInstruction, compilation
        ''' state and Platform the generators rely on. It is set once by the constructor and never
        ''' replaced.
        ''' </summary>
        Private m_Compiler As StackBasedCodeCompiler


#End Region

#Region "Public properties"

        ''' <summary>
        ''' Gets the underlying code compiler
        ''' </summary>
        Public ReadOnly Property Compiler As StackBasedCodeCompiler
            Get
                Return m_Compiler
            End Get
        End Property
#End Region

#Region "Ctor(s)"

        ''' <summary>
        ''' No null check is made here; a Nothing compiler only fails later, when a generator first
        ''' reaches m_Compiler.Output.
        ''' </summary>
        Public Sub New(compiler As StackBasedCodeCompiler)
            m_Compiler = compiler
        End Sub

#End Region

#Region "Public methods"

        ''' <summary>
        ''' Creates the dictionary of delegates dedicated to block compilation
        ''' </summary>
        ''' <returns>The dictionary of delegates dedicated to block compilation</returns>
        Public Function GetCompilationMethods() As Dictionary(Of Type, BlockCompilationCallback)

            ' Each entry binds an instance method with AddressOf, so the delegates carry this
            ' object and its m_Compiler with them. GlobalConstantNumeric and GlobalConstantEnum
            ' share GenerateGlobalConstant, and VariableNumeric and VariableEnum share
            ' GenerateVariable; those two methods tell the subtypes apart themselves. A new block
            ' type gets no code from this class until it is added here. Every callback here
            ' ignores its compiler argument and writes through m_Compiler instead.
            Return New Dictionary(Of Type, BlockCompilationCallback) From
            {
                {GetType(DualPid), AddressOf GeneratePid},
                {GetType(PidLoop), AddressOf GenerateSinglePid},
                {GetType(GlobalConstantNumeric), AddressOf GenerateGlobalConstant},
                {GetType(GlobalConstantEnum), AddressOf GenerateGlobalConstant},
                {GetType(VariableNumeric), AddressOf GenerateVariable},
                {GetType(VariableEnum), AddressOf GenerateVariable},
                {GetType(NetworkVariableInputInternal), AddressOf GenerateNetworkVariableInput},
                {GetType(NetworkVariableOutputInternal), AddressOf GenerateNetworkVariableOutput},
                {GetType(HardwareOutput), AddressOf GenerateHardwareOutput},
                {GetType(HardwareInput), AddressOf GenerateHardwareInput},
                {GetType(WirelessInput), AddressOf GenerateWirelessInput},
                {GetType(SmartSensorInput), AddressOf GenerateSmartSensorInput},
                {GetType(SmartSensorOutput), AddressOf GenerateSmartSensorOutput},
                {GetType(FloatingOutput), AddressOf GenerateFloatingOutput},
                {GetType(VavLedOutput), AddressOf GenerateVavLedOutput},
                {GetType(InternalTimer), AddressOf GenerateInternalTimer},
                {GetType(Timer), AddressOf GenerateTimer},
                {GetType(Schedule), AddressOf GenerateSchedule},
                {GetType(RealTimeClock), AddressOf GenerateRealTimeClock},
                {GetType(CodeScanTime), AddressOf GenerateCodeScanTime},
                {GetType(DamperControl), AddressOf GenerateDamperControl},
                {GetType(PressureSensor), AddressOf GeneratePressureSensor},
                {GetType(FlowSensorInternal), AddressOf GenerateFlowSensor},
                {GetType(DewPointInternal), AddressOf GenerateDewPoint},
                {GetType(WetBulbInternal), AddressOf GenerateWetBulb}
        }
        End Function

#End Region

        ''' <summary>
        ''' Creates a Neuron-Chip instruction from its code.
        ''' </summary>
        ''' <param name="code">The instruction code.</param>
        ''' <returns>The instruction corresponding to the supplied instruction code.</returns>
        Public Shared Function GetInstruction(code As InstructionCode) As Instruction

            ' The mapping is purely by name: each generic code yields a fresh
            ' NeuronChipInstruction with the Neuron-Chip code of the same name and no parameters
            ' or description. Callers that need parameters, such as jump targets or data, must
            ' build or fill the instruction another way. A new instance is returned on every call,
            ' so results can be held and reordered independently.
            Select Case code

                Case InstructionCode.Addition
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.Addition)

                Case InstructionCode.And
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.And)

                Case InstructionCode.Average
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.Average)

                Case InstructionCode.BitShiftLeft
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.BitShiftLeft)

                Case InstructionCode.BitShiftRight
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.BitShiftRight)

                Case InstructionCode.BitwiseAnd
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.BitwiseAnd)

                Case InstructionCode.BitwiseOr
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.BitwiseOr)

                Case InstructionCode.Branch
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.Branch)

                Case InstructionCode.BranchNotZero
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.BranchNotZero)

                Case InstructionCode.BranchZero
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.BranchZero)

                Case InstructionCode.Division
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.Division)

                Case InstructionCode.Drop
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.Drop)

                Case InstructionCode.DropCount
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.DropCount)

                Case InstructionCode.Equal
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.Equal)

                Case InstructionCode.Exchange
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.Exchange)

                Case InstructionCode.GreaterOrEqual
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.GreaterOrEqual)

                Case InstructionCode.GreaterThan
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.GreaterThan)

                Case InstructionCode.LessOrEqual
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.LessOrEqual)

                Case InstructionCode.LessThan
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.LessThan)

                Case InstructionCode.Limit
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.Limit)

                Case InstructionCode.Linear
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.Linear)

                Case InstructionCode.Maximum
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.Maximum)

                Case InstructionCode.Minimum
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.Minimum)

                Case InstructionCode.Modulus
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.Modulus)

                Case InstructionCode.Move
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.Move)

                Case InstructionCode.Multiplication
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.Multiplication)

                Case InstructionCode.MulDiv
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.MulDiv)

                Case InstructionCode.Not
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.Not)

                Case InstructionCode.NotEqual
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.NotEqual)

                Case InstructionCode.Absolute
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.Absolute)

                Case InstructionCode.NoOperation
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.NoOperation)

                Case InstructionCode.Or
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.Or)

                Case InstructionCode.PopReverse
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.PopReverse)

                Case InstructionCode.Push
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.Push)

                Case InstructionCode.PushData
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.PushData)

                Case InstructionCode.PushReverse
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.PushReverse)

                Case InstructionCode.ReadResetPersistentValueFlag
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.ReadResetPersistentValueFlag)

                Case InstructionCode.ReadPersistentData
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.ReadPersistentData)

                Case InstructionCode.SquareRoot
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.SquareRoot)

                Case InstructionCode.Subtraction
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.Subtraction)

                Case InstructionCode.Switch
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.Switch)

                Case InstructionCode.WritePersistentData
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.WritePersistentData)

                Case InstructionCode.Xor
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.Xor)

                Case InstructionCode.SendDebugMessage
                    Return New NeuronChipInstruction(NeuronChipInstructionCode.SendDebugMessage)

                ' Any generic code without a case above, including one added to InstructionCode
                ' later, throws here rather than emitting a placeholder. A new generic instruction
                ' therefore needs a matching case before it can be used by this target.
                Case Else
                    Throw New NotImplementedException($"Instruction code {code} is not implemented.")

            End Select
        End Function

        ''' <summary>
        ''' Generates the instructions related to the PID
        ''' </summary>
        ''' <param name="compiler">The compiler to use</param>
        ''' <param name="node">The node to compile</param>
        ''' <param name="generationMode">The instruction generation mode (push / pop)</param>
        Private Sub GeneratePid(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)

            ' The implicit conversion from node.Block throws InvalidCastException if the node does
            ' not hold a DualPid; the delegate table only routes DualPid blocks here.
            Dim pid As DualPid = node.Block

            ' Any mode other than WriteValue falls to the Else branch and is treated as a read. In
            ' both branches a port that matches none of the listed ones emits nothing.
            If generationMode = InstructionGenerationMode.WriteValue Then

                ' The PID input is written by popping TOS into the Pid device slot selected by the
                ' PID's index. Both literal parameters are one byte wide.
                If port Is pid.InputInput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PopDevice, $"Write the input of the PID #{pid.Index}",
                                                                                   New LiteralParameter(CInt(NeuronChipProjectType.Pid), 1),
                                                                                   New LiteralParameter(pid.Index, 1)))
                ElseIf port Is pid.HighSetpointInput Then
                    ' High and low output limits share one PidOutputLimit device and are told
                    ' apart by bit 6 of the selector. For PID #3 the high limit uses 3 Or 64 = 67
                    ' and the low limit uses plain 3. The reads further down use the same
                    ' selectors, so a write and its read-back stay paired.
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PopDevice, $"Write the High Setpoint of the PID #{pid.Index}",
                                                                                   New LiteralParameter(CInt(NeuronChipProjectType.PidOutputLimit), 1),
                                                                                   New LiteralParameter(pid.Index Or (1 << 6), 1)))
                ElseIf port Is pid.LowSetpointInput Then
                    ' The low limit uses the plain index, so it is the counterpart of the bit-6
                    ' selector above.
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PopDevice, $"Write the Low Setpoint of the PID #{pid.Index}",
                                                                                   New LiteralParameter(CInt(NeuronChipProjectType.PidOutputLimit), 1),
                                                                                   New LiteralParameter(pid.Index, 1)))
                ElseIf port Is pid.EnabledInput Then
                    ' Enabling or disabling is done with ResetResource on the Pid device and the
                    ' same index as the input write, rather than with a pop. The Pid device is
                    ' thus reached by two different opcodes depending on the port.
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.ResetResource, $"Enable/Disable PID #{pid.Index}",
                                                                                   New LiteralParameter(CInt(NeuronChipProjectType.Pid), 1),
                                                                                   New LiteralParameter(pid.Index, 1)))
                End If
            Else
                ' Reads mirror the writes: the low value comes from the plain-index PidOutputLimit
                ' slot and the high value from the index with bit 6 set. Input and enable ports
                ' have no read form here and emit nothing.
                If port Is pid.LowValueOutput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Read Low Value of PID #{pid.Index}",
                                                                                   New LiteralParameter(CInt(NeuronChipProjectType.PidOutputLimit), 1),
                                                                                   New LiteralParameter(pid.Index, 1)))
                ElseIf port Is pid.HighValueOutput Then
                    ' For PID #5 this pushes from selector 5 Or 64 = 69, the same slot the
                    ' high-setpoint write pops into.
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Read High Value of PID #{pid.Index}",
                                                                                   New LiteralParameter(CInt(NeuronChipProjectType.PidOutputLimit), 1),
                                                                                   New LiteralParameter(pid.Index Or (1 << 6), 1)))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Generates code for a single-limit PID whose one HighSetpoint input is mapped onto either
        ''' the high or the low output limit, depending on whether the configured PID is reversed.
        ''' The other limit is pinned to the extreme of the range, so the device behaves as though
        ''' it had one limit only. Reads of HighValueOutput follow the same choice, so a value
        ''' written through HighSetpointInput is read back from the slot it went into.
        ''' </summary>
        Private Sub GenerateSinglePid(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)

            Dim pid As PidLoop = node.Block

            ' The block's index resource must be a NeuronChipPid. Another type makes CType throw
            ' InvalidCastException, and Nothing converts to Nothing, which then fails on the
            ' .Reversed access below. The configuration is read on every call, whatever the port
            ' or mode.
            Dim pidNeuronChip As NeuronChipPid = CType(pid.IndexProperty.Resource, NeuronChipPid)
            ' The reversed flag is a LON configuration property whose Value is taken as an Integer
            ' and compared with NeuronChipPid.PidType.Reversed below. Any other value, not only a
            ' specific "direct" one, takes the non-reversed branches.
            Dim pidType As Integer = CType(pidNeuronChip.Reversed, Braretix.Network.Data.Lon.ConfigurationProperty).Value

            If generationMode = InstructionGenerationMode.WriteValue Then

                If port Is pid.InputInput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PopDevice, $"Write the input of the PID #{pid.Index}",
                                                                                   New LiteralParameter(CInt(NeuronChipProjectType.Pid), 1),
                                                                                   New LiteralParameter(pid.Index, 1)))
                ElseIf port Is pid.HighSetpointInput Then
                    ' Reversed case. The setpoint on TOS is first popped into the low-limit slot
                    ' (plain index). Then the high limit is forced to the top of the range by
                    ' pushing a constant and popping it into the bit-6 slot. The order matters:
                    ' the setpoint must be consumed before the constant is pushed, or the constant
                    ' would land in the low limit.
                    If pidType = NeuronChipPid.PidType.Reversed Then
                        m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PopDevice, $"Write the Low Setpoint of the PID #{pid.Index}",
                                                                               New LiteralParameter(CInt(NeuronChipProjectType.PidOutputLimit), 1),
                                                                               New LiteralParameter(pid.Index, 1)))

                        ' The data parameter is 2^15 * 0.01 = 327.68. The 0.01 factor matches how
                        ' other constants in this class are scaled before CreateDataParameter, and
                        ' 2^15 is the top of a signed 16-bit range.
                        m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushData, "Put the highest value into TOS",
                                                                              m_Compiler.CreateDataParameter(2 ^ 15 * 0.01)))

                        m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PopDevice, $"Write the High Setpoint of the PID #{pid.Index}",
                                                                               New LiteralParameter(CInt(NeuronChipProjectType.PidOutputLimit), 1),
                                                                               New LiteralParameter(pid.Index Or (1 << 6), 1)))
                    Else
                        ' Non-reversed case, mirror of the branch above. The setpoint goes to the
                        ' high-limit slot (index Or 64), and the low limit is then pinned to the
                        ' bottom of the range.
                        m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PopDevice, $"Write the High Setpoint of the PID #{pid.Index}",
                                                                               New LiteralParameter(CInt(NeuronChipProjectType.PidOutputLimit), 1),
                                                                               New LiteralParameter(pid.Index Or (1 << 6), 1)))

                        ' VB applies ^ before unary minus, so -2^15 * 0.01 evaluates as -(32768) *
                        ' 0.01 = -327.68, the negative counterpart of the reversed branch's
                        ' constant.
                        m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushData, "Put the lowest value into TOS",
                                                                              m_Compiler.CreateDataParameter(-2 ^ 15 * 0.01)))

                        m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PopDevice, $"Write the Low Setpoint of the PID #{pid.Index}",
                                                                               New LiteralParameter(CInt(NeuronChipProjectType.PidOutputLimit), 1),
                                                                               New LiteralParameter(pid.Index, 1)))
                    End If
                ElseIf port Is pid.EnabledInput Then
                    ' Enable and disable is emitted exactly as for the dual PID: ResetResource on
                    ' the Pid device with the plain index.
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.ResetResource, $"Enable/Disable PID #{pid.Index}",
                                                                                   New LiteralParameter(CInt(NeuronChipProjectType.Pid), 1),
                                                                                   New LiteralParameter(pid.Index, 1)))
                End If
            Else
                If port Is pid.HighValueOutput Then
                    ' HighValueOutput reads whichever limit slot the setpoint was written to. A
                    ' reversed PID #2 reads selector 2, a non-reversed one reads 2 Or 64 = 66.
                    ' Other output ports emit nothing for this block.
                    If pidType = NeuronChipPid.PidType.Reversed Then
                        m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Read Low Value of PID #{pid.Index}",
                                                                                       New LiteralParameter(CInt(NeuronChipProjectType.PidOutputLimit), 1),
                                                                                       New LiteralParameter(pid.Index, 1)))
                    Else
                        m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Read High Value of PID #{pid.Index}",
                                                                                       New LiteralParameter(CInt(NeuronChipProjectType.PidOutputLimit), 1),
                                                                                       New LiteralParameter(pid.Index Or (1 << 6), 1)))
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Only a read produces code, a single parameterless DewPoint instruction. A write, or any
        ''' port, in another mode emits nothing. No index is passed, so the instruction does not
        ''' distinguish between several dew-point blocks.
        ''' </summary>
        Private Sub GenerateDewPoint(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.DewPoint))
            End If
        End Sub
        ''' <summary>
        ''' Same shape as GenerateDewPoint: one parameterless WetBulb instruction on read and
        ''' nothing for a write.
        ''' </summary>
        Private Sub GenerateWetBulb(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.WetBulb))
            End If
        End Sub
        ''' <summary>
        ''' Generates the instructions related to the global constant
        ''' </summary>
        ''' <param name="compiler">The compiler to use</param>
        ''' <param name="node">The node to compile</param>
        ''' <param name="generationMode">The instruction generation mode (push / pop)</param>
        Private Sub GenerateGlobalConstant(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' The mode and port are not consulted, so a constant always pushes its value, whatever
            ' the compiler asks for.
            Dim constant As GlobalConstant = node.Block
            ' Numeric constants read from the NumericGlobalConstant device. Every other
            ' GlobalConstant, in practice GlobalConstantEnum from the delegate table, falls to the
            ' Else branch and the EnumGlobalConstant device. Both use the constant's index as a
            ' one-byte selector.
            If TypeOf (constant) Is GlobalConstantNumeric Then
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Push value of global numeric constant #{constant.Index}",
                                                                           New LiteralParameter(CInt(NeuronChipProjectType.NumericGlobalConstant), 1),
                                                                           New LiteralParameter(constant.Index, 1)))
            Else
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Push value of global enum constant #{constant.Index}",
                                                                           New LiteralParameter(CInt(NeuronChipProjectType.EnumGlobalConstant), 1),
                                                                           New LiteralParameter(constant.Index, 1)))
            End If
        End Sub

        ''' <summary>
        ''' Generates the instructions related to the Variable
        ''' </summary>
        ''' <param name="compiler">The compiler to use</param>
        ''' <param name="node">The node to compile</param>
        ''' <param name="generationMode">The instruction generation mode (push / pop)</param>
        Private Sub GenerateVariable(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' The assignment throws InvalidCastException if the block is not a Variable; the table
            ' only routes VariableNumeric and VariableEnum here.
            Dim variable As Variable = node.Block
            ' If the block is neither subtype, deviceType keeps the enum's default value and that
            ' value would be written into the device byte of every instruction below.
            Dim deviceType As MemoryDevice
            If TypeOf node.Block Is VariableEnum Then
                deviceType = MemoryDevice.EnumerationVariable
            ElseIf TypeOf node.Block Is VariableNumeric Then
                deviceType = MemoryDevice.AnalogVariable
            End If

            ' Restore the persistent value (if needed) for an initialization section:
            If variable.Persist AndAlso Not m_Compiler.GetCompilationState(Of Boolean)(variable.IndexProperty.Resource) Then
                If variable.Persist Then
                    ' The init sequence reads the stored persistent value onto the stack and pops
                    ' it straight into the variable's device slot. At start-up the variable
                    ' therefore begins with its last persisted value before any code-section
                    ' instruction runs.
                    m_Compiler.Output.AddInitInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.ReadPersistentData,
                                                                                   $"Read persistent value #{variable.PersistentValueIndex} for the variable #{variable.Index}",
                                                                                   New LiteralParameter(variable.PersistentValueIndex, 1)))
                    m_Compiler.Output.AddInitInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PopDevice, $"Write value of variable #{variable.Index}",
                                                                                   New LiteralParameter(CInt(deviceType), 1),
                                                                                   New LiteralParameter(variable.Index, 1)))
                End If
                ' The marker is set only inside the Persist branch, so non-persisted variables
                ' never touch the compilation state.
                m_Compiler.SetCompilationState(Of Boolean)(variable.IndexProperty.Resource, True)
            End If

            ' Write path. For a persisted variable the value on TOS is duplicated and the copy is
            ' stored as persistent data, so the original is still on the stack for the PopDevice
            ' that follows. Reversing the two steps would leave nothing to persist.
            If generationMode = InstructionGenerationMode.WriteValue Then
                If variable.Persist Then
                    ' Stack-pointer parameter 0 names the current top of the stack, so this Push
                    ' duplicates TOS.
                    Dim pushInstructionBefore As New NeuronChipInstruction(NeuronChipInstructionCode.Push, "Copy TOS for persisting variable value.",
                                                                           m_Compiler.CreateStackPointerParameter(0))
                    Dim writePersistentInstruction As New NeuronChipInstruction(NeuronChipInstructionCode.WritePersistentData,
                                                                          $"Persist value of variable #{variable.Index} to persistent value #{variable.PersistentValueIndex}",
                                                                          New LiteralParameter(variable.PersistentValueIndex, 1))
                    m_Compiler.Output.AddCodeInstruction(pushInstructionBefore)
                    m_Compiler.Output.AddCodeInstruction(writePersistentInstruction)
                End If

                ' Every write pops into the plain-index slot of the device chosen above, whether
                ' or not the variable persists.
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PopDevice, $"Write to variable #{variable.Index}",
                                                                               New LiteralParameter(CInt(deviceType), 1),
                                                                               New LiteralParameter(variable.Index, 1)))
            Else
                ' Reads push the variable's value from the plain index. The mode is read from the
                ' same device with bit 7 set: variable #4 uses 4 Or 128 = 132. A port that matches
                ' neither pushes nothing, yet the persist block below still runs.
                If port Is variable.OutOutput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Read from variable #{variable.Index}",
                                                                                   New LiteralParameter(CInt(deviceType), 1),
                                                                                   New LiteralParameter(variable.Index, 1)))
                ElseIf port Is variable.ModeOutput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Read mode of variable #{variable.Index}",
                                                                               New LiteralParameter(CInt(deviceType), 1),
                                                                               New LiteralParameter(variable.Index Or (2 ^ 7), 1)))
                End If
                ' After the read, a persisted variable checks its persistent-value reset flag and
                ' keeps device, persistent storage and stack in step. With the flag clear, control
                ' jumps to pushInstructionBefore, so a read value of 42 is copied and persisted
                ' and 42 stays for the consumer. With the flag set, the read value is dropped, 0
                ' is pushed, copied and written to the variable, then copied again and persisted.
                ' Device, persistent slot and the consumer's value all become 0.
                If variable.Persist Then
                    Dim pushInstructionBefore As New NeuronChipInstruction(NeuronChipInstructionCode.Push, "Copy TOS for persisting variable value.",
                                                                           m_Compiler.CreateStackPointerParameter(0))
                    Dim readResetFlagInstruction As New NeuronChipInstruction(NeuronChipInstructionCode.ReadResetPersistentValueFlag,
                                                                              $"Read the reset flag for persistent value #{variable.PersistentValueIndex}",
                                                                              New LiteralParameter(variable.PersistentValueIndex, 1))
                    ' The branch is built with a reference to the pushInstructionBefore object,
                    ' which is only appended near the end of the sequence. That same instance must
                    ' be the one added to Output, and it must stay after the reset instructions,
                    ' or the jump would land somewhere else.
                    Dim skipZerosInstructions As NeuronChipInstruction = m_Compiler.CreateBranchInstruction(InstructionCode.BranchZero,
                                                                                                            "If the reset flag is not set, skip the next instructions.",
                                                                                                            pushInstructionBefore)
                    Dim dropInstruction As New NeuronChipInstruction(NeuronChipInstructionCode.Drop, "Drop the value that is currently on TOS.",
                                                                     m_Compiler.CreateStackPointerParameter(0))
                    Dim pushZerosBefore As New NeuronChipInstruction(NeuronChipInstructionCode.PushData, "Push 0 to reset the value",
                                                                     m_Compiler.CreateDataParameter(0))
                    Dim pushInstructionAfter As New NeuronChipInstruction(NeuronChipInstructionCode.Push, "Copy TOS for writing the variable.",
                                                                           m_Compiler.CreateStackPointerParameter(0))
                    Dim popInstructionAfter As New NeuronChipInstruction(NeuronChipInstructionCode.PopDevice, $"Write value of variable #{variable.Index}",
                                                                     New LiteralParameter(CInt(deviceType), 1),
                                                                     New LiteralParameter(variable.Index, 1))
                    Dim writePersistentInstruction As New NeuronChipInstruction(NeuronChipInstructionCode.WritePersistentData,
                                                                              $"Persist value of variable #{variable.Index} to persistent value #{variable.PersistentValueIndex}",
                                                                              New LiteralParameter(variable.PersistentValueIndex, 1))

                    ' The emission order defines the control flow: flag read, conditional skip,
                    ' the four reset instructions, and then the common copy-and-persist tail that
                    ' both paths reach.
                    m_Compiler.Output.AddCodeInstruction(readResetFlagInstruction)
                    m_Compiler.Output.AddCodeInstruction(skipZerosInstructions)
                    m_Compiler.Output.AddCodeInstruction(dropInstruction)
                    m_Compiler.Output.AddCodeInstruction(pushZerosBefore)
                    m_Compiler.Output.AddCodeInstruction(pushInstructionAfter)
                    m_Compiler.Output.AddCodeInstruction(popInstructionAfter)
                    m_Compiler.Output.AddCodeInstruction(pushInstructionBefore)
                    m_Compiler.Output.AddCodeInstruction(writePersistentInstruction)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Generates the instructions related to the Network Variable Input
        ''' </summary>
        ''' <param name="compiler">The compiler to use</param>
        ''' <param name="node">The node to compile</param>
        ''' <param name="generationMode">The instruction generation mode (push / pop)</param>
        Private Sub GenerateNetworkVariableInput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' multiplication by 100 by return value: the value has already been divided by 100 on the NC.
            Dim networkVariableInput As NetworkVariableInputInternal = node.Block
            ' Only ReadValue produces code. A network variable input has no write form, so
            ' WriteValue emits nothing.
            If generationMode = InstructionGenerationMode.ReadValue Then
                ' The main value is pushed from the NetworkVariableInput device by index. The
                ' status ports below use dedicated opcodes that take only the index.
                If port Is networkVariableInput.OutOutput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Read from nvi #{networkVariableInput.Index}",
                                                                                   New LiteralParameter(CInt(NeuronChipProjectType.NetworkVariableInput), 1),
                                                                                   New LiteralParameter(networkVariableInput.Index, 1)))

                ElseIf port Is networkVariableInput.ComFailureOutput Then
                    ' ComFailure and NvUpdate are flags obtained with their own opcodes rather
                    ' than through the device table. Like every other port here, the result is
                    ' still multiplied by 100 at the end.
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.GetNivComFailure, $"Get ComFailure flag from nvi #{networkVariableInput.Index}",
                                                                                   New LiteralParameter(networkVariableInput.Index, 1)))
                ElseIf port Is networkVariableInput.UpdateOutput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.GetNivUpdate, $"Get NvUpdate flag from nvi #{networkVariableInput.Index}",
                                                                                   New LiteralParameter(networkVariableInput.Index, 1)))
                ElseIf port Is networkVariableInput.HiSelOutput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.GetNviHiSel, $"Get HiSel from nvi #{networkVariableInput.Index}",
                                                                                   New LiteralParameter(networkVariableInput.Index, 1)))
                ElseIf port Is networkVariableInput.LowSelOutput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.GetNviLowSel, $"Get LowSel from nvi #{networkVariableInput.Index}",
                                                                                   New LiteralParameter(networkVariableInput.Index, 1)))
                ElseIf port Is networkVariableInput.SumOutput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.GetNviSumAverage, $"Get Sum from nvi #{networkVariableInput.Index}",
                                                                                   New LiteralParameter(networkVariableInput.Index, 1)))
                ElseIf port Is networkVariableInput.AverageOutput Then
                    ' Sum and Average share GetNviSumAverage and differ only in bit 7 of the
                    ' index. For nvi #4 Sum passes 4 and Average passes 4 Or 128 = 132.
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.GetNviSumAverage, $"Get Average from nvi #{networkVariableInput.Index}",
                                                                                   New LiteralParameter(networkVariableInput.Index Or (1 << 7), 1)))
                ElseIf port Is networkVariableInput.HiSelSubnetIdOutput Or port Is networkVariableInput.HiSelNodeIdOutput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.GetNviHiSel, $"Get HiSel SubNet ID from nvi #{networkVariableInput.Index}",
                                                                                   New LiteralParameter(networkVariableInput.Index Or (1 << 7), 1)))
                ElseIf port Is networkVariableInput.LowSelSubnetIdOutput Or port Is networkVariableInput.LowSelNodeIdOutput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.GetNviLowSel, $"Get LowSel SubNet ID from nvi #{networkVariableInput.Index}",
                                                                                   New LiteralParameter(networkVariableInput.Index Or (1 << 7), 1)))
                End If


                ' Subnet ports keep the upper part of the combined result by shifting right by 8.
                ' The constant is passed as 2^3 * 0.01 = 0.08, matching the 0.01 scaling used for
                ' data parameters in this class, so that the raw shift count 8 is what the stack
                ' sees.
                If port Is networkVariableInput.HiSelSubnetIdOutput Or port Is networkVariableInput.LowSelSubnetIdOutput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushData,
                                                                                   "Put constant value of 8 to TOS",
                                                                                   m_Compiler.CreateDataParameter(2 ^ 3 * 0.01)))
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.BitShiftRight))
                ElseIf port Is networkVariableInput.HiSelNodeIdOutput Or port Is networkVariableInput.LowSelNodeIdOutput Then
                    ' Node ports keep the lower byte by masking with 0xFF, passed as 255 * 0.01 =
                    ' 2.55 under the same scaling as the shift count. The mask and the shift must
                    ' run before the final multiplication, since the bit operations work on the
                    ' unscaled raw value.
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushData,
                                                                                   "Put constant value of 0xFF to TOS",
                                                                                   m_Compiler.CreateDataParameter(&HFF * 0.01)))
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.BitwiseAnd))

                End If
                ' Every read ends with multiplication by 100, whatever the port, and also when no
                ' branch above matched. The block then pushes 100, multiplies the top two entries
                ' and leaves the product.
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushData,
                                                                                       "Put constant value of 100 to TOS",
                                                                                       m_Compiler.CreateDataParameter(100)))
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.Multiplication))
            End If
        End Sub

        ''' <summary>
        ''' Generates the instructions related to the Network Variable Output
        ''' </summary>
        ''' <param name="compiler">The compiler to use</param>
        ''' <param name="node">The node to compile</param>
        ''' <param name="generationMode">The instruction generation mode (push / pop)</param>
        Private Sub GenerateNetworkVariableOutput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' The conversion from node.Block throws if the node does not hold a
            ' NetworkVariableOutputInternal.
            Dim networkVariableOutput As NetworkVariableOutputInternal = node.Block
            If generationMode = InstructionGenerationMode.WriteValue Then
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PopDevice, $"Write to nvo #{networkVariableOutput.Index}",
                                                                                       New LiteralParameter(CInt(NeuronChipProjectType.NetworkVariableOutput), 1),
                                                                                       New LiteralParameter(networkVariableOutput.Index, 1)))
            Else
                ' The read path passes the literal 1 as its device byte instead of the
                ' NetworkVariableOutput enum used by the write. The port is not checked, so any
                ' non-write request pushes the output's value.
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Read from nvo #{networkVariableOutput.Index}",
                                                                               New LiteralParameter(1, 1),
                                                                               New LiteralParameter(networkVariableOutput.Index, 1)))
            End If
        End Sub

        ''' <summary>
        ''' Generates the instructions related to the Hardware Output
        ''' </summary>
        ''' <param name="compiler">The compiler to use</param>
        ''' <param name="node">The node to compile</param>
        ''' <param name="generationMode">The instruction generation mode (push / pop)</param>
        Private Sub GenerateHardwareOutput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' The conversion throws InvalidCastException if the block is not a HardwareOutput; the
            ' delegate table routes only that type here.
            Dim hardwareOutput As HardwareOutput = node.Block
            If generationMode = InstructionGenerationMode.WriteValue Then
                ' A write pops TOS into the FastOutput device at the output's index, whatever the
                ' port.
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PopDevice, $"Write to hardware output #{hardwareOutput.Index}",
                                                                                       New LiteralParameter(CInt(NeuronChipProjectType.FastOutput), 1),
                                                                                       New LiteralParameter(hardwareOutput.Index, 1)))

            Else
                If port Is hardwareOutput.OutOutput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Read from hardware output #{hardwareOutput.Index}",
                                                                                   New LiteralParameter(CInt(NeuronChipProjectType.FastOutput), 1),
                                                                                   New LiteralParameter(hardwareOutput.Index, 1)))
                ElseIf port Is hardwareOutput.ModeOutput Then
                    ' As for variables, bit 7 of the selector switches the same FastOutput slot
                    ' from value to mode: output #2 reads its mode from 2 Or 128 = 130.
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Read from hardware output mode #{hardwareOutput.Index}",
                                                                                   New LiteralParameter(CInt(NeuronChipProjectType.FastOutput), 1),
                                                                                   New LiteralParameter(hardwareOutput.Index Or (2 ^ 7), 1)))
                ElseIf port Is hardwareOutput.HardwareOverrideStateOutput Then
                    ' Override information uses GetHardwareOverride with the output index and a
                    ' second byte that picks what is returned: 1 for the override state here and 0
                    ' for the override value below. Any port not listed emits nothing.
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.GetHardwareOverride, $"Get override state of output #{hardwareOutput.Index}",
                                                                                   New LiteralParameter(hardwareOutput.Index, 1),
                                                                                   New LiteralParameter(1, 1)))
                ElseIf port Is hardwareOutput.HardwareOverrideValueOutput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.GetHardwareOverride, $"Get override value of output #{hardwareOutput.Index}",
                                                                                   New LiteralParameter(hardwareOutput.Index, 1),
                                                                                   New LiteralParameter(0, 1)))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Generates the instructions related to the Hardware Input
        ''' </summary>
        ''' <param name="compiler">The compiler to use</param>
        ''' <param name="node">The node to compile</param>
        ''' <param name="generationMode">The instruction generation mode (push / pop)</param>
        Private Sub GenerateHardwareInput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' The conversion throws InvalidCastException if the block is not a HardwareInput.
            Dim hardwareInput As HardwareInput = node.Block
            ' The configuration resource may be Nothing. Only the override port consults it, and a
            ' missing configuration takes the PushDevice path there.
            Dim hardwareInputConfig As NeuronChipHardwareInput = hardwareInput.IndexProperty.Resource
            If generationMode = InstructionGenerationMode.WriteValue Then
                ' Any write to a hardware input is a reset of its pulse count via ResetResource,
                ' whatever the value. The port is not checked, so every write port on this block
                ' has the same effect.
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.ResetResource, $"Clear pulse count of input #{hardwareInput.Index}",
                                                                                       New LiteralParameter(CInt(NeuronChipProjectType.PulseCountInput), 1),
                                                                                       New LiteralParameter(hardwareInput.Index, 1)))
            Else
                If port Is hardwareInput.OutOutput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Read from hardware input #{hardwareInput.Index}",
                                                                                   New LiteralParameter(CInt(NeuronChipProjectType.PulseCountInput), 1),
                                                                                   New LiteralParameter(hardwareInput.Index, 1)))
                ElseIf port Is hardwareInput.ModeOutput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Read from hardware input mode #{hardwareInput.Index}",
                                                                                   New LiteralParameter(CInt(NeuronChipProjectType.PulseCountInput), 1),
                                                                                   New LiteralParameter(hardwareInput.Index Or (2 ^ 7), 1)))
                ElseIf port Is hardwareInput.OverrideOutput Then
                    ' The override value is pushed only when there is no configuration or when the
                    ' first raw byte of the SignalInterpretation property equals 5. Any other
                    ' signal interpretation makes the block output a constant 0, and a warning is
                    ' recorded so the user learns the port has no effect.
                    If hardwareInputConfig IsNot Nothing AndAlso CType(hardwareInputConfig.SignalInterpretation, Braretix.Network.Data.Lon.ConfigurationProperty).RootFieldNode.RawValue(0) <> 5 Then
                        m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushData,
                                                                               "Push 0 for override output (not supported for current config)",
                                                                               m_Compiler.CreateDataParameter(0)))
                        ' The warning is tied to the block, the port and the block's document, so
                        ' it can be shown against the right element; compilation continues because
                        ' it is only a Warning.
                        m_Compiler.Output.AddError(node.Block, Nothing, port, node.Block.Document, My.Resources.Model_Strings.NeuronChipCodeCompiler_GenerateHardwareInput_OverrideOutput,
                                                 ErrorSeverity.Warning)
                    Else
                        m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Get override value of input #{hardwareInput.Index}",
                                                                                   New LiteralParameter(CInt(NeuronChipProjectType.OverridenValuePulseCountInput), 1),
                                                                                   New LiteralParameter(hardwareInput.Index, 1)))
                    End If
                ElseIf port Is hardwareInput.ElectricalAlarmOutput Then
                    ' The electrical-fault flag lives on a LonMark object, not on the input
                    ' device. The object is found by its programmatic name, which counts from 1:
                    ' input #0 is looked up as "HwInput1". Its Index is then passed to
                    ' GetObjectStatus together with the ElectricalFault flag as the second byte.
                    Dim nvIndex As Integer = CType(ObjectTools.GetObjectFromQuery(m_Compiler.Platform.Device, $"LonMarkObjects:ProgrammaticName=HwInput{hardwareInput.Index + 1}/Index"), Integer)
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.GetObjectStatus, $"Get electrical fault flag of input #{hardwareInput.Index}",
                                                                                       New LiteralParameter(nvIndex, 1),
                                                                                       New LiteralParameter(ObjectStatusFlags.ElectricalFault, 1)))
                End If
            End If
        End Sub


        ''' <summary>
        ''' Generates the instructions related to the Wireless Input
        ''' </summary>
        ''' <param name="compiler">The compiler to use</param>
        ''' <param name="node">The node to compile</param>
        ''' <param name="generationMode">The instruction generation mode (push / pop)</param>
        Private Sub GenerateWirelessInput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' Wireless inputs are read-only; WriteValue emits nothing.
            If generationMode = InstructionGenerationMode.ReadValue Then
                Dim wirelessInput As WirelessInput = node.Block
                ' Wireless inputs share the device codes 6 and 7 used by
                ' GenerateSmartSensorOutput, and their indices start 5 higher: wireless input #0
                ' uses slot 5 and #2 uses slot 7. The descriptions show this offset index, not the
                ' block's own index.
                Dim wirelessIndex As Integer = wirelessInput.Index + 5
                If port Is wirelessInput.OutOutput Then
                    ' Device code 6 returns the value and device code 7 the override value for the
                    ' same offset slot. Any other port emits nothing.
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Read from wireless input #{wirelessIndex}",
                                                                                   New LiteralParameter(6, 1),
                                                                                   New LiteralParameter(wirelessIndex, 1)))
                ElseIf port Is wirelessInput.OverrideOutput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Get override value from wireless input #{wirelessIndex}",
                                                                                   New LiteralParameter(7, 1),
                                                                                   New LiteralParameter(wirelessIndex, 1)))
                End If
            End If
        End Sub


        ''' <summary>
        ''' Generates the instructions related to the Smart Sensor Input
        ''' </summary>
        ''' <param name="compiler">The compiler to use</param>
        ''' <param name="node">The node to compile</param>
        ''' <param name="generationMode">The instruction generation mode (push / pop)</param>
        Private Sub GenerateSmartSensorInput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' Smart-sensor inputs are write-only; a read request emits nothing, and so does a
            ' write to a port not listed.
            If generationMode = InstructionGenerationMode.WriteValue Then
                Dim smartSensorInput As SmartSensorInput = node.Block
                If port Is smartSensorInput.InSetpoint Then
                    ' Each port pops TOS with SetSmrtValue and a fixed pair of one-byte literals.
                    ' The setpoint uses its own pair, 2 and 8, which does not follow the pattern
                    ' of the custom values.
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.SetSmrtValue, "Write SmartSensor Setpoint",
                                                                                   New LiteralParameter(2, 1),
                                                                                   New LiteralParameter(8, 1)))
                ElseIf port Is smartSensorInput.InCustom1 Then
                    ' For the custom values the first literal grows by 12 per slot and the second
                    ' counts from 0. Custom #1 is (44, 0), #2 is (56, 1), and so on to #8 at (44 +
                    ' 7 * 12 = 128, 7). A new slot would continue the same progression.
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.SetSmrtValue, "Write SmartSensor custom value #1",
                                                                                   New LiteralParameter(44, 1),
                                                                                   New LiteralParameter(0, 1)))
                ElseIf port Is smartSensorInput.InCustom2 Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.SetSmrtValue, "Write SmartSensor custom value #2",
                                                                                   New LiteralParameter(56, 1),
                                                                                   New LiteralParameter(1, 1)))
                ElseIf port Is smartSensorInput.InCustom3 Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.SetSmrtValue, "Write SmartSensor custom value #3",
                                                                                   New LiteralParameter(68, 1),
                                                                                   New LiteralParameter(2, 1)))
                ElseIf port Is smartSensorInput.InCustom4 Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.SetSmrtValue, "Write SmartSensor custom value #4",
                                                                                   New LiteralParameter(80, 1),
                                                                                   New LiteralParameter(3, 1)))
                ElseIf port Is smartSensorInput.InCustom5 Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.SetSmrtValue, "Write SmartSensor custom value #5",
                                                                                   New LiteralParameter(92, 1),
                                                                                   New LiteralParameter(4, 1)))
                ElseIf port Is smartSensorInput.InCustom6 Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.SetSmrtValue, "Write SmartSensor custom value #6",
                                                                                   New LiteralParameter(104, 1),
                                                                                   New LiteralParameter(5, 1)))
                ElseIf port Is smartSensorInput.InCustom7 Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.SetSmrtValue, "Write SmartSensor custom value #7",
                                                                                   New LiteralParameter(116, 1),
                                                                                   New LiteralParameter(6, 1)))
                ElseIf port Is smartSensorInput.InCustom8 Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.SetSmrtValue, "Write SmartSensor custom value #8",
                                                                                   New LiteralParameter(128, 1),
                                                                                   New LiteralParameter(7, 1)))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Generates the instructions related to the Smart Sensor Output
        ''' </summary>
        ''' <param name="compiler">The compiler to use</param>
        ''' <param name="node">The node to compile</param>
        ''' <param name="generationMode">The instruction generation mode (push / pop)</param>
        Private Sub GenerateSmartSensorOutput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' Smart-sensor outputs are read-only. They use device code 6 for the value and 7 for
            ' the override value, with the block index as given, whereas GenerateWirelessInput
            ' uses the same codes with its index shifted by 5.
            If generationMode = InstructionGenerationMode.ReadValue Then
                Dim smartSensorOutput As SmartSensorOutput = node.Block
                Dim smartSensorOutputIndex As Integer = smartSensorOutput.Index
                If port Is smartSensorOutput.OutOutput Then
                    ' The description says "SmartSensor input" although the block is a
                    ' SmartSensorOutput; only the description text is affected, not the emitted
                    ' parameters.
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Read from SmartSensor input #{smartSensorOutputIndex}",
                                                                                   New LiteralParameter(6, 1),
                                                                                   New LiteralParameter(smartSensorOutputIndex, 1)))

                ElseIf port Is smartSensorOutput.OverrideOutput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Get override value from SmartSensor input #{smartSensorOutputIndex}",
                                                                                   New LiteralParameter(7, 1),
                                                                                   New LiteralParameter(smartSensorOutputIndex, 1)))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Generates the instructions related to the Floating Output
        ''' </summary>
        ''' <param name="compiler">The compiler to use</param>
        ''' <param name="node">The node to compile</param>
        ''' <param name="generationMode">The instruction generation mode (push / pop)</param>
        Private Sub GenerateFloatingOutput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' A floating actuator is driven through two hardware outputs, close and open, whose
            ' numbers come from the block's NeuronChipFloatingOutput configuration. i holds the
            ' close output and j the open output.
            Dim floatingOutput As FloatingOutput = node.Block
            Dim i As Integer
            Dim j As Integer
            ' Without a configuration both i and j stay 0, so every Min/Max below yields 0 and the
            ' write and mode reads address output 0. With a configuration whose type is not
            ' NeuronChipFloatingOutput, the CType throws InvalidCastException.
            If floatingOutput.IndexProperty.Resource IsNot Nothing Then
                i = CType(CType(floatingOutput.IndexProperty.Resource, NeuronChipFloatingOutput).CloseOutput, Braretix.Network.Data.Lon.ConfigurationProperty).Value
                j = CType(CType(floatingOutput.IndexProperty.Resource, NeuronChipFloatingOutput).OpenOutput, Braretix.Network.Data.Lon.ConfigurationProperty).Value
            End If
            ' Before the position is set, the value on TOS is clamped to 0..100. The upper bound
            ' is pushed first and the lower bound second, then Limit combines them with the value
            ' underneath. A value of 130 therefore reaches SetFloatPos as 100, and -5 as 0.
            If generationMode = InstructionGenerationMode.WriteValue Then
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushData,
                                                                               "Put Hi limit value into TOS",
                                                                               m_Compiler.CreateDataParameter(100)))
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushData,
                                                                               "Put Low limit value into TOS",
                                                                               m_Compiler.CreateDataParameter(0)))
                ' The write is not port-specific, so every write to this block clamps and sets the
                ' position.
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.Limit))
                ' SetFloatPos is addressed by the lower of the two configured output numbers, not
                ' by the block index. With close on output 4 and open on output 5 it receives 4.
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.SetFloatPos, $"Write to floating actuator {floatingOutput.Index}",
                                                                               New LiteralParameter(System.Math.Min(i, j), 1)))
            Else
                If port Is floatingOutput.PositionOutput Then
                    ' The position is read by the block index, whereas the write above uses the
                    ' lower output number; the two match only when the configuration makes them
                    ' equal.
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.GetFloatPos, $"Read the position of floating actuator {floatingOutput.Index}",
                                                                               New LiteralParameter(floatingOutput.Index, 1)))
                ElseIf port Is floatingOutput.PositionMode Then
                    ' The position mode is the mode of the lower-numbered FastOutput, read with
                    ' bit 7 set: min(4, 5) = 4 gives selector 4 Or 128 = 132.
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Read from hardware output mode #{System.Math.Min(i, j)}",
                                                                                   New LiteralParameter(CInt(NeuronChipProjectType.FastOutput), 1),
                                                                                   New LiteralParameter(System.Math.Min(i, j) Or (2 ^ 7), 1)))
                ElseIf port Is floatingOutput.CloseStateOutput Then
                    ' In VB << binds tighter than Or, so this is Index Or 16. Bit 4 selects the
                    ' close state and bit 5 (Index Or 32) the open state: actuator #1 reads 17 and
                    ' 33.
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.GetFloatState, $"Read the close state of floating actuator {floatingOutput.Index}",
                                                                               New LiteralParameter(floatingOutput.Index Or 1 << 4, 1)))
                ElseIf port Is floatingOutput.OpenStateOutput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.GetFloatState, $"Read the open state of floating actuator {floatingOutput.Index}",
                                                                               New LiteralParameter(floatingOutput.Index Or 1 << 5, 1)))
                ElseIf port Is floatingOutput.StateMode Then
                    ' The state mode is taken from the higher-numbered output, the counterpart of
                    ' PositionMode using the lower one. With outputs 4 and 5 the selector is 5 Or
                    ' 128 = 133.
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Read from hardware output mode #{System.Math.Max(i, j)}",
                                                                           New LiteralParameter(CInt(NeuronChipProjectType.FastOutput), 1),
                                                                           New LiteralParameter(System.Math.Max(i, j) Or (2 ^ 7), 1)))
                End If

            End If
        End Sub

        ''' <summary>
        ''' Generates the instructions related to the VAV Led Output
        ''' </summary>
        ''' <param name="compiler">The compiler to use</param>
        ''' <param name="node">The node to compile</param>
        ''' <param name="generationMode">The instruction generation mode (push / pop)</param>
        Private Sub GenerateVavLedOutput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' Only writes emit code: one DriveLedOutput with no parameters, whatever the port.
            ' Reads of this block produce nothing.
            If generationMode = InstructionGenerationMode.WriteValue Then
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.DriveLedOutput, "Write Vav Led output"))
            End If
        End Sub

        ''' <summary>
        ''' Generates the instructions related to the Internal Timer
        ''' </summary>
        ''' <param name="compiler">The compiler to use</param>
        ''' <param name="node">The node to compile</param>
        ''' <param name="generationMode">The instruction generation mode (push / pop)</param>
        Private Sub GenerateInternalTimer(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' The conversion throws InvalidCastException if the block is not an InternalTimer.
            Dim internalTimer As InternalTimer = node.Block
            If generationMode = InstructionGenerationMode.WriteValue Then
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PopDevice, $"Write value of internal timer #{internalTimer.Index}",
                                                                                       New LiteralParameter(CInt(NeuronChipProjectType.InternalTimer), 1),
                                                                                       New LiteralParameter(internalTimer.Index, 1)))
            Else
                ' Restore the persistent value (if needed) for an initialization section:
                If internalTimer.Persist Then
                    ' The restore pair (read persistent value, pop into the timer's slot) goes to
                    ' the init section each time this read path runs for a persisted timer. No
                    ' compilation-state marker is consulted here, unlike GenerateVariable.
                    m_Compiler.Output.AddInitInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.ReadPersistentData,
                                                                                   $"Read persistent value #{internalTimer.PersistentValueIndex} for the internal timer #{internalTimer.Index}",
                                                                                   New LiteralParameter(internalTimer.PersistentValueIndex, 1)))
                    m_Compiler.Output.AddInitInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PopDevice, $"Write value of internal timer #{internalTimer.Index}",
                                                                                   New LiteralParameter(CInt(NeuronChipProjectType.InternalTimer), 1),
                                                                                   New LiteralParameter(internalTimer.Index, 1)))
                End If

                ' The current timer value is pushed first, because the persist sequence below
                ' either keeps it or replaces it with 0.
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Read value of internal timer #{internalTimer.Index}",
                                                                               New LiteralParameter(CInt(NeuronChipProjectType.InternalTimer), 1),
                                                                               New LiteralParameter(internalTimer.Index, 1)))

                ' The reset-flag sequence is the same one GenerateVariable uses after a read. Flag
                ' clear: the pushed value is copied and persisted and stays on TOS. Flag set: the
                ' value is replaced by 0, 0 is written back to the timer and persisted, and 0
                ' stays on TOS.
                If internalTimer.Persist Then
                    Dim pushInstructionBefore As New NeuronChipInstruction(NeuronChipInstructionCode.Push, "Copy TOS for persisting internal timer value.",
                                                                           m_Compiler.CreateStackPointerParameter(0))
                    Dim readResetFlagInstruction As New NeuronChipInstruction(NeuronChipInstructionCode.ReadResetPersistentValueFlag,
                                                                              $"Read the reset flag for persistent value #{internalTimer.PersistentValueIndex}",
                                                                              New LiteralParameter(internalTimer.PersistentValueIndex, 1))
                    Dim skipZerosInstructions As NeuronChipInstruction = m_Compiler.CreateBranchInstruction(InstructionCode.BranchZero,
                                                                                                            "If the reset flag is not set, skip the next instructions.",
                                                                                                            pushInstructionBefore)
                    Dim dropInstruction As New NeuronChipInstruction(NeuronChipInstructionCode.Drop, "Drop the value that is currently on TOS.",
                                                                     m_Compiler.CreateStackPointerParameter(0))
                    Dim pushZerosBefore As New NeuronChipInstruction(NeuronChipInstructionCode.PushData, "Push 0 to reset the value",
                                                                     m_Compiler.CreateDataParameter(0))
                    Dim pushInstructionAfter As New NeuronChipInstruction(NeuronChipInstructionCode.Push, "Copy TOS for writing the timer.",
                                                                           m_Compiler.CreateStackPointerParameter(0))
                    Dim popInstructionAfter As New NeuronChipInstruction(NeuronChipInstructionCode.PopDevice, $"Write value of internal timer #{internalTimer.Index}",
                                                                     New LiteralParameter(CInt(NeuronChipProjectType.InternalTimer), 1),
                                                                     New LiteralParameter(internalTimer.Index, 1))
                    Dim writePersistentInstruction As New NeuronChipInstruction(NeuronChipInstructionCode.WritePersistentData,
                                                                              $"Persist value of internal timer #{internalTimer.Index} to persistent value #{internalTimer.PersistentValueIndex}",
                                                                              New LiteralParameter(internalTimer.PersistentValueIndex, 1))

                    ' The branch created above targets the pushInstructionBefore instance appended
                    ' near the end, so this order of Add calls is what makes the reset
                    ' instructions skippable. Moving or duplicating that instance would change
                    ' where the jump lands.
                    m_Compiler.Output.AddCodeInstruction(readResetFlagInstruction)
                    m_Compiler.Output.AddCodeInstruction(skipZerosInstructions)
                    m_Compiler.Output.AddCodeInstruction(dropInstruction)
                    m_Compiler.Output.AddCodeInstruction(pushZerosBefore)
                    m_Compiler.Output.AddCodeInstruction(pushInstructionAfter)
                    m_Compiler.Output.AddCodeInstruction(popInstructionAfter)
                    m_Compiler.Output.AddCodeInstruction(pushInstructionBefore)
                    m_Compiler.Output.AddCodeInstruction(writePersistentInstruction)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Generates the instructions related to the Timer
        ''' </summary>
        ''' <param name="compiler">The compiler to use</param>
        ''' <param name="node">The node to compile</param>
        ''' <param name="generationMode">The instruction generation mode (push / pop)</param>
        Private Sub GenerateTimer(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' The conversion throws InvalidCastException if the block is not a Timer.
            Dim timer As Timer = node.Block
            If generationMode = InstructionGenerationMode.WriteValue Then
                ' Input writes pop into the Timer device with bit 6 set on the index: timer #3
                ' uses 3 Or 64 = 67. The reset port instead issues ResetResource on the plain
                ' index, and any other write port emits nothing.
                If port Is timer.InputInput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PopDevice, $"Write value of timer #{timer.Index}",
                                                                                   New LiteralParameter(CInt(NeuronChipProjectType.Timer), 1),
                                                                                   New LiteralParameter(timer.Index Or (2 ^ 6), 1)))
                ElseIf port Is timer.ResetInput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.ResetResource, $"Reset value of timer #{timer.Index}",
                                                                                   New LiteralParameter(CInt(NeuronChipProjectType.Timer), 1),
                                                                                   New LiteralParameter(timer.Index, 1)))
                End If
            Else
                ' Restore the persistent value (if needed) for an initialization section:
                If timer.Persist Then
                    ' Restore at start-up pops the persisted value into the plain-index Timer
                    ' slot, the same selector the reads and the persist sequence below use. Input
                    ' writes go through the bit-6 selector instead. Like the internal timer, no
                    ' once-only marker guards this init pair.
                    m_Compiler.Output.AddInitInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.ReadPersistentData,
                                                                                   $"Read persistent value #{timer.PersistentValueIndex} for the timer #{timer.Index}",
                                                                                   New LiteralParameter(timer.PersistentValueIndex, 1)))
                    m_Compiler.Output.AddInitInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PopDevice, $"Write value of timer #{timer.Index}",
                                                                                   New LiteralParameter(CInt(NeuronChipProjectType.Timer), 1),
                                                                                   New LiteralParameter(timer.Index, 1)))
                End If

                ' Reads push from the plain-index Timer slot, so they see what the restore and the
                ' reset-flag path write.
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.PushDevice, $"Read value of timer #{timer.Index}",
                                                                               New LiteralParameter(CInt(NeuronChipProjectType.Timer), 1),
                                                                               New LiteralParameter(timer.Index, 1)))

                ' Same reset-flag and persist sequence as for internal timers and variables. With
                ' the flag set, 0 is written to the plain-index slot and persisted; otherwise the
                ' current value is persisted unchanged. Either way exactly one value is left on
                ' TOS for the consumer.
                If timer.Persist Then
                    Dim pushInstructionBefore As New NeuronChipInstruction(NeuronChipInstructionCode.Push, "Copy TOS for persisting timer value.",
                                                                           m_Compiler.CreateStackPointerParameter(0))
                    Dim readResetFlagInstruction As New NeuronChipInstruction(NeuronChipInstructionCode.ReadResetPersistentValueFlag,
                                                                              $"Read the reset flag for persistent value #{timer.PersistentValueIndex}",
                                                                              New LiteralParameter(timer.PersistentValueIndex, 1))
                    Dim skipZerosInstructions As NeuronChipInstruction = m_Compiler.CreateBranchInstruction(InstructionCode.BranchZero,
                                                                                                            "If the reset flag is not set, skip the next instructions.",
                                                                                                            pushInstructionBefore)
                    Dim dropInstruction As New NeuronChipInstruction(NeuronChipInstructionCode.Drop, "Drop the value that is currently on TOS.",
                                                                     m_Compiler.CreateStackPointerParameter(0))
                    Dim pushZerosBefore As New NeuronChipInstruction(NeuronChipInstructionCode.PushData, "Push 0 to reset the value",
                                                                     m_Compiler.CreateDataParameter(0))
                    Dim pushInstructionAfter As New NeuronChipInstruction(NeuronChipInstructionCode.Push, "Copy TOS for writing the timer.",
                                                                           m_Compiler.CreateStackPointerParameter(0))
                    Dim popInstructionAfter As New NeuronChipInstruction(NeuronChipInstructionCode.PopDevice, $"Write value of timer #{timer.Index}",
                                                                     New LiteralParameter(CInt(NeuronChipProjectType.Timer), 1),
                                                                     New LiteralParameter(timer.Index, 1))
                    Dim writePersistentInstruction As New NeuronChipInstruction(NeuronChipInstructionCode.WritePersistentData,
                                                                              $"Persist value of timer #{timer.Index} to persistent value #{timer.PersistentValueIndex}",
                                                                              New LiteralParameter(timer.PersistentValueIndex, 1))

                    m_Compiler.Output.AddCodeInstruction(readResetFlagInstruction)
                    m_Compiler.Output.AddCodeInstruction(skipZerosInstructions)
                    m_Compiler.Output.AddCodeInstruction(dropInstruction)
                    m_Compiler.Output.AddCodeInstruction(pushZerosBefore)
                    m_Compiler.Output.AddCodeInstruction(pushInstructionAfter)
                    m_Compiler.Output.AddCodeInstruction(popInstructionAfter)
                    m_Compiler.Output.AddCodeInstruction(pushInstructionBefore)
                    m_Compiler.Output.AddCodeInstruction(writePersistentInstruction)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reads one field of the real-time clock, chosen by the port. The generation mode is not
        ''' consulted, so a write request on this block also emits a read.
        ''' </summary>
        Private Sub GenerateRealTimeClock(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            Dim rtc As RealTimeClock = node.Block

            Dim component As RealTimeClockComponent
            Dim readIndexInstruction As NeuronChipInstruction

            ' Select Case True picks the first port that matches by reference. A port that matches
            ' none leaves component at the enum's default, so an RTC read is still emitted for
            ' that default field.
            Select Case True
                Case port Is rtc.YearOutput
                    component = RealTimeClockComponent.Year
                Case port Is rtc.MonthOutput
                    component = RealTimeClockComponent.Month
                Case port Is rtc.DayOutput
                    component = RealTimeClockComponent.Day
                Case port Is rtc.HourOutput
                    component = RealTimeClockComponent.Hour
                Case port Is rtc.MinuteOutput
                    component = RealTimeClockComponent.Minute
                Case port Is rtc.SecondOutput
                    component = RealTimeClockComponent.Second
                Case port Is rtc.DayOfWeekOutput
                    component = RealTimeClockComponent.DayOfWeek
            End Select

            ' ReadRealTimeClock takes the component's numeric value as a one-byte literal, and the
            ' description names it by its enum name, for example "Read the Hour from the RTC".
            readIndexInstruction = New NeuronChipInstruction(NeuronChipInstructionCode.ReadRealTimeClock,
                                                                 $"Read the {component.ToString} from the RTC", New LiteralParameter(CInt(component), 1))
            m_Compiler.Output.AddCodeInstruction(readIndexInstruction)
        End Sub

        ''' <summary>
        ''' Like the RTC, the schedule ignores the generation mode and always emits a read.
        ''' </summary>
        Private Sub GenerateSchedule(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            Dim schedule As Schedule = node.Block

            ' The communication-failure flag of a schedule reuses the network-variable-input
            ' opcode GetNivComFailure, marked by bit 7 on the schedule index. Schedule #2 passes 2
            ' Or 128 = 130, while nvi #2 passes plain 2 to the same opcode.
            If port Is schedule.ComFailureOutput Then
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.GetNivComFailure, $"Get ComFailure flag from the Schedule #{schedule.Index}",
                                                                                   New LiteralParameter(schedule.Index Or (1 << 7), 1)))
            Else
                Dim component As ScheduleComponent
                Dim readIndexInstruction As NeuronChipInstruction

                ' Ports other than the three listed leave component at the enum's default, and a
                ' ReadScheduler for that default component is still emitted.
                Select Case True
                    Case port Is schedule.CurrentStateOutput
                        component = ScheduleComponent.CurrentState
                    Case port Is schedule.NextStateOutput
                        component = ScheduleComponent.NextState
                    Case port Is schedule.TimeToNextStateOutput
                        component = ScheduleComponent.TimeToNextState
                End Select

                ' ReadScheduler takes two one-byte literals, the schedule index first and the
                ' component second; ComFailure never reaches this instruction because it was
                ' handled above.
                readIndexInstruction = New NeuronChipInstruction(NeuronChipInstructionCode.ReadScheduler,
                                                                 $"Read the {component.ToString} from the Schedule #{schedule.Index}", New LiteralParameter(schedule.Index, 1), New LiteralParameter(CInt(component), 1))
                m_Compiler.Output.AddCodeInstruction(readIndexInstruction)
            End If

        End Sub

        ''' <summary>
        ''' Generates the instructions related to the Code Scan Time
        ''' </summary>
        ''' <param name="compiler">The compiler to use</param>
        ''' <param name="node">The node to compile</param>
        ''' <param name="generationMode">The instruction generation mode (push / pop)</param>
        Private Sub GenerateCodeScanTime(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' Scan time is read-only; a write emits nothing.
            If generationMode = InstructionGenerationMode.ReadValue Then
                Dim scanTime As CodeScanTime = node.Block

                ' The unit chosen on the block is passed as its numeric enum value, so the
                ' conversion to that unit is left to the instruction, not done here.
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.GetScanTime, "Read code scan time",
                                                                               New LiteralParameter(CInt(scanTime.ScanTimeUnit), 1)))
            End If
        End Sub

        ''' <summary>
        ''' Generates the instructions related to the Damper Control
        ''' </summary>
        ''' <param name="compiler">The compiler to use</param>
        ''' <param name="node">The node to compile</param>
        ''' <param name="generationMode">The instruction generation mode (push / pop)</param>
        Private Sub GenerateDamperControl(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)

            ' The conversion throws InvalidCastException if the block is not a DamperControl.
            Dim damperControl As DamperControl = node.Block
            If generationMode = InstructionGenerationMode.WriteValue Then
                ' Each writable port has its own opcode, and each takes only the damper index as a
                ' one-byte literal. Ports not listed emit nothing in write mode.
                If port Is damperControl.FlowInput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.SetFlow, "Write the Flow value of the Damper PID",
                                                                                   New LiteralParameter(damperControl.Index, 1)))
                ElseIf port Is damperControl.FlowSetPtInput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.SetFlowSP, "Write the Flow Setpoint of the Damper PID",
                                                                                   New LiteralParameter(damperControl.Index, 1)))
                ElseIf port Is damperControl.DamperPosOvrInput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.SetDamperPos, "Write the Damper position",
                                                                                   New LiteralParameter(damperControl.Index, 1)))
                ElseIf port Is damperControl.ControlModeInput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.SetDamperCtrlMode, "Write damper control mode",
                                                                                   New LiteralParameter(damperControl.Index, 1)))
                End If

            Else
                ' Read mode offers the command and the position, each with its own opcode and the
                ' damper index. Other ports emit nothing.
                If port Is damperControl.DamperCmdOutput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.GetDamperCmd, "Read damper command",
                                                                                   New LiteralParameter(damperControl.Index, 1)))
                ElseIf port Is damperControl.DamperPosOutput Then
                    m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.GetDamperPos, "Read damper position",
                                                                                   New LiteralParameter(damperControl.Index, 1)))
                End If
            End If
        End Sub


        ''' <summary>
        ''' Generates the instructions related to the Pressure Sensor
        ''' </summary>
        ''' <param name="compiler">The compiler to use</param>
        ''' <param name="node">The node to compile</param>
        ''' <param name="generationMode">The instruction generation mode (push / pop)</param>
        Private Sub GeneratePressureSensor(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' The conversion throws InvalidCastException if the block is not a PressureSensor. The
            ' port is not checked in either branch.
            Dim pressureSensor As PressureSensor = node.Block
            If generationMode = InstructionGenerationMode.WriteValue Then
                ' Any write to a pressure sensor triggers a zero calibration of that sensor index;
                ' the written value itself is not referenced by the instruction's parameters.
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.ZeroCalib, $"Do zero calib of pressure sensor #{pressureSensor.Index}",
                                                                               New LiteralParameter(pressureSensor.Index, 1)))
            Else
                ' Every read returns the pressure of the indexed sensor, whichever output port is
                ' asked for.
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.ReadPressure, $"Read the pressure from the pressure sensor #{pressureSensor.Index}",
                                                                               New LiteralParameter(pressureSensor.Index, 1)))
            End If
        End Sub

        ''' <summary>
        ''' Generates the instructions related to the Flow Sensor
        ''' </summary>
        ''' <param name="compiler">The compiler to use</param>
        ''' <param name="node">The node to compile</param>
        ''' <param name="generationMode">The instruction generation mode (push / pop)</param>
        Private Sub GenerateFlowSensor(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
            ' Flow sensors are read-only; WriteValue emits nothing.
            If generationMode = InstructionGenerationMode.ReadValue Then
                Dim flowSensor As FlowSensorInternal = node.Block
                ' ReadFlow takes only the sensor index, so every read port of this block yields
                ' the same flow reading.
                m_Compiler.Output.AddCodeInstruction(New NeuronChipInstruction(NeuronChipInstructionCode.ReadFlow, $"Read the flow from the flow sensor #{flowSensor.Index}",
                                                                               New LiteralParameter(flowSensor.Index, 1)))
            End If
        End Sub
    End Class
End Namespace
