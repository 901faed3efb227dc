' Emits stack-machine BACnet instructions that let a compiled program read weather values and read
' or write internal timers, as part of the BacnetCompilation class. Each generator gets the
' compilation node whose Block is cast to the matching block type, the generation mode and the
' port being resolved. It picks what to emit by comparing that port by reference against the
' block's output or input ports. Instructions go to the compiler's main code stream, except the
' one-time persistent restore for internal timers, which goes to the init stream. A per-resource
' compilation state keeps that restore from being emitted twice.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet

Namespace Compilation.Bacnet
    Partial Public Class BacnetCompilation

        ''' <summary>
        ''' Produces a single Weather instruction for a weather block's output port. The instruction
        ''' carries a literal element index that picks which weather field the runtime reads.
        ''' Instructions are appended through m_Compiler.Output, so the compiler argument plays no
        ''' part in what is emitted.
        ''' </summary>
        Private Sub GenerateWeather(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            ' The implicit conversion assumes the node's block is a BacnetWeather. Any other block
            ' type fails here at run time, before the mode check.
            Dim weather As BacnetWeather = node.Block

            ' Weather outputs can only be read. Any mode other than ReadValue returns without
            ' emitting anything, so a write request for a weather port adds no instruction.
            If Not generationMode = InstructionGenerationMode.ReadValue Then
                Exit Sub
            End If

            ' Select Case True runs the first Case whose expression is True. "Is" compares
            ' references, so only the exact port objects owned by this weather block match. A port
            ' from another block, or an unknown port, matches no case and nothing is emitted.
            Select Case True
                ' In every case the literal index is hard-coded and separate from the enum. The
                ' enum name only feeds the instruction's description text, so renumbering
                ' BacnetWeatherType does not change the emitted index, and the reverse is also
                ' true.
                Case port Is weather.LastUpdateYearOutput
                    ' Example: reading LastUpdateYearOutput emits one Weather instruction with
                    ' literal 0.0, described as "Weather LastUpdateYear to specify the index of
                    ' the element to read."
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.LastUpdateYear.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(0.0, 2)
                            }
                        )
                    )

                Case port Is weather.LastUpdateMonthOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.LastUpdateMonth.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(1.0, 2)
                            }
                        )
                    )

                Case port Is weather.LastUpdateDayOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.LastUpdateDay.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(2.0, 2)
                            }
                        )
                    )

                Case port Is weather.LastUpdateHourOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.LastUpdateHour.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(3.0, 2)
                            }
                        )
                    )

                Case port Is weather.LastUpdateMinuteOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.LastUpdateMinute.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(4.0, 2)
                            }
                        )
                    )

                Case port Is weather.LastUpdateSecondOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.LastUpdateSecond.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(5.0, 2)
                            }
                        )
                    )

                ' The date fields continue the sequence after the six last-update fields, with
                ' year, month and day mapped to 6, 7 and 8.
                Case port Is weather.DateYearOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.DateYear.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(6.0, 2)
                            }
                        )
                    )

                Case port Is weather.DateMonthOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.DateMonth.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(7.0, 2)
                            }
                        )
                    )

                Case port Is weather.DateDayOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.DateDay.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(8.0, 2)
                            }
                        )
                    )

                ' Sunrise and sunset hour, minute and second take 9 to 14 in order. Index 15
                ' belongs to Summary further down.
                Case port Is weather.SunriseHourOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.SunriseHour.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(9.0, 2)
                            }
                        )
                    )

                Case port Is weather.SunriseMinuteOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.SunriseMinute.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(10.0, 2)
                            }
                        )
                    )

                Case port Is weather.SunriseSecondOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.SunriseSecond.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(11.0, 2)
                            }
                        )
                    )

                Case port Is weather.SunsetHourOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.SunsetHour.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(12.0, 2)
                            }
                        )
                    )

                Case port Is weather.SunsetMinuteOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.SunsetMinute.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(13.0, 2)
                            }
                        )
                    )

                Case port Is weather.SunsetSecondOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.SunsetSecond.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(14.0, 2)
                            }
                        )
                    )

                ' From here on, the indices do not follow the order of the cases. Temperature is
                ' 16, TemperatureLow 17, TemperatureHigh 18, Humidity 19, Pressure 20, DewPoint
                ' 21, PrecipitationChance 22, WindDirection 23, WindSpeed 24, WindGust 25 and
                ' WindChill 26. Check the literal on its own when you add or reorder cases.
                Case port Is weather.TemperatureOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.Temperature.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(16.0, 2)
                            }
                        )
                    )

                ' High is 18 while Low, in the next case, is 17. The literals are not in case
                ' order.
                Case port Is weather.TemperatureHighOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.TemperatureHigh.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(18.0, 2)
                            }
                        )
                    )

                Case port Is weather.TemperatureLowOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.TemperatureLow.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(17.0, 2)
                            }
                        )
                    )

                Case port Is weather.WindDirectionOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.WindDirection.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(23.0, 2)
                            }
                        )
                    )

                Case port Is weather.WindSpeedOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.WindSpeed.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(24.0, 2)
                            }
                        )
                    )

                ' WindChill is 26 and WindGust, in the next case, is 25. This pair is also out of
                ' case order.
                Case port Is weather.WindChillOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.WindChill.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(26.0, 2)
                            }
                        )
                    )

                Case port Is weather.WindGustOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.WindGust.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(25.0, 2)
                            }
                        )
                    )

                ' Summary uses 15, which sits between the sunset fields (12 to 14) and Temperature
                ' (16).
                Case port Is weather.SummaryOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.Summary.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(15.0, 2)
                            }
                        )
                    )

                Case port Is weather.HumidityOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.Humidity.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(19.0, 2)
                            }
                        )
                    )

                Case port Is weather.PressureOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.Pressure.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(20.0, 2)
                            }
                        )
                    )

                Case port Is weather.DewPointOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.DewPoint.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(21.0, 2)
                            }
                        )
                    )

                Case port Is weather.PrecipitationChanceOutput
                    m_Compiler.Output.AddCodeInstruction(
                        New BacnetInstruction(
                            BacnetInstructionCode.Weather,
                            String.Format("Weather {0} to specify the index of the element to read.", BacnetWeatherType.PrecipitationChance.ToString()),
                            New InstructionParameter() {
                                New LiteralParameter(22.0, 2)
                            }
                        )
                    )

            End Select

        End Sub

        ''' <summary>
        ''' Generates reads and writes of an indexed internal timer, with optional persistence
        ''' across restarts. In a write, the timer index is pushed before the device write. In a
        ''' read of the value output, the timer is read and, when Persist is set, its value is also
        ''' saved to a persistent slot. Uses m_Compiler for all output and compilation state, not
        ''' the compiler argument.
        ''' </summary>
        Private Sub GenerateInternalTimer(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            ' The implicit conversion assumes the node's block is an InternalTimer. Index and
            ' PersistentValueIndex are read from it for the literals and descriptions below.
            Dim timerBlock As InternalTimer = node.Block

            ' In write mode, the port is not checked. Whatever value the earlier instructions left
            ' on the stack is written to this timer.
            If generationMode = InstructionGenerationMode.WriteValue Then
                ' The index is pushed on top of the value to be written, so the device write that
                ' follows finds the index above the value.
                m_Compiler.Output.AddCodeInstruction(
                    New BacnetInstruction(
                        BacnetInstructionCode.PushData,
                         "Push " & timerBlock.Index & " to specify the index of the element to read.",
                         New InstructionParameter() {
                            New BacnetDataParameter(timerBlock.Index)
                        }
                    )
                )
                ' The same literal 47 is used in every internal timer device read and write in
                ' this file. A change to it must be made in all of them together.
                m_Compiler.Output.AddCodeInstruction(
                    New BacnetInstruction(
                        BacnetInstructionCode.PopDevice,
                        "Write value of internal timer #" & timerBlock.Index,
                        New InstructionParameter() {
                            New LiteralParameter(47.0, 1)
                        }
                    )
                )

            Else
                ' Every mode other than WriteValue takes this branch and is treated as a read of
                ' one of the two outputs. Any other port emits nothing.
                Select Case True
                    Case port Is timerBlock.OutputOutput
                        ' The init restore is emitted once per timer resource. The flag stored
                        ' under IndexProperty.Resource is False until set below, so the first read
                        ' of a persistent timer adds the init sequence. Later reads of the same
                        ' resource during this compilation skip it. Blocks that share a resource
                        ' share the guard.
                        If timerBlock.Persist AndAlso Not m_Compiler.GetCompilationState(Of Boolean)(timerBlock.IndexProperty.Resource) Then
                            ' These three init instructions restore the timer at start-up. The
                            ' persisted value is read, the timer index is pushed above it, and the
                            ' device write stores the value into the timer before the main code
                            ' runs.
                            m_Compiler.Output.AddInitInstruction(
                                New BacnetInstruction(
                                    BacnetInstructionCode.ReadPersistentData,
                                    "Read persistent value #" & timerBlock.PersistentValueIndex & " for the internal timer #" & timerBlock.Index,
                                    New InstructionParameter() {
                                         New LiteralParameter(timerBlock.PersistentValueIndex, 1)
                                     }
                                )
                            )
                            ' The index has to sit above the value just read, in the same order as
                            ' the write path at the top of this method.
                            m_Compiler.Output.AddInitInstruction(
                                New BacnetInstruction(
                                    BacnetInstructionCode.PushData,
                                    "Push " & timerBlock.Index & " to specify the index of the element to write.",
                                    New InstructionParameter() {
                                        New BacnetDataParameter(timerBlock.Index)
                                    }
                                )
                            )
                            m_Compiler.Output.AddInitInstruction(
                                New BacnetInstruction(
                                    BacnetInstructionCode.PopDevice,
                                    "Write value of internal timer #" & timerBlock.Index,
                                    New InstructionParameter() {
                                        New LiteralParameter(47.0, 1)
                                    }
                                )
                            )
                            ' The flag is recorded only after all three init instructions are
                            ' queued, which keeps later calls for this resource from emitting them
                            ' a second time.
                            m_Compiler.SetCompilationState(timerBlock.IndexProperty.Resource, True)
                        End If

                        'Push timer index
                        m_Compiler.Output.AddCodeInstruction(
                            New BacnetInstruction(
                                BacnetInstructionCode.PushData,
                                "Push " & timerBlock.Index & " to specify the index of the element to read.",
                                New InstructionParameter() {
                                    New BacnetDataParameter(timerBlock.Index)
                                }
                            )
                        )
                        'Read timer value
                        m_Compiler.Output.AddCodeInstruction(
                            New BacnetInstruction(
                                BacnetInstructionCode.PushDevice,
                                "Read value of internal timer #" & timerBlock.Index,
                                New InstructionParameter() {
                                     New LiteralParameter(47.0, 1)
                                 }
                            )
                        )


                        ' Without Persist, the output leaves the raw timer value on the stack
                        ' after the device read. With Persist, the value is written back to the
                        ' persistent slot after a reset check. In both paths, one value stays on
                        ' the stack for whoever reads the output.
                        If timerBlock.Persist Then
                            ' This instruction is built first because the branch below needs it as
                            ' its jump target before it is emitted. It copies the value on top of
                            ' the stack so that the persistent write can consume the copy and
                            ' leave the original.
                            Dim pushValue As BacnetInstruction = New BacnetInstruction(
                                BacnetInstructionCode.Push,
                                "Copy TOS for persisting internal timer value.",
                                New InstructionParameter() {
                                    m_Compiler.CreateStackPointerParameter(0)
                                }
                            )

                            Dim readResetFlag As BacnetInstruction = New BacnetInstruction(
                                BacnetInstructionCode.ReadResetPersistentValueFlag,
                                "Read the reset flag for persistent value #" & timerBlock.PersistentValueIndex,
                                New InstructionParameter() {
                                    New LiteralParameter(timerBlock.PersistentValueIndex, 1)
                                }
                            )

                            ' If the reset flag is zero, control jumps to pushValue and skips the
                            ' reset steps. Trace with no reset: the stack holds [v] and the flag
                            ' is zero, so the branch skips ahead; then [v, v], and the persistent
                            ' write leaves [v].
                            Dim branch As BacnetInstruction = m_Compiler.CreateBranchInstruction(
                                InstructionCode.BranchZero,
                                "If the reset flag is not set, skip the next instructions.",
                                pushValue
                            )

                            ' This is the reset path, reached only when the reset flag is
                            ' non-zero. Trace: the timer value v is dropped, 0 is pushed, and 0 is
                            ' copied. The index is pushed and the device write stores 0 into the
                            ' timer, which leaves [0]. That 0 is then copied and persisted, so the
                            ' output yields 0.
                            Dim dropValue As BacnetInstruction = New BacnetInstruction(
                                BacnetInstructionCode.Drop,
                                "Drop the value that is currently on TOS.",
                                New InstructionParameter() {
                                    m_Compiler.CreateStackPointerParameter(0)
                                }
                            )

                            ' CreateDataParameter is used here for the zero, while index pushes
                            ' elsewhere use BacnetDataParameter.
                            Dim push0 As BacnetInstruction = New BacnetInstruction(
                                BacnetInstructionCode.PushData,
                                "Push 0 to reset the value",
                                New InstructionParameter() {
                                    m_Compiler.CreateDataParameter(0.0)
                                }
                            )

                            'Push value in order to pop it 
                            Dim pushpop As BacnetInstruction = New BacnetInstruction(
                                BacnetInstructionCode.Push,
                                "Copy TOS for writing the timer.",
                                New InstructionParameter() {
                                    m_Compiler.CreateStackPointerParameter(0)
                                }
                            )

                            'Push timer index
                            Dim pushIndex As BacnetInstruction = New BacnetInstruction(
                                BacnetInstructionCode.PushData,
                                "Push " & timerBlock.Index & " to specify the index of the element to write.",
                                New InstructionParameter() {
                                    New BacnetDataParameter(timerBlock.Index)
                                }
                            )

                            'Write timer value
                            Dim popTimerValue As BacnetInstruction = New BacnetInstruction(
                                BacnetInstructionCode.PopDevice,
                                "Write value of internal timer #" & timerBlock.Index,
                                New InstructionParameter() {
                                     New LiteralParameter(47.0, 1)
                                 }
                            )

                            ' The persistent write uses PersistentValueIndex, the same slot that
                            ' the init restore and the reset-flag read use. All three must point
                            ' to the same slot for a value to survive a restart.
                            Dim writeFlag As BacnetInstruction = New BacnetInstruction(
                                BacnetInstructionCode.WritePersistentData,
                                "Persist value of internal timer #" & timerBlock.Index & " to persistent value #" & timerBlock.PersistentValueIndex,
                                New InstructionParameter() {
                                     New LiteralParameter(timerBlock.PersistentValueIndex, 1)
                                 }
                            )

                            ' The emit order differs from the construction order. The reset-flag
                            ' read comes first, then the branch, then the reset-only steps, with
                            ' pushValue and writeFlag last so that both paths meet at the branch
                            ' target.
                            m_Compiler.Output.AddCodeInstruction(readResetFlag)
                            m_Compiler.Output.AddCodeInstruction(branch)
                            m_Compiler.Output.AddCodeInstruction(dropValue)
                            m_Compiler.Output.AddCodeInstruction(push0)
                            m_Compiler.Output.AddCodeInstruction(pushpop)
                            m_Compiler.Output.AddCodeInstruction(pushIndex)
                            m_Compiler.Output.AddCodeInstruction(popTimerValue)
                            ' Both paths join here. Placing pushValue after popTimerValue is what
                            ' lets the branch skip exactly the reset steps.
                            m_Compiler.Output.AddCodeInstruction(pushValue)
                            m_Compiler.Output.AddCodeInstruction(writeFlag)
                        End If

                    ' The Number output is a constant, not a device read. It pushes Index + 1. In
                    ' VB, + binds tighter than &, so with Index 3 the description reads "Push 4
                    ' ..." and the data pushed is 4.
                    Case port Is timerBlock.NumberOutput
                        m_Compiler.Output.AddCodeInstruction(
                            New BacnetInstruction(
                                BacnetInstructionCode.PushData,
                                 "Push " & timerBlock.Index + 1 & " to specify the index for the Number output.",
                                 New InstructionParameter() {
                                    New BacnetDataParameter(timerBlock.Index + 1)
                                }
                            )
                        )
                End Select
            End If

        End Sub

        ''' <summary>
        ''' Reads or writes an internal timer without pushing a timer index, unlike
        ''' GenerateInternalTimer. Any index the device access needs has to be on the stack already
        ''' from earlier instructions. There is no persistence handling and no Number output.
        ''' </summary>
        Private Sub GenerateGenericInternalTimer(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            ' The implicit conversion assumes the node's block is a GenericInternalTimer.
            Dim genericTimer As GenericInternalTimer = node.Block

            ' A write is emitted only for InputInput, and a read only for OutputOutput. Any other
            ' port, in either mode, produces no instruction.
            If generationMode = InstructionGenerationMode.WriteValue Then
                Select Case True
                    Case port Is genericTimer.InputInput
                        ' This is only the device write with literal 47, the same operand that
                        ' GenerateInternalTimer uses. The value and any index come from
                        ' instructions emitted before this call.
                        m_Compiler.Output.AddCodeInstruction(
                            New BacnetInstruction(
                                BacnetInstructionCode.PopDevice,
                                "Write value of internal timer",
                                New InstructionParameter() {
                                     New LiteralParameter(47.0, 1)
                                 }
                            )
                        )
                End Select
            Else
                ' Every mode other than WriteValue is handled as a read.
                Select Case True
                    Case port Is genericTimer.OutputOutput
                        ' A single device read with literal 47 leaves the timer value on the
                        ' stack. There is no PushData before it, in contrast to the indexed
                        ' timer's read.
                        m_Compiler.Output.AddCodeInstruction(
                            New BacnetInstruction(
                                BacnetInstructionCode.PushDevice,
                                "Read value of internal timer",
                                New InstructionParameter() {
                                     New LiteralParameter(47.0, 1)
                                 }
                            )
                        )
                End Select

            End If

        End Sub

    End Class

End Namespace
