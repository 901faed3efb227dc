' Builds the EDE export for a BACnet/IP project. For each used resource of a supported kind it
' builds a text line through FormatLineEDE, then writes everything to EdeFilePath in one
' File.WriteAllText call. WriteEdeData is the entry point and dispatches on each resource's exact
' runtime type to a private builder for that kind. The builders share the StateTexts collection,
' whose Add returns the number written into the state-text column, and the FloatingPairs set,
' which records the floating output pairs already written. Builders for disconnected inputs,
' unassigned outputs and the second half of a floating pair return Nothing, and those results are
' skipped; a sunblind output yields two lines.
Imports System.Text
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Properties

Namespace Platforms.IP
    ''' <summary>
    ''' Exporter for the IP device platform; construction only sets DeviceInstance, and all of the
    ''' export work is in the WriteEdeData override.
    ''' </summary>
    Public Class EdeExport
        Inherits EdeExporterBase

        Private Const BooleanActiveInactive As Integer = 1

        ''' <summary>
        ''' Sets DeviceInstance to -1; nothing in this class assigns it again, so every
        ''' FormatLineEDE call below passes whatever DeviceInstance then holds as its device
        ''' argument.
        ''' </summary>
        Public Sub New(ByVal project As Project, ByVal filename As String)
            MyBase.New(project, filename)
            DeviceInstance = -1
        End Sub

        ''' <summary> Adds the EDE data into the given string builder </summary>
        Protected Overrides Sub WriteEdeData(stringBuilder As System.Text.StringBuilder)
            ' The platform's InheritedTypesSurrogateResolver maps each expected resource type to
            ' the concrete type used on this platform, and the Case values below are those
            ' resolved types.
            Dim platform = Project.DevicePlatform
            For Each resourceObject In Project.ResourceManager.UsedResources
                ' Select Case compares the exact runtime type with each resolved type in order
                ' until one is equal, so a resource of a further subclass, or of any kind not
                ' listed, matches no Case and produces no line.
                Select Case resourceObject.GetType()
                    Case platform.InheritedTypesSurrogateResolver.Resolve(GetType(BacnetIPHardwareInputResource))
                        ' The hardware input and output builders can return Nothing (disconnected
                        ' input, unassigned output, or a floating pair already written); that
                        ' result is skipped so no blank line is appended.
                        Dim ede = GetIPHardwareInputEDE(CType(resourceObject, BacnetIPHardwareInputResource))
                        If Not IsNothing(ede) Then
                            stringBuilder.AppendLine(ede)
                        End If
                    Case platform.InheritedTypesSurrogateResolver.Resolve(GetType(BacnetIPHardwareOutputResource))
                        Dim ede = GetIPHardwareOutputEDE(CType(resourceObject, BacnetIPHardwareOutputResource))
                        If Not IsNothing(ede) Then
                            stringBuilder.AppendLine(ede)
                        End If
                    Case platform.InheritedTypesSurrogateResolver.Resolve(GetType(BacnetIPVavDiffPressureResource))
                        ' From here on, results are appended without a Nothing check.
                        stringBuilder.AppendLine(GetIPVavDiffPressureEDE(CType(resourceObject, BacnetIPVavDiffPressureResource)))
                    Case platform.InheritedTypesSurrogateResolver.Resolve(GetType(BacnetIPVavActuatorPositionResource))
                        stringBuilder.AppendLine(GetIPVavActuatorPositionEDE(CType(resourceObject, BacnetIPVavActuatorPositionResource)))
                    Case platform.InheritedTypesSurrogateResolver.Resolve(GetType(BacnetIPVavActuatorCommandResource))
                        stringBuilder.AppendLine(GetIPVavActuatorCommandEDE(CType(resourceObject, BacnetIPVavActuatorCommandResource)))
                    Case platform.InheritedTypesSurrogateResolver.Resolve(GetType(BacnetIPSmartVueObjectResource))
                        stringBuilder.AppendLine(GetIPSmartVueModuleEDE(CType(resourceObject, BacnetIPSmartVueObjectResource)))
                    Case platform.InheritedTypesSurrogateResolver.Resolve(GetType(BacnetIPMultiSensorObjectResource))
                        stringBuilder.AppendLine(GetIPMultiSensorObjectEDE(CType(resourceObject, BacnetIPMultiSensorObjectResource)))
                    Case platform.InheritedTypesSurrogateResolver.Resolve(GetType(BacnetIPAnalogValueResource))
                        stringBuilder.AppendLine(GetIPAnalogValueEDE(CType(resourceObject, BacnetIPAnalogValueResource)))
                    Case platform.InheritedTypesSurrogateResolver.Resolve(GetType(BacnetIPBinaryValueResource))
                        stringBuilder.AppendLine(GetIPBinaryValueEDE(CType(resourceObject, BacnetIPBinaryValueResource)))
                    Case platform.InheritedTypesSurrogateResolver.Resolve(GetType(BacnetIPMultiStateValueResource))
                        stringBuilder.AppendLine(GetIPMultiStateValueEDE(CType(resourceObject, BacnetIPMultiStateValueResource)))
                    Case platform.InheritedTypesSurrogateResolver.Resolve(GetType(BacnetIPCalendarResource))
                        stringBuilder.AppendLine(GetIPCalendarEDE(CType(resourceObject, BacnetIPCalendarResource)))
                    Case platform.InheritedTypesSurrogateResolver.Resolve(GetType(BacnetIPScheduleResource))
                        stringBuilder.AppendLine(GetIPScheduleEDE(CType(resourceObject, BacnetIPScheduleResource)))
                    Case platform.InheritedTypesSurrogateResolver.Resolve(GetType(BacnetIPPidResource))
                        stringBuilder.AppendLine(GetIPPidEDE(CType(resourceObject, BacnetIPPidResource)))
                    Case platform.InheritedTypesSurrogateResolver.Resolve(GetType(BacnetIPLightOutputResource))
                        stringBuilder.AppendLine(GetIPLightOutputEDE(CType(resourceObject, BacnetIPLightOutputResource)))
                    Case platform.InheritedTypesSurrogateResolver.Resolve(GetType(BacnetIPSunblindOutputResource))
                        ' A sunblind output returns two lines joined by one newline; AppendLine
                        ' adds the newline after the second line.
                        stringBuilder.AppendLine(GetIPSunblindOutputEDE(CType(resourceObject, BacnetIPSunblindOutputResource)))
                    Case platform.InheritedTypesSurrogateResolver.Resolve(GetType(BacnetIPLightAndSunblindModuleInputResource))
                        stringBuilder.AppendLine(GetIPLightAndSunblindModuleInputEDE(CType(resourceObject, BacnetIPLightAndSunblindModuleInputResource)))
                End Select
            Next
            ' Writes the builder's whole content, including anything it held before this method
            ' ran, and replaces any existing file at EdeFilePath. Nothing reaches disk until every
            ' resource has been processed, so an exception in a builder leaves an existing file
            ' untouched.
            IO.File.WriteAllText(EdeFilePath, stringBuilder.ToString())
        End Sub

        ''' <summary>
        ''' Builds a hardware input line: SignalInterpretation decides the object type number, the
        ''' number formats and which of the range, alarm, state and unit columns are filled. A
        ''' disconnected input returns Nothing.
        ''' </summary>
        Private Function GetIPHardwareInputEDE(ByVal resourceObject As BacnetIPHardwareInputResource) As String

            Dim objectType As Integer
            Dim ede, uniqueKey, SignalTypeText, Description As String
            ' GetUniqueKey runs before the Disconnected check, so it is called even for inputs
            ' that end up producing no line.
            uniqueKey = GetUniqueKey(resourceObject.Name)
            SignalTypeText = resourceObject.Name
            Dim instance = resourceObject.GetObjectIdentifier.InstanceId
            ' A Nothing or empty description becomes an empty string, as in most builders below.
            Description = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)
            Dim PresentValueFormat = "{0}"
            ' Every optional column starts as an empty string and stays empty unless a case below
            ' fills it.
            Dim LowNoAlarmToleranceValue As Object = ""
            Dim HighNoAlarmToleranceValue As Object = ""
            Dim MinEngineeringValue As Object = ""
            Dim MaxEngineringValue As Object = ""
            Dim StateText As Object = ""
            Dim ObjectUnit As Object = ""


            Dim defaultProperty As PropertyWithUnits(Of Single)
            Dim [Default] As Object
            ' An interpretation that no Case matches leaves objectType at 0 and all optional
            ' columns empty, and it still produces a line.
            Select Case resourceObject.SignalInterpretation.Value
                Case BacnetIPInputSignalInterpretation.Disconnected
                    ede = Nothing
                    Return ede
                Case BacnetIPInputSignalInterpretation.Digital
                    ' Digital inputs use object type 3, the number the multi-sensor builder writes
                    ' for ObjectType.BinaryInput. The state text is the number StateTexts.Add
                    ' returns for the resource format, printed without decimals; when the format
                    ' is unsupported, Add is not called and the column stays empty.
                    objectType = 3
                    PresentValueFormat = "{0:0}"
                    StateText = If(StateTexts.IsSupportedFormat(resourceObject.ResourceFormat), String.Format(PresentValueFormat, StateTexts.Add(resourceObject.ResourceFormat)), String.Empty)

                Case BacnetIPInputSignalInterpretation.Linear
                    objectType = 0

                    ' "{0:0.0#####}" keeps one to six decimals, so 100 prints as "100.0" and
                    ' 0.1234567 as "0.123457". Linear is the only interpretation that fills the
                    ' engineering range.
                    PresentValueFormat = "{0:0.0#####}"
                    MinEngineeringValue = String.Format(PresentValueFormat, resourceObject.Minimum.Value)
                    MaxEngineringValue = String.Format(PresentValueFormat, resourceObject.Maximum.Value)
                    ' Alarm limits depend on the LimitEnable flags of the alarm object. Each
                    ' enabled limit is rounded to two decimals with banker's rounding: a HighLimit
                    ' of 21.125 becomes 21.12 and 21.375 becomes 21.38. A disabled limit leaves
                    ' its column empty.
                    If resourceObject.AlarmEnabled Then
                        If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.highLimit.value Then
                            HighNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("HighLimit").Value, 2, MidpointRounding.ToEven)
                        End If
                        If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.lowLimit.value Then
                            LowNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LowLimit").Value, 2, MidpointRounding.ToEven)
                        End If
                    End If
                    ' The unit column holds the integer Id of UnitFromObject, or an empty string
                    ' when UnitFromObject is Nothing.
                    ObjectUnit = If(resourceObject.UnitFromObject Is Nothing, String.Empty, CInt(resourceObject.UnitFromObject.Id))
                Case BacnetIPInputSignalInterpretation.MultiLevel
                    ' Multi-level inputs use object type 13, the same number used for light and
                    ' sunblind module inputs. They get a state text exactly as digital inputs do,
                    ' but no unit.
                    objectType = 13
                    PresentValueFormat = "{0:0}"
                    StateText = If(StateTexts.IsSupportedFormat(resourceObject.ResourceFormat), String.Format(PresentValueFormat, StateTexts.Add(resourceObject.ResourceFormat)), String.Empty)


                Case BacnetIPInputSignalInterpretation.Pulse
                    ' Pulse, SetpointOffset, TransTable and Thermistor inputs fill the alarm
                    ' limits and unit as Linear does but leave the engineering range empty. Pulse
                    ' differs from the other three only in using object type 24 instead of 0.
                    objectType = 24
                    PresentValueFormat = "{0:0.0#####}"
                    If resourceObject.AlarmEnabled Then
                        If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.highLimit.value Then
                            HighNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("HighLimit").Value, 2, MidpointRounding.ToEven)
                        End If
                        If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.lowLimit.value Then
                            LowNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LowLimit").Value, 2, MidpointRounding.ToEven)
                        End If
                    End If
                    ObjectUnit = If(resourceObject.UnitFromObject Is Nothing, String.Empty, CInt(resourceObject.UnitFromObject.Id))

                Case BacnetIPInputSignalInterpretation.SetpointOffset
                    ' Same handling as Pulse, with object type 0.
                    objectType = 0
                    PresentValueFormat = "{0:0.0#####}"
                    If resourceObject.AlarmEnabled Then
                        If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.highLimit.value Then
                            HighNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("HighLimit").Value, 2, MidpointRounding.ToEven)
                        End If
                        If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.lowLimit.value Then
                            LowNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LowLimit").Value, 2, MidpointRounding.ToEven)
                        End If
                    End If
                    ObjectUnit = If(resourceObject.UnitFromObject Is Nothing, String.Empty, CInt(resourceObject.UnitFromObject.Id))

                Case BacnetIPInputSignalInterpretation.TransTable
                    objectType = 0
                    PresentValueFormat = "{0:0.0#####}"
                    If resourceObject.AlarmEnabled Then
                        If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.highLimit.value Then
                            HighNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("HighLimit").Value, 2, MidpointRounding.ToEven)
                        End If
                        If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.lowLimit.value Then
                            LowNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LowLimit").Value, 2, MidpointRounding.ToEven)
                        End If
                    End If
                    ObjectUnit = If(resourceObject.UnitFromObject Is Nothing, String.Empty, CInt(resourceObject.UnitFromObject.Id))

                Case BacnetIPInputSignalInterpretation.Thermistor
                    objectType = 0
                    PresentValueFormat = "{0:0.0#####}"
                    If resourceObject.AlarmEnabled Then
                        If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.highLimit.value Then
                            HighNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("HighLimit").Value, 2, MidpointRounding.ToEven)
                        End If
                        If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.lowLimit.value Then
                            LowNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LowLimit").Value, 2, MidpointRounding.ToEven)
                        End If
                    End If
                    ObjectUnit = If(resourceObject.UnitFromObject Is Nothing, String.Empty, CInt(resourceObject.UnitFromObject.Id))


            End Select
            ' The default column is computed after the Select for every interpretation. A Single
            ' default uses "{0:0.0####}" (one to five decimals, e.g. 20 gives "20.0"); any other
            ' value type uses ToString(). This overwrites PresentValueFormat, but the range
            ' columns were already formatted with the six-decimal format above.
            defaultProperty = resourceObject.Default
            [Default] = ""
            If defaultProperty.ValueType.Name = "Single" Then
                PresentValueFormat = "{0:0.0####}"
                [Default] = String.Format(PresentValueFormat, defaultProperty.Value)
            Else
                [Default] = defaultProperty.Value.ToString()
            End If
            If TypeOf MinEngineeringValue IsNot String Then
                PresentValueFormat = "{0:0.0####}"
                MinEngineeringValue = String.Format(PresentValueFormat, MinEngineeringValue)
                MaxEngineringValue = String.Format(PresentValueFormat, MaxEngineringValue)
            End If

            ' HasPriorityTable becomes "Y" or "N". The literal after it is "Y" here, while the
            ' hardware output and calendar builders pass "N".
            ede = FormatLineEDE(uniqueKey, DeviceInstance, SignalTypeText, objectType, instance, Description, [Default], MinEngineeringValue, MaxEngineringValue, If(resourceObject.HasPriorityTable, "Y", "N"), "Y", HighNoAlarmToleranceValue, LowNoAlarmToleranceValue, StateText, ObjectUnit)

            Return ede


        End Function

        ''' <summary>
        ''' Builds a hardware output line. A floating output is one half of a pair, and the pair is
        ''' written once under the floating resource's name and description; other signal types use
        ''' the output's own name and description. Returns Nothing for an unassigned output or for
        ''' the second half of a pair already written.
        ''' </summary>
        Private Function GetIPHardwareOutputEDE(ByVal resourceObject As BacnetIPHardwareOutputResource) As String

            Dim objectType As Integer
            Dim ede, uniqueKey, SignalTypeText, Description As String
            SignalTypeText = ""
            Description = ""
            Dim PresentValueFormat = "{0}"
            Dim MaxEngineeringValue As Object = ""
            Dim MinEngineringValue As Object = ""
            Dim HightNoAlarmToleranceValue As Object = ""
            Dim LowNoAlarmToleranceValue As Object = ""
            Dim StateText As Object = ""
            Dim ObjectUnit As Object = ""

            If resourceObject.SignalType.Value <> BacnetIPOutputSignalType.Floating Then
                uniqueKey = GetUniqueKey(resourceObject.Name)
                SignalTypeText = resourceObject.Name
                ' Unlike the other builders, this description is passed as it is, without
                ' replacing Nothing by an empty string.
                Description = resourceObject.Description

            Else
                ' FloatingPairs persists across calls, so the first output of a pair met in
                ' UsedResources adds the pair's Index and writes the line, and the other output
                ' finds that Index and returns Nothing. For example, if outputs A and B share
                ' floating resource Index 1, A adds 1 and is written, and B is skipped.
                Dim floatingResource = resourceObject.GetFloatingResource
                If FloatingPairs.Contains(floatingResource.Index) Then
                    Return Nothing
                Else
                    FloatingPairs.Add(floatingResource.Index)
                    uniqueKey = GetUniqueKey(floatingResource.Name)
                    SignalTypeText = floatingResource.Name
                    Description = floatingResource.Description
                End If
            End If
            ' The instance always comes from the output itself, so a floating pair's line carries
            ' the instance of whichever output of the pair came first.
            Dim instance = resourceObject.GetObjectIdentifier.InstanceId

            Select Case resourceObject.SignalType.Value

                ' An unassigned output yields no line, although GetUniqueKey has already been
                ' called for its name above.
                Case BacnetIPOutputSignalType.Unassigned
                    ede = Nothing
                    Return ede
                Case BacnetIPOutputSignalType.Digital
                    ' Digital outputs use object type 4, the number the light output builder
                    ' writes for ObjectType.BinaryOutput. The "{0:0}" format also governs the
                    ' default below, so a Single default of 1 prints as "1".
                    objectType = 4
                    PresentValueFormat = "{0:0}"
                    StateText = If(StateTexts.IsSupportedFormat(resourceObject.ResourceFormat), String.Format(PresentValueFormat, StateTexts.Add(resourceObject.ResourceFormat)), String.Empty)

                ' Both analog signal types use object type 1 and pass Minimum and Maximum as raw
                ' values, whereas the hardware input builder turns its range into formatted
                ' strings.
                Case BacnetIPOutputSignalType.Analog0To10Volts, BacnetIPOutputSignalType.Analog0To20Milliamps
                    objectType = 1
                    PresentValueFormat = "{0:0.0#####}"
                    MinEngineringValue = resourceObject.Minimum.Value
                    MaxEngineeringValue = resourceObject.Maximum.Value
                    If resourceObject.AlarmEnabled Then
                        If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.highLimit.value Then
                            HightNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("HighLimit").Value, 2, MidpointRounding.ToEven)
                        End If
                        If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.lowLimit.value Then
                            LowNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LowLimit").Value, 2, MidpointRounding.ToEven)
                        End If
                    End If
                    ObjectUnit = CInt(resourceObject.ObjectUnit.Value)
                ' PWM and floating outputs also use object type 1 and fill the alarm limits and
                ' unit, but leave the range empty.
                Case BacnetIPOutputSignalType.PulseWidthModulation, BacnetIPOutputSignalType.Floating
                    objectType = 1
                    PresentValueFormat = "{0:0.0#####}"
                    If resourceObject.AlarmEnabled Then
                        If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.highLimit.value Then
                            HightNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("HighLimit").Value, 2, MidpointRounding.ToEven)
                        End If
                        If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.lowLimit.value Then
                            LowNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LowLimit").Value, 2, MidpointRounding.ToEven)
                        End If
                    End If
                    ObjectUnit = CInt(resourceObject.ObjectUnit.Value)
            End Select
            ' Only a Single default is written, with the format chosen by the case above (1 gives
            ' "1.0" for analog types and "1" for digital). Any other value type leaves the default
            ' column empty.
            Dim defaultProperty = resourceObject.Default
            Dim [Default] As Object = ""
            If defaultProperty.ValueType.Name = "Single" Then
                [Default] = String.Format(PresentValueFormat, defaultProperty.Value)

            End If
            ' Outputs pass "N" as the literal after the priority flag, unlike inputs and values.
            ede = FormatLineEDE(uniqueKey, DeviceInstance, SignalTypeText, objectType, instance, Description, [Default], MinEngineringValue, MaxEngineeringValue, If(resourceObject.HasPriorityTable, "Y", "N"), "N", HightNoAlarmToleranceValue, LowNoAlarmToleranceValue, StateText, ObjectUnit)


            Return ede


        End Function

        ''' <summary>
        ''' Analog value line: object type 2, a default with one to six decimals, no range, and
        ''' alarm limits rounded to two decimals as for hardware inputs.
        ''' </summary>
        Private Function GetIPAnalogValueEDE(ByVal resourceObject As BacnetIPAnalogValueResource) As String
            Dim uniqueKey = GetUniqueKey(resourceObject.Name)
            Dim SignalTypeText = resourceObject.Name
            Dim oject_Type = 2
            Dim instance = resourceObject.GetObjectIdentifier.InstanceId
            Dim description = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)
            Dim DefaultValue As Object = String.Format("{0:0.0#####}", resourceObject.DefaultValue.Value)
            Dim HightNoAlarmToleranceValue As Object = ""
            Dim LowNoAlarmToleranceValue As Object = ""

            If resourceObject.AlarmEnabled Then

                If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.highLimit.value Then
                    HightNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("HighLimit").Value, 2, MidpointRounding.ToEven)
                End If
                If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.lowLimit.value Then
                    LowNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LowLimit").Value, 2, MidpointRounding.ToEven)
                End If
            End If
            ' The unit column is the integer value of ObjectUnit.Value, converted with CInt.
            Dim ObjectUnit As Object = CInt(resourceObject.ObjectUnit.Value)

            Return FormatLineEDE(uniqueKey, DeviceInstance, SignalTypeText, oject_Type, instance, description, DefaultValue, "", "", If(resourceObject.HasPriorityTable, "Y", "N"), "Y", HightNoAlarmToleranceValue, LowNoAlarmToleranceValue, "", ObjectUnit)

        End Function

        ''' <summary>
        ''' Binary value line: object type 5, with the default printed without decimals.
        ''' </summary>
        Private Function GetIPBinaryValueEDE(ByVal resourceObject As BacnetIPBinaryValueResource) As String
            Dim uniqueKey = GetUniqueKey(resourceObject.Name)
            Dim SignalTypeText = resourceObject.Name
            Dim oject_Type = 5
            Dim instance = resourceObject.GetObjectIdentifier.InstanceId
            Dim description = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)
            Dim DefaultValue As Object = String.Format("{0:0}", resourceObject.DefaultValue.Value)
            ' When the format is unsupported, the state text falls back to the integer 1 rather
            ' than the empty string the other builders use.
            Dim StateText = If(StateTexts.IsSupportedFormat(resourceObject.ResourceFormat), String.Format("{0:0}", StateTexts.Add(resourceObject.ResourceFormat)), 1)

            Return FormatLineEDE(uniqueKey, DeviceInstance, SignalTypeText, oject_Type, instance, description, DefaultValue, "", "", If(resourceObject.HasPriorityTable, "Y", "N"), "Y", "", "", StateText, "")

        End Function

        ''' <summary>
        ''' Multi-state value line: object type 19, a default without decimals, and a state text
        ''' built as for digital inputs.
        ''' </summary>
        Private Function GetIPMultiStateValueEDE(ByVal resourceObject As BacnetIPMultiStateValueResource) As String
            Dim uniqueKey = GetUniqueKey(resourceObject.Name)
            Dim SignalTypeText = resourceObject.Name
            Dim oject_Type = 19
            Dim instance = resourceObject.GetObjectIdentifier.InstanceId
            Dim description = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)
            Dim DefaultValue As Object = String.Format("{0:0}", resourceObject.DefaultValue.Value)
            Dim stateText As Object = If(StateTexts.IsSupportedFormat(resourceObject.ResourceFormat), String.Format("{0:0}", StateTexts.Add(resourceObject.ResourceFormat)), String.Empty)

            Return FormatLineEDE(uniqueKey, DeviceInstance, SignalTypeText, oject_Type, instance, description, DefaultValue, "", "", If(resourceObject.HasPriorityTable, "Y", "N"), "Y", "", "", stateText, "")

        End Function

        ''' <summary>
        ''' Calendar line: object type 6, with no default, range, alarm or unit columns. The state
        ''' text is taken from the calendar shape sharing this resource's Index.
        ''' </summary>
        Private Function GetIPCalendarEDE(ByVal resourceObject As BacnetIPCalendarResource) As String

            Dim uniqueKey = GetUniqueKey(resourceObject.Name)
            Dim SignalTypeText = resourceObject.Name
            Dim oject_Type = 6
            Dim instance = resourceObject.GetObjectIdentifier.InstanceId
            Dim description = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)
            Dim StateText As Object = ""


            Dim objCalendarList = Project.GetShapesOfType(GetType(BacnetIPCalendar))
            ' DefaultIfEmpty(Nothing).FirstOrDefault yields the first matching shape or Nothing;
            ' if several calendar shapes share the Index, only the first one GetShapesOfType
            ' returns counts.
            Dim myobjCalendar = (From cal As BacnetIPCalendar In objCalendarList
                                 Where cal.Index = resourceObject.Index).DefaultIfEmpty(Nothing).FirstOrDefault

            If Not IsNothing(myobjCalendar) Then
                ' The "CurrentState" port format is added to StateTexts without the
                ' IsSupportedFormat check the schedule builder makes, and the returned value is
                ' stored unformatted.
                StateText = StateTexts.Add(myobjCalendar.OutputPorts("CurrentState").Format)
            End If

            ' Calendars pass "N" as the literal after the priority flag.
            Return FormatLineEDE(uniqueKey, DeviceInstance, SignalTypeText, oject_Type, instance, description, "", "", "", If(resourceObject.HasPriorityTable, "Y", "N"), "N", "", "", StateText, "")

        End Function

        ''' <summary>
        ''' Builds a schedule line. The state text comes from the "CurrentState" output format of
        ''' the schedule shape with the same Index. It stays empty when no such shape exists or
        ''' its format is unsupported.
        ''' </summary>
        Private Function GetIPScheduleEDE(ByVal resourceObject As BacnetIPScheduleResource) As String

            Dim uniqueKey = GetUniqueKey(resourceObject.Name)
            Dim SignalTypeText = resourceObject.Name
            ' Schedules use object type 17.
            Dim oject_Type = 17
            Dim instance = resourceObject.GetObjectIdentifier.InstanceId
            Dim description = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)
            Dim StateText As Object = ""


            Dim objScheduleList = Project.GetShapesOfType(GetType(BacnetIPSchedule))
            ' As for calendars, the first schedule shape with a matching Index wins when several
            ' match.
            Dim myobjSchedule = (From sch As BacnetIPSchedule In objScheduleList
                                 Where sch.Index = resourceObject.Index).DefaultIfEmpty(Nothing).FirstOrDefault

            If Not IsNothing(myobjSchedule) AndAlso StateTexts.IsSupportedFormat(myobjSchedule.OutputPorts("CurrentState").Format) Then
                StateText = StateTexts.Add(myobjSchedule.OutputPorts("CurrentState").Format)
            End If

            Return FormatLineEDE(uniqueKey, DeviceInstance, SignalTypeText, oject_Type, instance, description, "", "", "", If(resourceObject.HasPriorityTable, "Y", "N"), "Y", "", "", StateText, "")

        End Function

        ''' <summary>
        ''' Light and sunblind module input line: object type 13, with the instance taken from
        ''' ObjectInstance. The name and key are prefixed with the name of the source resource of
        ''' the first incoming relation; for example, source "Room1" and resource "Button" give
        ''' "Room1_Button". The call to First assumes at least one incoming relation exists.
        ''' </summary>
        Private Function GetIPLightAndSunblindModuleInputEDE(ByVal resourceObject As BacnetIPLightAndSunblindModuleInputResource) As String
            Dim uniqueKey = GetUniqueKey(resourceObject.GetRelationsAsTarget.First.FromResource.Name & "_" & resourceObject.Name)
            Dim SignalTypeText = resourceObject.GetRelationsAsTarget.First.FromResource.Name & "_" & resourceObject.Name
            Dim oject_Type = 13
            Dim instance = resourceObject.ObjectInstance
            Dim description = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)
            Dim StateText As Object = ""

            ' Only an EnumFormat gets a state text: its enumeration for this project is added to
            ' StateTexts. Any other format leaves the column empty.
            If TypeOf resourceObject.ResourceFormat Is EnumFormat Then
                StateText = StateTexts.Add(CType(resourceObject.ResourceFormat, EnumFormat).GetEnumeration(Project))
            End If

            Return FormatLineEDE(uniqueKey, DeviceInstance, SignalTypeText, oject_Type, instance, description, "", "", "", If(resourceObject.HasPriorityTable, "Y", "N"), "Y", "", "", StateText, "")
        End Function

        ''' <summary>
        ''' Light output line, named with the same relation prefix as module inputs. A binary output
        ''' gets object type 4 and a state text; any other object type gets 1 and a unit.
        ''' </summary>
        Private Function GetIPLightOutputEDE(ByVal resourceObject As BacnetIPLightOutputResource) As String

            Dim uniqueKey = GetUniqueKey(resourceObject.GetRelationsAsTarget.First.FromResource.Name & "_" & resourceObject.Name)
            Dim SignalTypeText = resourceObject.GetRelationsAsTarget.First.FromResource.Name & "_" & resourceObject.Name

            Dim instance = resourceObject.ObjectInstance
            Dim description = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)
            Dim stateText As Object = ""
            Dim ObjectUnit As Object = ""
            ' object_Type is declared as String, so the numbers assigned below are stored and
            ' passed on as "4" and "1".
            Dim object_Type As String = ""
            If resourceObject.ObjectType = ObjectType.BinaryOutput Then
                object_Type = 4
                stateText = If(StateTexts.IsSupportedFormat(resourceObject.ResourceFormat), String.Format("{0:0}", StateTexts.Add(resourceObject.ResourceFormat)), String.Empty)

            Else
                ObjectUnit = CInt(resourceObject.ObjectUnit.Value)
                object_Type = 1
            End If
            Dim HightNoAlarmToleranceValue As Object = ""
            Dim LowNoAlarmToleranceValue As Object = ""

            ' Alarm limits are filled for both the binary and the analog case.
            If resourceObject.AlarmEnabled Then

                If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.highLimit.value Then
                    HightNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("HighLimit").Value, 2, MidpointRounding.ToEven)
                End If
                If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.lowLimit.value Then
                    LowNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LowLimit").Value, 2, MidpointRounding.ToEven)
                End If
            End If


            Return FormatLineEDE(uniqueKey, DeviceInstance, SignalTypeText, object_Type, instance, description, "", "", "", If(resourceObject.HasPriorityTable, "Y", "N"), "Y", HightNoAlarmToleranceValue, LowNoAlarmToleranceValue, stateText, ObjectUnit)

        End Function
        ''' <summary>
        ''' Sunblind output: the translation line comes first and the rotation line second. Append
        ''' leaves no newline after the second, so WriteEdeData's AppendLine ends the pair.
        ''' </summary>
        Private Function GetIPSunblindOutputEDE(ByVal resourceObject As BacnetIPSunblindOutputResource) As String
            Dim ede As New StringBuilder()

            ede.AppendLine(GetIPSunblindOutputTranslationEDE(resourceObject))
            ede.Append(GetIPSunblindOutputRotationEDE(resourceObject))

            Return ede.ToString()

        End Function

        ''' <summary>
        ''' Rotation line: object type 1, with the instance and priority flag taken from the
        ''' rotation sub-object that GetOutputObjectResource returns. The name, key and description
        ''' come from the sunblind resource itself, so both lines carry the same name text.
        ''' </summary>
        Private Function GetIPSunblindOutputRotationEDE(ByVal resource As BacnetIPSunblindOutputResource) As String
            Dim uniqueKey = GetUniqueKey(resource.GetRelationsAsTarget.First.FromResource.Name & "_" & resource.Name)
            Dim SignalTypeText = resource.GetRelationsAsTarget.First.FromResource.Name & "_" & resource.Name
            Dim oject_Type = 1
            Dim RotaionResource = resource.GetOutputObjectResource(BacnetIPSunblindOutputObjectType.Rotation, True)
            Dim instance = RotaionResource.ObjectInstance
            Dim description = If(String.IsNullOrEmpty(resource.Description), String.Empty, resource.Description)
            ' The default and the RotationMinPosition to RotationMaxPosition range are passed as
            ' raw values, not formatted strings.
            Dim defaultAction As Object = resource.Properties("RotationDefaultAction").Value
            Dim rotationMinValue As Object = resource.RotationMinPosition.Value
            Dim rotationMaxValue As Object = resource.RotationMaxPosition.Value
            ' The unit is read from the RotationDefaultAction property, which must be a
            ' PropertyWithUnits(Of Single) or the CType cast throws.
            Dim ObjectUnit As Object = CInt(CType(resource.Properties("RotationDefaultAction"), PropertyWithUnits(Of Single)).Units.Id)

            Return FormatLineEDE(uniqueKey, DeviceInstance, SignalTypeText, oject_Type, instance, description, defaultAction, rotationMinValue, rotationMaxValue, If(RotaionResource.HasPriorityTable, "Y", "N"), "Y", "", "", "", ObjectUnit)

        End Function

        ''' <summary>
        ''' Translation line: mirrors the rotation line but uses the translation sub-object and the
        ''' Translation properties. GetUniqueKey receives the same text as for the rotation line.
        ''' </summary>
        Private Function GetIPSunblindOutputTranslationEDE(ByVal resource As BacnetIPSunblindOutputResource) As String
            Dim uniqueKey = GetUniqueKey(resource.GetRelationsAsTarget.First.FromResource.Name & "_" & resource.Name)
            Dim SignalTypeText = resource.GetRelationsAsTarget.First.FromResource.Name & "_" & resource.Name
            Dim translationResource = resource.GetOutputObjectResource(BacnetIPSunblindOutputObjectType.Translation, True)
            Dim oject_Type = 1
            Dim instance = translationResource.ObjectInstance
            Dim description = If(String.IsNullOrEmpty(resource.Description), String.Empty, resource.Description)
            Dim defaultAction As Object = resource.Properties("TranslationDefaultAction").Value
            Dim translationMinValue As Object = resource.TranslationMinPosition.Value
            Dim translationMaxValue As Object = resource.TranslationMaxPosition.Value
            ' The unit is read from TranslationDefaultAction under the same cast requirement as
            ' the rotation unit.
            Dim ObjectUnit As Object = CInt(CType(resource.Properties("TranslationDefaultAction"), PropertyWithUnits(Of Single)).Units.Id)

            Return FormatLineEDE(uniqueKey, DeviceInstance, SignalTypeText, oject_Type, instance, description, defaultAction, translationMinValue, translationMaxValue, If(translationResource.HasPriorityTable, "Y", "N"), "Y", "", "", "", ObjectUnit)

        End Function

        ''' <summary>
        ''' Multi-sensor object line, named with the relation prefix. An analog input gets object
        ''' type 0 with alarm limits and unit; a binary input gets 3 with a state text.
        ''' </summary>
        Private Function GetIPMultiSensorObjectEDE(ByVal resourceObject As BacnetIPMultiSensorObjectResource) As String

            Dim SignalTypeText = resourceObject.GetRelationsAsTarget.First.FromResource.Name & "_" & resourceObject.Name
            Dim uniqueKey = GetUniqueKey(SignalTypeText)
            Dim instance = resourceObject.ObjectInstance
            Dim description = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)
            Dim object_Type As Integer
            Dim HightNoAlarmToleranceValue As Object = ""
            Dim LowNoAlarmToleranceValue As Object = ""
            Dim StateText As Object = ""
            Dim ObjectUnit As Object = ""

            ' For any other ObjectType, object_Type keeps its default of 0 and every optional
            ' column stays empty.
            Select Case resourceObject.ObjectType
                Case ObjectType.AnalogInput
                    object_Type = 0
                    If resourceObject.AlarmEnabled Then

                        If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.highLimit.value Then
                            HightNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("HighLimit").Value, 2, MidpointRounding.ToEven)
                        End If
                        If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.lowLimit.value Then
                            LowNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LowLimit").Value, 2, MidpointRounding.ToEven)
                        End If
                    End If
                    ObjectUnit = CInt(resourceObject.ObjectUnit.Value)

                Case ObjectType.BinaryInput
                    object_Type = 3
                    StateText = If(StateTexts.IsSupportedFormat(resourceObject.ResourceFormat), String.Format("{0:0}", StateTexts.Add(resourceObject.ResourceFormat)), String.Empty)

            End Select

            Return FormatLineEDE(uniqueKey, DeviceInstance, SignalTypeText, object_Type, instance, description, "", "", "", If(resourceObject.HasPriorityTable, "Y", "N"), "Y", HightNoAlarmToleranceValue, LowNoAlarmToleranceValue, StateText, ObjectUnit)

        End Function
        ''' <summary>
        ''' PID line: object type 12, with only the unit column filled besides the identity columns.
        ''' </summary>
        Private Function GetIPPidEDE(ByVal resourceObject As BacnetIPPidResource) As String

            Dim uniqueKey = GetUniqueKey(resourceObject.Name)
            Dim SignalTypeText = resourceObject.Name
            Dim oject_Type = 12
            Dim instance = resourceObject.GetObjectIdentifier.InstanceId
            Dim description = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)
            Dim ObjectUnit As Object = CInt(resourceObject.ObjectUnit.Value)

            Return FormatLineEDE(uniqueKey, DeviceInstance, SignalTypeText, oject_Type, instance, description, "", "", "", If(resourceObject.HasPriorityTable, "Y", "N"), "Y", "", "", "", ObjectUnit)

        End Function
        ''' <summary>
        ''' SmartVue object line: handled like the multi-sensor object, except that an analog input
        ''' also writes its DefaultValue with one to six decimals.
        ''' </summary>
        Private Function GetIPSmartVueModuleEDE(ByVal resourceObject As BacnetIPSmartVueObjectResource) As String
            Dim uniqueKey As String
            Dim SignalTypeText = resourceObject.GetRelationsAsTarget.First.FromResource.Name & "_" & resourceObject.Name
            uniqueKey = GetUniqueKey(SignalTypeText)
            Dim object_Type As Integer
            Dim instance = resourceObject.ObjectInstance
            Dim description = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)
            Dim DefaultValue As Object = ""
            Dim HightNoAlarmToleranceValue As Object = ""
            Dim LowNoAlarmToleranceValue As Object = ""
            Dim StateText As Object = ""
            Dim ObjectUnit As Object = ""

            Select Case resourceObject.ObjectType
                Case ObjectType.AnalogInput
                    object_Type = 0
                    ' Only the analog case fills a default; a binary input leaves it as an empty
                    ' string.
                    DefaultValue = String.Format("{0:0.0#####}", resourceObject.DefaultValue.Value)
                    If resourceObject.AlarmEnabled Then

                        If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.highLimit.value Then
                            HightNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("HighLimit").Value, 2, MidpointRounding.ToEven)
                        End If
                        If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.lowLimit.value Then
                            LowNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LowLimit").Value, 2, MidpointRounding.ToEven)
                        End If
                    End If
                    ObjectUnit = CInt(resourceObject.ObjectUnit.Value)

                Case ObjectType.BinaryInput
                    object_Type = 3
                    StateText = If(StateTexts.IsSupportedFormat(resourceObject.ResourceFormat), String.Format("{0:0}", StateTexts.Add(resourceObject.ResourceFormat)), String.Empty)

            End Select

            Return FormatLineEDE(uniqueKey, DeviceInstance, SignalTypeText, object_Type, instance, description, DefaultValue, "", "", If(resourceObject.HasPriorityTable, "Y", "N"), "Y", HightNoAlarmToleranceValue, LowNoAlarmToleranceValue, StateText, ObjectUnit)

        End Function

        ''' <summary>
        ''' VAV actuator command line: object type 2 with a six-decimal default, alarm limits and
        ''' unit. The instance comes from ObjectInstance.
        ''' </summary>
        Private Function GetIPVavActuatorCommandEDE(ByVal resourceObject As BacnetIPVavActuatorCommandResource)

            Dim uniqueKey = GetUniqueKey(resourceObject.Name)
            Dim SignalTypeText = resourceObject.Name
            Dim oject_Type = 2
            Dim instance = resourceObject.ObjectInstance
            Dim description = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)
            Dim DefaultValue As Object = String.Format("{0:0.0#####}", resourceObject.DefaultValue.Value)
            Dim HightNoAlarmToleranceValue As Object = ""
            Dim LowNoAlarmToleranceValue As Object = ""

            If resourceObject.AlarmEnabled Then

                If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.highLimit.value Then
                    HightNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("HighLimit").Value, 2, MidpointRounding.ToEven)
                End If
                If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.lowLimit.value Then
                    LowNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LowLimit").Value, 2, MidpointRounding.ToEven)
                End If
            End If
            Dim ObjectUnit As Object = CInt(resourceObject.ObjectUnit.Value)

            Return FormatLineEDE(uniqueKey, DeviceInstance, SignalTypeText, oject_Type, instance, description, DefaultValue, "", "", If(resourceObject.HasPriorityTable, "Y", "N"), "Y", HightNoAlarmToleranceValue, LowNoAlarmToleranceValue, "", ObjectUnit)
        End Function

        ''' <summary>
        ''' VAV actuator position line: object type 1 with alarm limits and unit but no default or
        ''' range.
        ''' </summary>
        Private Function GetIPVavActuatorPositionEDE(ByVal resourceObject As BacnetIPVavActuatorPositionResource)
            Dim uniqueKey = GetUniqueKey(resourceObject.Name)
            Dim SignalTypeText = resourceObject.Name
            Dim oject_Type = 1
            Dim instance = resourceObject.ObjectInstance
            Dim description = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)
            Dim HightNoAlarmToleranceValue As Object = ""
            Dim LowNoAlarmToleranceValue As Object = ""

            If resourceObject.AlarmEnabled Then

                If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.highLimit.value Then
                    HightNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("HighLimit").Value, 2, MidpointRounding.ToEven)
                End If
                If CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LimitEnable").Value.lowLimit.value Then
                    LowNoAlarmToleranceValue = Math.Round(CType(resourceObject.AlarmProperty, ObjectProperty).Properties("LowLimit").Value, 2, MidpointRounding.ToEven)
                End If
            End If
            Dim ObjectUnit As Object = CInt(resourceObject.ObjectUnit.Value)

            Return FormatLineEDE(uniqueKey, DeviceInstance, SignalTypeText, oject_Type, instance, description, "", "", "", If(resourceObject.HasPriorityTable, "Y", "N"), "Y", HightNoAlarmToleranceValue, LowNoAlarmToleranceValue, "", ObjectUnit)
        End Function

        ''' <summary>
        ''' VAV differential pressure line: object type 0 with only the unit. Unlike the other VAV
        ''' builders, it takes the instance from GetObjectIdentifier.InstanceId.
        ''' </summary>
        Private Function GetIPVavDiffPressureEDE(ByVal resourceObject As BacnetIPVavDiffPressureResource) As String

            Dim uniqueKey = GetUniqueKey(resourceObject.Name)
            Dim SignalTypeText = resourceObject.Name
            Dim oject_Type As Integer = 0
            Dim instance = resourceObject.GetObjectIdentifier.InstanceId
            Dim description = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)
            Dim ObjectUnit As Object = CInt(resourceObject.ObjectUnit.Value)


            Return FormatLineEDE(uniqueKey, DeviceInstance, SignalTypeText, oject_Type, instance, description, "", "", "", If(resourceObject.HasPriorityTable, "Y", "N"), "Y", "", "", "", ObjectUnit)
        End Function

    End Class

End Namespace
