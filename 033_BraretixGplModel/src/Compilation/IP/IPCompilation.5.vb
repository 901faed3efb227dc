' Generates stack-machine instructions for three block kinds in the IP compilation: a weather
' block, an internal timer, and a generic internal timer. Each generator receives the node being
' compiled, the generation mode and the port being resolved. It casts the node's block to the type
' it expects and appends IPInstruction objects to m_Compiler.Output. Most output goes to the code
' section. The persisted internal timer also adds a one-time restore sequence to the init section,
' guarded by a Boolean compilation state keyed on the timer's IndexProperty.Resource.
Imports Braretix.Gpl.Model.Compilation.StackBased

Namespace Compilation.IP
Partial Public Class IPCompilation

#Region " Fields "

#End Region

#Region " Methods "

    ''' <summary>
    ''' Emits a single Weather instruction that selects which weather element an output port reads,
    ''' identified by a literal element index. Only ReadValue mode produces output; in WriteValue
    ''' mode, or for a port that matches none of the cases, nothing is emitted.
    ''' </summary>
    Protected Overridable Sub GenerateWeather(
            ByVal compiler As StackBasedCodeCompiler,
            ByVal node As CompilationNode,
            ByVal generationMode As InstructionGenerationMode,
            ByVal port As Shapes.Blocks.IPort)

        ' DirectCast throws InvalidCastException when the node's block is not a BacnetIPWeather,
        ' so callers must route only weather nodes here.
        Dim weather = DirectCast(node.Block, Shapes.Blocks.IP.BacnetIPWeather)

        ' Weather ports are outputs only, so there is no write branch; a WriteValue request
        ' silently produces no instruction.
        If generationMode = InstructionGenerationMode.ReadValue Then

            ' Select Case True with Is compares object references, so the first case whose port
            ' object is the requested port wins. The element indexes do not follow the case order.
            ' 0–5 are the last-update year through second, 6–8 the date, 9–11 sunrise, 12–14
            ' sunset, 15 Summary, 16–18 temperatures, 19–22 humidity, pressure, dew point and
            ' precipitation chance, and 23–26 wind.
            Select Case True

                ' The enum name is formatted into the instruction text only as a readable
                ' annotation; the literal parameter alone carries the index.
                Case port Is weather.LastUpdateYearOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.LastUpdateYear.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(0, 2)))

                Case port Is weather.LastUpdateMonthOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.LastUpdateMonth.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(1, 2)))

                Case port Is weather.LastUpdateDayOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.LastUpdateDay.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(2, 2)))

                Case port Is weather.LastUpdateHourOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.LastUpdateHour.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(3, 2)))

                Case port Is weather.LastUpdateMinuteOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.LastUpdateMinute.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(4, 2)))

                Case port Is weather.LastUpdateSecondOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.LastUpdateSecond.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(5, 2)))

                ' DateYear, DateMonth and DateDay continue the numbering at 6, 7 and 8, right
                ' after the six last-update fields.
                Case port Is weather.DateYearOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.DateYear.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(6, 2)))

                Case port Is weather.DateMonthOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.DateMonth.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(7, 2)))

                Case port Is weather.DateDayOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.DateDay.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(8, 2)))

                ' Sunrise fields take 9–11 and sunset fields 12–14, each ordered hour, minute,
                ' second.
                Case port Is weather.SunriseHourOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.SunriseHour.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(9, 2)))

                Case port Is weather.SunriseMinuteOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.SunriseMinute.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(10, 2)))

                Case port Is weather.SunriseSecondOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.SunriseSecond.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(11, 2)))

                Case port Is weather.SunsetHourOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.SunsetHour.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(12, 2)))

                Case port Is weather.SunsetMinuteOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.SunsetMinute.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(13, 2)))

                Case port Is weather.SunsetSecondOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.SunsetSecond.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(14, 2)))

                ' Temperature uses 16, but its high and low variants are swapped relative to case
                ' order: TemperatureLow is 17 and TemperatureHigh is 18.
                Case port Is weather.TemperatureOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.Temperature.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(16, 2)))

                Case port Is weather.TemperatureHighOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.TemperatureHigh.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(18, 2)))

                Case port Is weather.TemperatureLowOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.TemperatureLow.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(17, 2)))

                ' Wind elements use 23 for direction and 24 for speed, but gust (25) comes before
                ' chill (26) in index order, opposite to the case order below.
                Case port Is weather.WindDirectionOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.WindDirection.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(23, 2)))

                Case port Is weather.WindSpeedOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.WindSpeed.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(24, 2)))

                Case port Is weather.WindChillOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.WindChill.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(26, 2)))

                Case port Is weather.WindGustOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.WindGust.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(25, 2)))

                ' Summary sits at 15, between the sunset fields and Temperature, even though its
                ' case appears after the wind cases.
                Case port Is weather.SummaryOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.Summary.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(15, 2)))

                ' Humidity, Pressure, DewPoint and PrecipitationChance take the consecutive
                ' indexes 19 to 22.
                Case port Is weather.HumidityOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.Humidity.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(19, 2)))

                Case port Is weather.PressureOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.Pressure.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(20, 2)))

                Case port Is weather.DewPointOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.DewPoint.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(21, 2)))

                Case port Is weather.PrecipitationChanceOutput

                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.Weather,
                                    $"Weather {IPWeatherType.PrecipitationChance.ToString()} to specify the index of the element to read.",
                                    New LiteralParameter(22, 2)))

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Generates reads and writes for an indexed internal timer, using device channel literal 47
    ''' with the timer's index pushed as data. The read path for OutputOutput also handles
    ''' persistence. It restores the saved value once at init, and on every read it checks a reset
    ''' flag and then saves the current value.
    ''' </summary>
    Protected Overridable Sub GenerateInternalTimer(
            ByVal compiler As StackBasedCodeCompiler,
            ByVal node As CompilationNode,
            ByVal generationMode As InstructionGenerationMode,
            ByVal port As Shapes.Blocks.IPort)

        ' The cast fails with InvalidCastException unless the node's block is an InternalTimer.
        Dim timer = DirectCast(node.Block, Shapes.Blocks.InternalTimer)

        ' In WriteValue mode only the index and the PopDevice are emitted, so the value to write
        ' must already be on the stack. The init restore sequence below follows the same layout:
        ' value first, then index, then PopDevice.
        If generationMode = InstructionGenerationMode.WriteValue Then
            ' Push the index of the element.
            Me.m_Compiler.Output.AddCodeInstruction(
                    New IPInstruction(
                            IPInstructionCode.PushData,
                            "Push " & timer.Index & " to specify the index of the element to read.",
                            New IPDataParameter(timer.Index)))

            ' Call the core that will write the information to the remote device.
            Me.m_Compiler.Output.AddCodeInstruction(
                    New IPInstruction(
                            IPInstructionCode.PopDevice,
                            "Write value of internal timer #" & timer.Index,
                            New LiteralParameter(47, 2)))
        Else

            ' Any port other than OutputOutput or NumberOutput produces no instruction in read
            ' mode.
            Select Case True

                ' The restore block runs at most once per timer resource. Without the
                ' compilation-state flag, every reference to this output would append another
                ' ReadPersistentData/PopDevice triple to the init section.
                Case port Is timer.OutputOutput

                    ' Process the restore flag.
                    If timer.Persist AndAlso
                            Not Me.m_Compiler.GetCompilationState(Of Boolean)(timer.IndexProperty.Resource) Then

                        ' Restore the value.
                        Me.m_Compiler.Output.AddInitInstruction(
                                New IPInstruction(
                                        IPInstructionCode.ReadPersistentData,
                                        "Read persistent value #" & timer.PersistentValueIndex & " for the internal timer #" & timer.Index,
                                        New LiteralParameter(timer.PersistentValueIndex, 2)))

                        ' Push the index of the element.
                        Me.m_Compiler.Output.AddInitInstruction(
                                New IPInstruction(
                                        IPInstructionCode.PushData,
                                        "Push " & timer.Index & " to specify the index of the element to write.",
                                        New IPDataParameter(timer.Index)))

                        ' Call the core that will write the information to the remote device.
                        Me.m_Compiler.Output.AddInitInstruction(
                            New IPInstruction(
                                    IPInstructionCode.PopDevice,
                                    "Write value of internal timer #" & timer.Index,
                                    New LiteralParameter(47, 2)))

                        ' Make sure the initialisation code is not called more than once.
                        Me.m_Compiler.SetCompilationState(Of Boolean)(timer.IndexProperty.Resource, True)
                    End If

                    ' After this push and the PushDevice below, the timer's current value is on
                    ' top of the stack; the persistence block that follows relies on that.
                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.PushData,
                                    "Push " & timer.Index & " to specify the index of the element to read.",
                                    New IPDataParameter(timer.Index)))

                    ' Call the core that will read the information from the remote device.
                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.PushDevice,
                                    "Read value of internal timer #" & timer.Index,
                                    New LiteralParameter(47, 2)))

                    ' The instructions are built first and appended afterwards, because the branch
                    ' must reference copyChangedValue as its target before that instruction is
                    ' placed in the output.
                    If timer.Persist Then

                        ' This copy is the branch target and the point where both paths join. On
                        ' the no-reset path execution lands here with the device value on the
                        ' stack; on the reset path it arrives with the freshly written 0.
                        Dim copyChangedValue As New IPInstruction(
                                IPInstructionCode.Push,
                                "Copy TOS for persisting internal timer value.",
                                Me.m_Compiler.CreateStackPointerParameter(0))

                        ' Pushes the reset flag of the timer's persistent slot so the following
                        ' BranchZero can test it.
                        Dim readResetPersistentValueFlag As New IPInstruction(
                                IPInstructionCode.ReadResetPersistentValueFlag,
                                "Read the reset flag for persistent value #" & timer.PersistentValueIndex,
                                New LiteralParameter(timer.PersistentValueIndex, 2))

                        ' CreateBranchInstruction returns a general instruction that is cast to
                        ' IPInstruction. BranchZero jumps to copyChangedValue when the flag is
                        ' zero, skipping the reset sequence.
                        Dim branch As IPInstruction = DirectCast(Me.m_Compiler.CreateBranchInstruction(
                                InstructionCode.BranchZero,
                                "If the reset flag is not set, skip the next instructions.",
                                copyChangedValue), IPInstruction)

                        ' On the reset path this discards the value just read from the device, so
                        ' it is neither persisted nor returned as the output.
                        Dim dropOut As New IPInstruction(
                                IPInstructionCode.Drop,
                                "Drop the value that is currently on TOS.",
                                Me.m_Compiler.CreateStackPointerParameter(0))

                        ' Supplies the reset value: the timer is rewritten to 0 and 0 becomes the
                        ' block's output.
                        Dim resetChangeValue As New IPInstruction(
                                IPInstructionCode.PushData,
                                "Push 0 to reset the value",
                                Me.m_Compiler.CreateDataParameter(0))

                        ' Duplicates the 0 so the PopDevice below can take one copy while the
                        ' other stays on the stack for copyChangedValue and the block's output.
                        Dim copyChangedValueForWrite As New IPInstruction(
                                IPInstructionCode.Push,
                                "Copy TOS for writing the timer.",
                                Me.m_Compiler.CreateStackPointerParameter(0))

                        ' Pushes the timer index on top of the value so the PopDevice write has
                        ' both operands in the same order as the WriteValue path.
                        Dim pushIndex As New IPInstruction(
                                IPInstructionCode.PushData,
                                "Push " & timer.Index & " to specify the index of the element to write.",
                                New IPDataParameter(timer.Index))

                        Dim write As New IPInstruction(
                                IPInstructionCode.PopDevice,
                                "Write value of internal timer #" & timer.Index,
                                New LiteralParameter(47, 2))

                        ' Saves the top-of-stack value into the timer's persistent slot; it is
                        ' preceded by copyChangedValue so a copy of the value survives as the
                        ' output.
                        Dim persist As New IPInstruction(
                                IPInstructionCode.WritePersistentData,
                                "Persist value of internal timer #" & timer.Index & " to persistent value #" & timer.PersistentValueIndex,
                                New LiteralParameter(timer.PersistentValueIndex, 2))

                        ' Worked trace with the device value 120. If the flag is 0, the branch
                        ' jumps to the copy: the stack is 120,120, the persist uses one copy, and
                        ' 120 remains as the output.
                        Me.m_Compiler.Output.AddCodeInstruction(readResetPersistentValueFlag)
                        ' If the flag is set, execution falls through. The 120 is dropped and 0 is
                        ' pushed and copied, giving 0,0. The index is pushed and PopDevice writes
                        ' 0 to the timer. The copy gives 0,0 again, the persist stores 0, and 0
                        ' remains as the output.
                        Me.m_Compiler.Output.AddCodeInstruction(branch)
                        Me.m_Compiler.Output.AddCodeInstruction(dropOut)
                        Me.m_Compiler.Output.AddCodeInstruction(resetChangeValue)
                        ' The order of these appends is the execution order. Moving
                        ' copyChangedValue earlier would change where the branch lands and skip or
                        ' repeat part of the reset.
                        Me.m_Compiler.Output.AddCodeInstruction(copyChangedValueForWrite)
                        Me.m_Compiler.Output.AddCodeInstruction(pushIndex)
                        Me.m_Compiler.Output.AddCodeInstruction(write)
                        Me.m_Compiler.Output.AddCodeInstruction(copyChangedValue)
                        Me.m_Compiler.Output.AddCodeInstruction(persist)
                    End If

                ' NumberOutput never touches the device; it only pushes Index + 1 as data. For
                ' Index 5 it pushes 6. In the text, + binds tighter than &, so the text reads
                ' "Push 6".
                Case port Is timer.NumberOutput

                    ' Push the index for the Number output.
                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.PushData,
                                    "Push " & timer.Index + 1 & " to specify the index for the Number output.",
                                    New IPDataParameter(timer.Index + 1)))

            End Select
        End If
    End Sub

    ''' <summary>
    ''' A variant of the internal timer with no index handling. Writes on InputInput and reads on
    ''' OutputOutput map directly to PopDevice or PushDevice on channel 47, and nothing is pushed
    ''' first.
    ''' </summary>
    Protected Overridable Sub GenerateGenericInternalTimer(
            ByVal compiler As StackBasedCodeCompiler,
            ByVal node As CompilationNode,
            ByVal generationMode As InstructionGenerationMode,
            ByVal port As Shapes.Blocks.IPort)

        ' The cast requires the node's block to be a GenericInternalTimer; any other block type
        ' raises InvalidCastException.
        Dim timer = DirectCast(node.Block, Shapes.Blocks.GenericInternalTimer)

        ' Because no index is pushed in either mode, any operands the device access needs must
        ' already be on the stack, placed by the code generated for the block's other inputs.
        If generationMode = InstructionGenerationMode.WriteValue Then

            ' Select Case on a Boolean reference comparison: only the True case exists, so a port
            ' other than InputInput emits nothing in write mode.
            Select Case port Is timer.InputInput

                Case True

                    ' Call the core that will write the information to the remote device.
                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.PopDevice,
                                    "Write value of internal timer",
                                    New LiteralParameter(47, 2)))

            End Select
        Else

            ' Likewise, only OutputOutput produces the PushDevice read; other ports are ignored in
            ' read mode, and unlike InternalTimer there is no persistence or restore logic.
            Select Case port Is timer.OutputOutput

                ' The read leaves the device value on the stack for whatever consumes this output
                ' port.
                Case True

                    ' Call the core that will read the information from the remote device.
                    Me.m_Compiler.Output.AddCodeInstruction(
                            New IPInstruction(
                                    IPInstructionCode.PushDevice,
                                    "Read value of internal timer",
                                    New LiteralParameter(47, 2)))

            End Select
        End If
    End Sub

#End Region

End Class
End Namespace
