' Generates stack-based IP instructions for IP2 controller blocks by extending IPCompilation.
' GetCompilationMethods maps each block type to a handler. Every handler receives the compiler,
' the compilation node, a generation mode and the port being compiled, and appends IPInstruction
' objects to the compiler output. Many handlers pass straight through to the base class. The rest
' either add alarm-limit writes after the base output or replace it with their own code for
' timers, LED lights, numeric variables, multisensor status bits and internal sensors. The usual
' emitted pattern is: check the resource index, test the mode, match the port by reference, push
' an element index, then emit ReadResourceProperty or WriteResourceProperty with a literal
' property selector.
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2

Namespace Compilation.IP2

    ''' <summary>
    ''' IP2 layer over IPCompilation. Handlers named in the dispatch table are either inherited,
    ''' forwarded unchanged to the base, or extended or replaced here, so a change in the base class
    ''' reaches every pass-through handler below.
    ''' </summary>
    Public Class IP2Compilation
        Inherits IPCompilation

        Public Sub New(compiler As StackBasedCodeCompiler)
            MyBase.New(compiler)
        End Sub

#Region "Compilation methods registration"

        ''' <summary>
        ''' Gets a dictionary of compilation methods for all the blocks from the current controller type.
        ''' </summary>
        ''' <returns>A dictionary of <see cref="BlockCompilationCallback"/> indexed by the block type.</returns>
        Public Overrides Function GetCompilationMethods() As Dictionary(Of Type, BlockCompilationCallback)
            ' Maps each block type to the routine that emits its instructions. Keys are Type
            ' objects, so a lookup finds only the exact type listed, not a parent entry for a
            ' subclass. Nine math function types share GenerateAdvancedMath and ten psychrometric
            ' types share GeneratePsychrometric, so those routines must tell the types apart
            ' themselves. The collection initializer calls Add for each pair, so listing a type
            ' twice would throw ArgumentException as soon as this method runs.
            Dim methods = New Dictionary(Of Type, BlockCompilationCallback) From {
            {GetType(IP2BacnetHardwareInput), AddressOf GenerateHardwareInput},
            {GetType(IP2BacnetHardwareOutput), AddressOf GenerateHardwareOutput},
            {GetType(IP2BacnetFloatingOutput), AddressOf GenerateFloatingOutput},
            {GetType(IP2LcdScreen), AddressOf GenerateLcdScreen},
            {GetType(Power), AddressOf GenerateAdvancedMath},
            {GetType(NaturalLog), AddressOf GenerateAdvancedMath},
            {GetType(Log), AddressOf GenerateAdvancedMath},
            {GetType(Sine), AddressOf GenerateAdvancedMath},
            {GetType(Cosine), AddressOf GenerateAdvancedMath},
            {GetType(Tangent), AddressOf GenerateAdvancedMath},
            {GetType(ArcSine), AddressOf GenerateAdvancedMath},
            {GetType(ArcCosine), AddressOf GenerateAdvancedMath},
            {GetType(ArcTangent), AddressOf GenerateAdvancedMath},
            {GetType(RelativeHumidity), AddressOf GeneratePsychrometric},
            {GetType(AbsoluteHumidity), AddressOf GeneratePsychrometric},
            {GetType(HumidityRatio), AddressOf GeneratePsychrometric},
            {GetType(AirDensity), AddressOf GeneratePsychrometric},
            {GetType(SaturationVaporPressure), AddressOf GeneratePsychrometric},
            {GetType(ActualVaporPressure), AddressOf GeneratePsychrometric},
            {GetType(HeatIndex), AddressOf GeneratePsychrometric},
            {GetType(DewPoint2), AddressOf GeneratePsychrometric},
            {GetType(WetBulb2), AddressOf GeneratePsychrometric},
            {GetType(Enthalpy2), AddressOf GeneratePsychrometric},
            {GetType(IP2BacnetAnalogValue), AddressOf GenerateAnalogValue},
            {GetType(IP2BacnetBinaryValue), AddressOf GenerateBinaryValue},
            {GetType(IP2BacnetMultiStateValue), AddressOf GenerateMultiStateValue},
            {GetType(InternalTimer), AddressOf GenerateInternalTimer},
            {GetType(GenericInternalTimer), AddressOf GenerateGenericInternalTimer},
            {GetType(IP2BacnetRealTimeClock), AddressOf GenerateRealTimeClock},
            {GetType(IP2Timer), AddressOf GenerateTimer},
            {GetType(IP2BacnetSchedule), AddressOf GenerateSchedule},
            {GetType(IP2BacnetCalendar), AddressOf GenerateCalendar},
            {GetType(IP2BacnetNetworkValue), AddressOf GenerateNetworkValue},
            {GetType(IP2ControlNumericVariable), AddressOf GenerateControlNumericVariable},
            {GetType(IP2BacnetPidLoop), AddressOf GeneratePidLoop},
            {GetType(IP2BacnetNotificationClass), AddressOf GenerateNotificationClass},
            {GetType(IP2GenericBacnetHardwareInput), AddressOf GenerateGenericHardwareInput},
            {GetType(IP2GenericBacnetHardwareOutput), AddressOf GenerateGenericHardwareOutput},
            {GetType(IP2GenericBacnetFloatingOutput), AddressOf GenerateGenericFloatingOutput},
            {GetType(IP2GenericTimer), AddressOf GenerateGenericTimer},
            {GetType(IP2GenericBacnetPidLoop), AddressOf GenerateGenericPidLoop},
            {GetType(IP2GenericBacnetAnalogValue), AddressOf GenerateGenericAnalogValue},
            {GetType(IP2GenericBacnetBinaryValue), AddressOf GenerateGenericBinaryValue},
            {GetType(IP2GenericBacnetMultiStateValue), AddressOf GenerateGenericMultiStateValue},
            {GetType(IP2GenericBacnetNetworkValue), AddressOf GenerateGenericNetworkValue},
            {GetType(GenericMemoryElementReader), AddressOf GenerateGenericValueReader},
            {GetType(GenericMemoryElementWriter), AddressOf GenerateGenericValueWriter},
            {GetType(IP2SmartVueModule), AddressOf GenerateSmartVueModule},
            {GetType(IP2SmartVueCondition), AddressOf GenerateSmartVueCondition},
            {GetType(IP2SmartVueConditionSelector), AddressOf GenerateSmartVueConditionSelector},
            {GetType(IP2SmartVueRegister), AddressOf GenerateSmartVueRegister},
            {GetType(IP2SmartVueRegisterSelector), AddressOf GenerateSmartVueRegisterSelector},
            {GetType(IP2VavDiffPressure), AddressOf GenerateDiffPressure},
            {GetType(IP2VavInternalActuator), AddressOf GenerateInternalActuator},
            {GetType(IP2ModbusDevice), AddressOf GenerateModbusDevice},
            {GetType(IsNull), AddressOf GenerateIsNull},
            {GetType(IP2BacnetDeviceInfo), AddressOf GenerateDeviceInfo},
            {GetType(BacnetIPLightSunblindModuleInput), AddressOf GenerateLightSunblindInput},
            {GetType(BacnetIPLightOutput), AddressOf GenerateLightOutput},
            {GetType(BacnetIPSunblindOutput), AddressOf GenerateSunblindOutput},
            {GetType(IP2MultiSensor), AddressOf GenerateMultiSensor},
            {GetType(IP2GenericExtension), AddressOf GenerateGenericExtension},
            {GetType(DynamicAssemblyLoader), AddressOf GenerateDynamicAssemblyLoader},
            {GetType(IP2Weather), AddressOf GenerateWeather},
            {GetType(IP2InternalSensors), AddressOf GenerateInternalSensors},
            {GetType(IP2LedLights), AddressOf GenerateLedLights}
        }
            ' A new dictionary is built on every call, so a caller that changes the returned table
            ' does not affect later calls.
            Return methods
        End Function
#End Region

        ''' <summary>
        ''' Replaces the numeric code of three alarm memory elements for IP2. For example,
        ''' AlarmHighLimitToPiFactor yields 301 here, whatever the base mapping gives. Every other
        ''' member goes to the base mapping, so an additional IP2-specific code needs its own Case
        ''' placed above Case Else.
        ''' </summary>
        Protected Overrides Function GetMemoryElement(memoryElement As IPMemoryElement) As Integer
            Select Case memoryElement
                Case IPMemoryElement.AlarmHighLimitToPiFactor
                    Return 301
                Case IPMemoryElement.AlarmLowLimitToPiFactor
                    Return 302
                Case IPMemoryElement.AlarmDeadbandToPiFactor
                    Return 303
                Case Else
                    Return MyBase.GetMemoryElement(memoryElement)
            End Select
        End Function

#Region "Blocks"

        ''' <summary>
        ''' Emits the base hardware-input instructions first. Then, only in WriteValue mode and only
        ''' for one of the three alarm ports, it appends an index push and a property write. The
        ''' base output is produced even when the index check fails, because that check runs after
        ''' the base call.
        ''' </summary>
        Protected Overrides Sub GenerateHardwareInput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateHardwareInput(compiler, node, generationMode, port)

            Dim resource = CType(node.Block, IP2BacnetHardwareInput)

            ' An invalid resource index stops only the IP2 additions; the base instructions are
            ' already in the output by this point.
            If Not IPCompilation.VerifyResourceIndex(compiler, node.Block) Then
                Return
            End If

            ' Reads of this block need nothing beyond the base output, so any mode other than
            ' WriteValue ends here.
            If generationMode <> InstructionGenerationMode.WriteValue Then
                Return
            End If

            ' Select Case True runs the first Case whose condition is True. Is compares object
            ' references, so only the exact port instances exposed by the block match, and any
            ' other port adds no instruction.
            Select Case True
                Case port Is resource.AlarmLowLimitInput
                    ' The block index is pushed immediately before the write, then
                    ' WriteResourceProperty carries the low-limit selector as a literal parameter.
                    ' Reversing the two instructions would emit the write ahead of its index.
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & resource.Index & " to specify the index of the element to read.",
                    {New IPDataParameter(resource.Index)}))
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the AlarmLowLimit Input",
                    {New LiteralParameter(IPMemoryElement.AlarmLowLimitToPiFactor, 2)}))

                Case port Is resource.AlarmHighLimitInput
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & resource.Index & " to specify the index of the element to read.",
                    {New IPDataParameter(resource.Index)}))
                    ' The high-limit port uses the same push-then-write pair; only the selector
                    ' member differs.
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the AlarmHighLimit Input",
                    {New LiteralParameter(IPMemoryElement.AlarmHighLimitToPiFactor, 2)}))

                Case port Is resource.AlarmDeadbandInput
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & resource.Index & " to specify the index of the element to read.",
                    {New IPDataParameter(resource.Index)}))
                    ' The deadband port completes the three alarm ports; each one writes a
                    ' different selector at the same block index.
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the AlarmDeadband Input",
                    {New LiteralParameter(IPMemoryElement.AlarmDeadbandToPiFactor, 2)}))

            End Select
        End Sub
        ''' <summary>
        ''' Same sequence as GenerateHardwareInput: base output, then index check, then write mode
        ''' only. Here the three alarm ports write the FanSpeedDigit selector members instead of the
        ''' PiFactor ones. The two methods match ports the same way, so an alarm port added to one
        ''' needs the matching Case in the other.
        ''' </summary>
        Protected Overrides Sub GenerateHardwareOutput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateHardwareOutput(compiler, node, generationMode, port)

            Dim resource = CType(node.Block, IP2BacnetHardwareOutput)

            ' The base output is already emitted when this check fails; only the alarm writes are
            ' skipped.
            If Not IPCompilation.VerifyResourceIndex(compiler, node.Block) Then
                Return
            End If

            ' Non-write modes add nothing beyond the base.
            If generationMode <> InstructionGenerationMode.WriteValue Then
                Return
            End If

            Select Case True
                Case port Is resource.AlarmLowLimitInput
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & resource.Index & " to specify the index of the element to read.",
                    {New IPDataParameter(resource.Index)}))
                    ' Low-limit write uses AlarmLowLimitToFanSpeedDigit at the block's own index.
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the AlarmLowLimit Input",
                    {New LiteralParameter(IPMemoryElement.AlarmLowLimitToFanSpeedDigit, 2)}))

                Case port Is resource.AlarmHighLimitInput
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & resource.Index & " to specify the index of the element to read.",
                    {New IPDataParameter(resource.Index)}))
                    ' High-limit write uses AlarmHighLimitToFanSpeedDigit at the same index.
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the AlarmHighLimit Input",
                    {New LiteralParameter(IPMemoryElement.AlarmHighLimitToFanSpeedDigit, 2)}))

                Case port Is resource.AlarmDeadbandInput
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & resource.Index & " to specify the index of the element to read.",
                    {New IPDataParameter(resource.Index)}))
                    ' Deadband write uses AlarmDeadbandToFanSpeedDigit at the same index.
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the AlarmDeadband Input",
                    {New LiteralParameter(IPMemoryElement.AlarmDeadbandToFanSpeedDigit, 2)}))

            End Select
        End Sub

        ''' <summary>
        ''' Adds nothing to the base floating-output generation.
        ''' </summary>
        Protected Overrides Sub GenerateFloatingOutput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateFloatingOutput(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base LCD screen generation.
        ''' </summary>
        Protected Overrides Sub GenerateLcdScreen(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateLcdScreen(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base real-time clock generation.
        ''' </summary>
        Protected Overrides Sub GenerateRealTimeClock(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateRealTimeClock(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base weather generation.
        ''' </summary>
        Protected Overrides Sub GenerateWeather(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateWeather(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base internal timer generation.
        ''' </summary>
        Protected Overrides Sub GenerateInternalTimer(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateInternalTimer(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base generic internal timer generation.
        ''' </summary>
        Protected Overrides Sub GenerateGenericInternalTimer(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateGenericInternalTimer(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Replaces the base timer generation entirely. No MyBase call is made, so everything an
        ''' IP2Timer emits comes from this method.
        ''' </summary>
        Protected Overrides Sub GenerateTimer(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            Dim timer = CType(node.Block, IP2Timer)

            ' An invalid index ends the method with nothing emitted.
            If Not IPCompilation.VerifyResourceIndex(compiler, node.Block) Then
                Return
            End If

            ' WriteValue serves the input ports. Every other mode goes to Case Else, which serves
            ' the two output ports.
            Select Case generationMode
                Case InstructionGenerationMode.WriteValue
                    Select Case True

                        ' InitValue requires Reset to be wired too. If Reset is not physically
                        ' connected, an error is recorded against the Reset port and nothing is
                        ' emitted. When Reset is connected, this case emits no instruction for
                        ' InitValue itself.
                        Case port Is timer.InitValueInput
                            If Not timer.ResetInput.IsConnectedPhysically Then
                                MyBase.Compiler.Output.AddError(node.Block, Nothing, timer.ResetInput, timer.Document, "When ""InitValue"" is connected, ""Reset"" must be connected too.", ErrorSeverity.Error)
                                Return
                            End If

                        ' Reset pushes the timer index and then uses the dedicated SetTimerValue
                        ' opcode rather than a property write.
                        Case port Is timer.ResetInput
                            MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & timer.Index & " to specify the index of the timer to set.",
                    {New IPDataParameter(timer.Index)}))
                            MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.SetTimerValue, "Set value of timer #" & timer.Index))


                        ' The Input port enables the timer through a property write with literal
                        ' selector 56, at the timer's own index.
                        Case port Is timer.InputInput
                            MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & timer.Index & " to specify the index of the element to enable.",
                    {New IPDataParameter(timer.Index)}))
                            MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Enable value of timer #" & timer.Index,
                    {New LiteralParameter(56, 2)}))

                    End Select

                ' Any mode other than WriteValue is treated here as a read of an output port.
                Case Else
                    Select Case True
                        ' The Output port pushes the index and reads the timer value through
                        ' literal selector 46.
                        Case port Is timer.OutputOutput

                            MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & timer.Index & " to specify the index of the element to read.",
                    {New IPDataParameter(timer.Index)}))
                            MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, "Read value of timer #" & timer.Index,
                    {New LiteralParameter(46, 2)}))
                        ' The Number output emits no read: the pushed constant Index + 1 is itself
                        ' the value. A timer at index 2 therefore yields 3.
                        Case port Is timer.NumberOutput
                            MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & timer.Index + 1 & " to specify the index for the Number output.",
                    {New IPDataParameter(timer.Index + 1)}))
                    End Select
            End Select
        End Sub

        ''' <summary>
        ''' Adds nothing to the base schedule generation.
        ''' </summary>
        Protected Overrides Sub GenerateSchedule(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateSchedule(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base calendar generation.
        ''' </summary>
        Protected Overrides Sub GenerateCalendar(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateCalendar(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Private and not an override, so it is reached only through its dispatch table entry,
        ''' with no base generation. Scene and brightness each have an input and an output port.
        ''' Writing and reading the same quantity use the same selector member, so a scene written
        ''' through LedLightsIndexToScene is read back through that selector.
        ''' </summary>
        Private Sub GenerateLedLights(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            ' An invalid index ends the method before anything is emitted.
            If Not IPCompilation.VerifyResourceIndex(compiler, node.Block) Then
                Return
            End If

            Dim leds = CType(node.Block, IP2LedLights)

            ' WriteValue serves the input ports; the Else branch treats every other mode as a read
            ' of the output ports.
            If generationMode = InstructionGenerationMode.WriteValue Then
                Select Case True
                    ' Scene input: push the block index, then write the scene selector.
                    Case port Is leds.SceneInput
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & leds.Index & " to specify the index of the element to write.",
                    {New IPDataParameter(leds.Index)}))
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write scene of LED lights #" & leds.Index,
                    {New LiteralParameter(IPMemoryElement.LedLightsIndexToScene, 2)}))
                    ' Brightness input: same index, brightness selector. Ports other than these
                    ' two emit nothing in write mode.
                    Case port Is leds.BrightnessInput
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & leds.Index & " to specify the index of the element to write.",
                    {New IPDataParameter(leds.Index)}))
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write brightness of LED lights #" & leds.Index,
                    {New LiteralParameter(IPMemoryElement.LedLightsIndexToBrightness, 2)}))
                End Select
            Else
                Select Case True
                    ' Scene output: push the index, then read the scene selector.
                    Case port Is leds.SceneOutput
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & leds.Index & " to specify the index of the element to read.",
                    {New IPDataParameter(leds.Index)}))
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, "Read scene of LED lights #" & leds.Index,
                    {New LiteralParameter(IPMemoryElement.LedLightsIndexToScene, 2)}))

                    ' Brightness output: same index, brightness selector. Any other port emits
                    ' nothing in read mode.
                    Case port Is leds.BrightnessOutput
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & leds.Index & " to specify the index of the element to read.",
                    {New IPDataParameter(leds.Index)}))
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, "Read brightness of LED lights #" & leds.Index,
                    {New LiteralParameter(IPMemoryElement.LedLightsIndexToBrightness, 2)}))
                End Select
            End If

        End Sub

        ''' <summary>
        ''' Adds nothing to the base advanced-math generation; all nine math function types listed
        ''' in the table arrive here.
        ''' </summary>
        Protected Overrides Sub GenerateAdvancedMath(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateAdvancedMath(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base psychrometric generation; all ten psychrometric types listed in
        ''' the table arrive here.
        ''' </summary>
        Protected Overrides Sub GeneratePsychrometric(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GeneratePsychrometric(compiler, node, generationMode, port)

        End Sub

        ''' <summary>
        ''' Adds nothing to the base PID loop generation.
        ''' </summary>
        Protected Overrides Sub GeneratePidLoop(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GeneratePidLoop(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Same pattern as GenerateHardwareInput, using the Float1 selector members for the three
        ''' alarm ports. The base output comes first, then the index check, then additions in write
        ''' mode only.
        ''' </summary>
        Protected Overrides Sub GenerateAnalogValue(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateAnalogValue(compiler, node, generationMode, port)

            Dim resource = CType(node.Block, IP2BacnetAnalogValue)

            If Not IPCompilation.VerifyResourceIndex(compiler, node.Block) Then
                Return
            End If

            If generationMode <> InstructionGenerationMode.WriteValue Then
                Return
            End If

            Select Case True

                Case port Is resource.AlarmLowLimitInput
                    ' The index is read through a cast to BacnetIPValueObject, so the Index member
                    ' declared on that type is used. This makes a difference only if the IP2 type
                    ' hides Index with a member of its own.
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CType(resource, Shapes.Blocks.IP.BacnetIPValueObject).Index & " to specify the index of the element to read.",
                            {New IPDataParameter(CType(resource, Shapes.Blocks.IP.BacnetIPValueObject).Index)}))
                    ' Low-limit write with AlarmLowLimitToFloat1 after the index push.
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the AlarmLowLimit Input",
                    {New LiteralParameter(IPMemoryElement.AlarmLowLimitToFloat1, 2)}))

                Case port Is resource.AlarmHighLimitInput
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CType(resource, Shapes.Blocks.IP.BacnetIPValueObject).Index & " to specify the index of the element to read.",
                            {New IPDataParameter(CType(resource, Shapes.Blocks.IP.BacnetIPValueObject).Index)}))
                    ' High-limit write with AlarmHighLimitToFloat1 after the index push.
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the AlarmHighLimit Input",
                    {New LiteralParameter(IPMemoryElement.AlarmHighLimitToFloat1, 2)}))

                Case port Is resource.AlarmDeadbandInput
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CType(resource, Shapes.Blocks.IP.BacnetIPValueObject).Index & " to specify the index of the element to read.",
                            {New IPDataParameter(CType(resource, Shapes.Blocks.IP.BacnetIPValueObject).Index)}))
                    ' Deadband write with AlarmDeadbandToFloat1 after the index push.
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the AlarmDeadband Input",
                    {New LiteralParameter(IPMemoryElement.AlarmDeadbandToFloat1, 2)}))

            End Select
        End Sub

        ''' <summary>
        ''' Adds nothing to the base binary value generation.
        ''' </summary>
        Protected Overrides Sub GenerateBinaryValue(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateBinaryValue(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base multistate value generation.
        ''' </summary>
        Protected Overrides Sub GenerateMultiStateValue(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateMultiStateValue(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base notification class generation.
        ''' </summary>
        Protected Overrides Sub GenerateNotificationClass(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateNotificationClass(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base network value generation.
        ''' </summary>
        Protected Overrides Sub GenerateNetworkValue(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateNetworkValue(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Declared Overridable, not Overrides, so it does not replace a base routine and
        ''' subclasses may override it. It makes no base call; all output for this block comes from
        ''' here.
        ''' </summary>
        Protected Overridable Sub GenerateControlNumericVariable(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            Dim resource = CType(node.Block, IP2ControlNumericVariable)

            If Not IPCompilation.VerifyResourceIndex(compiler, node.Block) Then
                Return
            End If

            ' In WriteValue mode the port is not checked: any input write goes to the
            ' ControlNumericVariable selector at the block index.
            If generationMode = InstructionGenerationMode.WriteValue Then
                MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & resource.Index & " to specify the index of the element to write.",
                    {New IPDataParameter(resource.Index)}))
                MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the control numeric variable value",
                {New LiteralParameter(IPMemoryElement.ControlNumericVariable, 2)}))
            Else
                Select Case True

                    ' The Output port pushes the index and reads the same selector that writes
                    ' use, so the value written is read back here.
                    Case port Is resource.OutputOutput
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & resource.Index & " to specify the index of the element to read.",
                        {New IPDataParameter(resource.Index)}))
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, "Read the control numeric variable",
                        {New LiteralParameter(IPMemoryElement.ControlNumericVariable, 2)}))
                    ' The Number output pushes the constant Index + 1 and nothing else, so a
                    ' variable at index 0 yields 1. Any other port emits nothing in read mode.
                    Case port Is resource.NumberOutput
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & resource.Index + 1 & " to specify the index for the Number output.",
                    {New IPDataParameter(resource.Index + 1)}))
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Unlike GenerateHardwareInput, this variant runs no index check and emits no PushData.
        ''' For the alarm ports it appends only WriteResourceProperty with the PiFactor selectors
        ''' after the base output.
        ''' </summary>
        Protected Overrides Sub GenerateGenericHardwareInput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateGenericHardwareInput(compiler, node, generationMode, port)

            Dim resource = CType(node.Block, IP2GenericBacnetHardwareInput)

            ' Only writes get the extra instruction; reads end after the base output.
            If generationMode <> InstructionGenerationMode.WriteValue Then
                Return
            End If

            Select Case True
                Case port Is resource.AlarmLowLimitInput
                    ' The low-limit selector matches the non-generic input variant.
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the AlarmLowLimit Input",
                    {New LiteralParameter(IPMemoryElement.AlarmLowLimitToPiFactor, 2)}))

                Case port Is resource.AlarmHighLimitInput
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the AlarmHighLimit Input",
                    {New LiteralParameter(IPMemoryElement.AlarmHighLimitToPiFactor, 2)}))

                Case port Is resource.AlarmDeadbandInput
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the AlarmDeadband Input",
                    {New LiteralParameter(IPMemoryElement.AlarmDeadbandToPiFactor, 2)}))
            End Select
        End Sub

        ''' <summary>
        ''' Generic counterpart of GenerateHardwareOutput: no index check and no index push. It
        ''' appends only the write with the FanSpeedDigit selectors, in WriteValue mode.
        ''' </summary>
        Protected Overrides Sub GenerateGenericHardwareOutput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateGenericHardwareOutput(compiler, node, generationMode, port)

            Dim resource = CType(node.Block, IP2GenericBacnetHardwareOutput)

            ' Non-write modes end after the base output.
            If generationMode <> InstructionGenerationMode.WriteValue Then
                Return
            End If

            Select Case True
                Case port Is resource.AlarmLowLimitInput
                    ' The low-limit selector matches the non-generic output variant.
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the AlarmLowLimit Input",
                    {New LiteralParameter(IPMemoryElement.AlarmLowLimitToFanSpeedDigit, 2)}))

                Case port Is resource.AlarmHighLimitInput
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the AlarmHighLimit Input",
                    {New LiteralParameter(IPMemoryElement.AlarmHighLimitToFanSpeedDigit, 2)}))

                Case port Is resource.AlarmDeadbandInput
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the AlarmDeadband Input",
                    {New LiteralParameter(IPMemoryElement.AlarmDeadbandToFanSpeedDigit, 2)}))
            End Select
        End Sub

        ''' <summary>
        ''' Adds nothing to the base generic floating-output generation.
        ''' </summary>
        Protected Overrides Sub GenerateGenericFloatingOutput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateGenericFloatingOutput(compiler, node, generationMode, port)

        End Sub

        ''' <summary>
        ''' Generic counterpart of GenerateAnalogValue: base output, then in WriteValue mode only a
        ''' Float1 selector write for the matched alarm port, with no index check or push here.
        ''' </summary>
        Protected Overrides Sub GenerateGenericAnalogValue(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateGenericAnalogValue(compiler, node, generationMode, port)

            Dim resource = CType(node.Block, IP2GenericBacnetAnalogValue)

            ' Reads add nothing beyond the base output.
            If generationMode <> InstructionGenerationMode.WriteValue Then
                Return
            End If

            Select Case True
                Case port Is resource.AlarmLowLimitInput
                    ' The low-limit selector matches the non-generic analog value variant.
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the AlarmLowLimit Input",
                    {New LiteralParameter(IPMemoryElement.AlarmLowLimitToFloat1, 2)}))

                Case port Is resource.AlarmHighLimitInput
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the AlarmHighLimit Input",
                    {New LiteralParameter(IPMemoryElement.AlarmHighLimitToFloat1, 2)}))

                Case port Is resource.AlarmDeadbandInput
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the AlarmDeadband Input",
                    {New LiteralParameter(IPMemoryElement.AlarmDeadbandToFloat1, 2)}))
            End Select
        End Sub

        ''' <summary>
        ''' Adds nothing to the base generic binary value generation.
        ''' </summary>
        Protected Overrides Sub GenerateGenericBinaryValue(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateGenericBinaryValue(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base generic multistate value generation.
        ''' </summary>
        Protected Overrides Sub GenerateGenericMultiStateValue(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateGenericMultiStateValue(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base generic network value generation.
        ''' </summary>
        Protected Overrides Sub GenerateGenericNetworkValue(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateGenericNetworkValue(compiler, node, generationMode, port)

        End Sub

        ''' <summary>
        ''' Adds nothing to the base generic timer generation.
        ''' </summary>
        Protected Overrides Sub GenerateGenericTimer(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateGenericTimer(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base generic PID loop generation.
        ''' </summary>
        Protected Overrides Sub GenerateGenericPidLoop(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateGenericPidLoop(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' After the base output, alarm ports for three measured quantities share three selectors
        ''' and are told apart only by the element index computed below. The index is computed
        ''' before the mode check but used only for writes.
        ''' </summary>
        Protected Overrides Sub GenerateSmartVueModule(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateSmartVueModule(compiler, node, generationMode, port)

            Dim resource = CType(node.Block, IP2SmartVueModule)
            ' The base is 5000 plus ten per module slot, counted from Index + 1. Module Index 0
            ' gives 5000 + 1 * 10 = 5010 for the space-temperature alarm ports.
            Dim index = 5000 + (resource.Index + 1) * 10

            ' Humidity alarm ports add 1, so module Index 0 gives 5011.
            If port Is resource.HumidityAlarmLowLimit OrElse port Is resource.HumidityAlarmHighLimit OrElse port Is resource.HumidityAlarmDeadband Then
                index += 1
            End If
            ' CO2 alarm ports add 2, so module Index 0 gives 5012. Space-temperature ports add
            ' nothing and keep the base value.
            If port Is resource.CO2AlarmLowLimit OrElse port Is resource.CO2AlarmHighLimit OrElse port Is resource.CO2AlarmDeadband Then
                index += 2
            End If

            ' Reads add nothing beyond the base output.
            If generationMode <> InstructionGenerationMode.WriteValue Then
                Return
            End If

            Select Case True

                ' Low limits of all three quantities write selector 293, high limits 292 and
                ' deadbands 294. The index computed above decides which quantity's limit is
                ' written.
                Case port Is resource.SpaceTempAlarmLowLimit OrElse port Is resource.HumidityAlarmLowLimit OrElse port Is resource.CO2AlarmLowLimit
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & index & " to specify the index of the element to read.",
                        {New IPDataParameter(index)}))
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the SmartVue AlarmLowLimit Input",
                        {New LiteralParameter(293, 2)}))

                Case port Is resource.SpaceTempAlarmHighLimit OrElse port Is resource.HumidityAlarmHighLimit OrElse port Is resource.CO2AlarmHighLimit
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & index & " to specify the index of the element to read.",
                        {New IPDataParameter(index)}))
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the SmartVue AlarmHighLimit Input",
                        {New LiteralParameter(292, 2)}))

                Case port Is resource.SpaceTempAlarmDeadband OrElse port Is resource.HumidityAlarmDeadband OrElse port Is resource.CO2AlarmDeadband
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & index & " to specify the index of the element to read.",
                        {New IPDataParameter(index)}))
                    MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, "Write the SmartVue AlarmDeadband Input",
                        {New LiteralParameter(294, 2)}))

            End Select
        End Sub

        ''' <summary>
        ''' Adds nothing to the base register generation for this module family.
        ''' </summary>
        Protected Overrides Sub GenerateSmartVueRegister(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateSmartVueRegister(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base register selector generation.
        ''' </summary>
        Protected Overrides Sub GenerateSmartVueRegisterSelector(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateSmartVueRegisterSelector(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base condition generation.
        ''' </summary>
        Protected Overrides Sub GenerateSmartVueCondition(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateSmartVueCondition(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base condition selector generation.
        ''' </summary>
        Protected Overrides Sub GenerateSmartVueConditionSelector(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateSmartVueConditionSelector(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base differential pressure generation.
        ''' </summary>
        Protected Overrides Sub GenerateDiffPressure(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateDiffPressure(compiler, node, generationMode, port)

        End Sub

        ''' <summary>
        ''' Adds nothing to the base internal actuator generation.
        ''' </summary>
        Protected Overrides Sub GenerateInternalActuator(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateInternalActuator(compiler, node, generationMode, port)

        End Sub

        ''' <summary>
        ''' Adds nothing to the base Modbus device generation.
        ''' </summary>
        Protected Overrides Sub GenerateModbusDevice(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateModbusDevice(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base IsNull generation.
        ''' </summary>
        Protected Overrides Sub GenerateIsNull(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateIsNull(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base device info generation.
        ''' </summary>
        Protected Overrides Sub GenerateDeviceInfo(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateDeviceInfo(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base light and sunblind input generation.
        ''' </summary>
        Protected Overrides Sub GenerateLightSunblindInput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateLightSunblindInput(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base light output generation.
        ''' </summary>
        Protected Overrides Sub GenerateLightOutput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateLightOutput(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Adds nothing to the base sunblind output generation.
        ''' </summary>
        Protected Overrides Sub GenerateSunblindOutput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateSunblindOutput(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Runs the base generation, then in ReadValue mode adds reads for three motion-sensor
        ''' status ports. Unlike most handlers here, this one adds output only in ReadValue mode;
        ''' WriteValue adds nothing.
        ''' </summary>
        Protected Overrides Sub GenerateMultiSensor(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateMultiSensor(compiler, node, generationMode, port)

            ' The index check follows the base call, so a failure skips only the additions below.
            If Not IPCompilation.VerifyResourceIndex(compiler, node.Block) Then
                Return
            End If
            Dim resource = CType(node.Block, IP2MultiSensor)

            ' The block index is packed into the upper bits, and each read case ORs the port's
            ' output number into the low 16 bits. With Index 3 and output number 2: 3 << 16 =
            ' 196608, and 196608 Or 2 = 196610. An output number of 65536 or more would overlap
            ' the index bits.
            Dim index As Integer = resource.Index << 16

            If generationMode = InstructionGenerationMode.ReadValue Then

                Select Case True

                    Case port Is resource.SensorMotionReliabilityOutput
                        ' The OR happens inside each case, so the output number is combined once,
                        ' for the matched port only. Reliability is then read directly with
                        ' selector 162.
                        index = index Or resource.GetOutputNumberFromPort(port)
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & index & " to specify the index of the element to read.",
                        {New IPDataParameter(index)}))
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, "Read the Reliability value.",
                            {New LiteralParameter(162, 2)}))

                    ' Fault reads the status flags with selector 160, shifts them right by
                    ' StatusFlagsBitNumberFault and ANDs with 1, leaving 0 or 1. If the bit number
                    ' were 1 and the flags 0110 in binary, the shift gives 011 and the mask gives
                    ' 1.
                    Case port Is resource.SensorMotionFaultOutput
                        index = index Or resource.GetOutputNumberFromPort(port)
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & index & " to specify the index for the Fault output.",
                                    {New IPDataParameter(index)}))
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, "Read the MultiSensor",
                                    {New LiteralParameter(160, 2)}))
                        ' The flags are read first and the shift count is pushed after them, so
                        ' BitShiftRight sees the flags below the count. Pushing 1 before
                        ' BitwiseAnd then keeps only the lowest bit.
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & IP2MultiSensor.StatusFlagsBitNumberFault & " to specify the number of bits to shift.",
                                    {New IPDataParameter(IP2MultiSensor.StatusFlagsBitNumberFault)}))
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", {New IPDataParameter(1)}))
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))

                    ' OutOfService uses the same read, shift and mask sequence as Fault, with
                    ' StatusFlagsBitNumberOutOfService as the shift count, so it also yields 0 or
                    ' 1.
                    Case port Is resource.SensorMotionOutOfServiceOutput
                        index = index Or resource.GetOutputNumberFromPort(port)
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & index & " to specify the index of the element to read.",
                            {New IPDataParameter(index)}))
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, "Read the StatusFlags of the MultiSensor",
                            {New LiteralParameter(160, 2)}))
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & IP2MultiSensor.StatusFlagsBitNumberOutOfService & " to specify the number of bits to shift.",
                            {New IPDataParameter(IP2MultiSensor.StatusFlagsBitNumberOutOfService)}))
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", {New IPDataParameter(1)}))
                        MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))

                End Select
            End If
        End Sub

        ''' <summary>
        ''' Adds nothing to the base generic extension generation.
        ''' </summary>
        Protected Overrides Sub GenerateGenericExtension(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateGenericExtension(compiler, node, generationMode, port)
        End Sub

        ''' <summary>
        ''' Private and reached only through its dispatch table entry, with no base generation. The
        ''' block's ports are matched to sensors by port name, not by reference, and each sensor is
        ''' read at its own Id.
        ''' </summary>
        Private Sub GenerateInternalSensors(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            ' An invalid index ends the method before the sensor lookup, so no error is reported
            ' for the port.
            If Not IPCompilation.VerifyResourceIndex(compiler, node.Block) Then
                Return
            End If

            Dim data = CType(node.Block, IP2InternalSensors)
            ' CType throws InvalidCastException if the block's resource is of another type.
            Dim resource = CType(data.IndexProperty.Resource, IP2InternalSensorsResource)

            'See if the port matches one of the sensors from the resource definition.
            Dim sensor As IIP2InternalSensorInfo = resource.Definition?.Sensors.GetSensorFromName(port.Name)
            ' The result is Nothing when no sensor has the port's name, or when the resource has
            ' no definition, because ?. makes the whole chain Nothing. In that case the method
            ' records an error on the port, sets the block's compilation state to False and emits
            ' nothing.
            If sensor Is Nothing Then
                compiler.Output.AddError(data, Nothing, port, data.Document, $"{port.Name} is not a supported internal sensor.", ErrorSeverity.Error)
                compiler.SetCompilationState(Of Boolean?)(data, False)
                Return
            End If

            ' Only reads produce code. The sensor's Id, not the block index, is pushed as the
            ' element index, and selector 304 reads the value. Write mode emits nothing even for a
            ' known sensor.
            If generationMode = InstructionGenerationMode.ReadValue Then
                MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & sensor.Id & " to specify the index of the element to read.",
                    {New IPDataParameter(sensor.Id)}))
                MyBase.Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, "Read the sensor value.",
                    {New LiteralParameter(304, 2)}))
            End If
        End Sub

        ''' <summary>
        ''' Adds nothing to the base dynamic assembly loader generation.
        ''' </summary>
        Protected Overrides Sub GenerateDynamicAssemblyLoader(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
            MyBase.GenerateDynamicAssemblyLoader(compiler, node, generationMode, port)
        End Sub
#End Region

    End Class
End Namespace
