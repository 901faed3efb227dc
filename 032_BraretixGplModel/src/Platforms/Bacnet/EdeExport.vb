' Builds the EDE export for a BACnet project by turning each used resource into one or more text
' lines and writing the collected text to the export file. The constructor reads the BACnet
' device's instance once, and every line carries it alongside the object's own instance.
' WriteEdeData walks the resource manager's used resources, picks a per-kind builder by exact
' runtime type, and appends what that builder returns before writing the whole builder to
' EdeFilePath. Every builder ends in FormatLineEDE after filling its object type, default, limit,
' alarm, state-text and unit arguments. The builders share two collections from the base class:
' StateTexts, which collects enumerations and formats and returns a value that is used as the
' state-text column, and FloatingPairs, which lets each floating output pair be written only once.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Network.Data.Bacnet.Services

Namespace Platforms.Bacnet

    ''' <summary>
    ''' This is the exporter so specific to EDE
    ''' </summary>
    Public Class EdeExport
        Inherits EdeExporterBase

        ''' <summary>
        ''' Constructorss
        ''' </summary>
        ''' <param name="project"></param>
        ''' <param name="filename"></param>
        '''<remarks></remarks>
        Public Sub New(project As Project, filename As String)
            ' VB requires the base constructor call to be the first statement, so the project and
            ' file name are handed over before any BACnet-specific setup.
            MyBase.New(project, filename)
            ' CType throws InvalidCastException when the project's platform is not a
            ' BacnetPlatform, so this exporter can only be built for BACnet projects.
            Dim bacnetPlatform = CType(project.DevicePlatform, BacnetPlatform)
            ' The device instance is read once here and passed as the second argument of every
            ' FormatLineEDE call below, so all exported lines name the same device; the device
            ' must expose an IBacnetService.
            DeviceInstance = bacnetPlatform.Device.GetService(Of IBacnetService)().DeviceInstance
        End Sub

        ''' <summary>
        ''' Write the line to the ede file
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub WriteEdeData(stringBuilder As System.Text.StringBuilder)
            ' Each resource is matched by its exact runtime type with Is, not with TypeOf, so a
            ' subclass of a listed type, or any unlisted resource kind, falls through every branch
            ' and adds no line.
            For Each resource As ResourceUsageInfo In Project.ResourceManager.UsedResources
                Dim type = resource.[GetType]()
                If type Is GetType(BacnetHardwareInputResource) Then
                    ' Only the hardware input and output builders can return Nothing (disconnected
                    ' input, unassigned output, or the second output of a floating pair), which is
                    ' why only these two branches check before appending.
                    Dim edeLine As String = GetBacnetHardwareInputEDE(CType(resource, BacnetHardwareInputResource))
                    If Not IsNothing(edeLine) Then
                        stringBuilder.AppendLine(edeLine)
                    End If
                ElseIf type Is GetType(BacnetHardwareOutputResource) Then
                    ' A skipped output leaves no empty line in the file because the Nothing check
                    ' keeps AppendLine from running.
                    Dim edeLine As String = GetBacnetHardwareOutputEDE(CType(resource, BacnetHardwareOutputResource))
                    If Not IsNothing(edeLine) Then
                        stringBuilder.AppendLine(edeLine)
                    End If
                ElseIf type Is GetType(BacnetVavDiffPressureResource) Then
                    stringBuilder.AppendLine(GetBacnetVavDiffPressureEDE(CType(resource, BacnetVavDiffPressureResource)))
                ElseIf type Is GetType(BacnetVavActuatorResource) Then
                    stringBuilder.AppendLine(GetBacnetVavActuatorEDE(CType(resource, BacnetVavActuatorResource)))
                ElseIf type Is GetType(BacnetSmartVueModuleResource) Then
                    ' The SmartVue builder ends every line it emits with its own newline, so
                    ' Append is used here; a module with no supported input types returns an empty
                    ' string and adds nothing.
                    stringBuilder.Append(GetBacnetSmartVueModuleEDE(CType(resource, BacnetSmartVueModuleResource)))
                ElseIf type Is GetType(BacnetMultiSensorResource) Then
                    ' The multi-sensor builder joins its three lines and leaves the last one
                    ' unterminated, so AppendLine here completes the block.
                    stringBuilder.AppendLine(GetBacnetMultiSensorEDE(CType(resource, BacnetMultiSensorResource)))
                ElseIf type Is GetType(BacnetAnalogValueResource) Then
                    stringBuilder.AppendLine(GetBacnetAnalogValueEDE(CType(resource, BacnetAnalogValueResource)))
                ElseIf type Is GetType(BacnetBinaryValueResource) Then
                    stringBuilder.AppendLine(GetBacnetBinaryValueEDE(CType(resource, BacnetBinaryValueResource)))
                ElseIf type Is GetType(BacnetMultiStateValueResource) Then
                    stringBuilder.AppendLine(GetBacnetMultiStateValueEDE(CType(resource, BacnetMultiStateValueResource)))
                ElseIf type Is GetType(BacnetCalendarResource) Then
                    stringBuilder.AppendLine(GetBacnetCalendarEDE(CType(resource, BacnetCalendarResource)))
                ElseIf type Is GetType(BacnetScheduleResource) Then
                    stringBuilder.AppendLine(GetBacnetScheduleEDE(CType(resource, BacnetScheduleResource)))
                ElseIf type Is GetType(BacnetPidResource) Then
                    stringBuilder.AppendLine(GetBacnetPidEDE(CType(resource, BacnetPidResource)))
                ElseIf type Is GetType(BacnetWirelessInputResource) Then
                    stringBuilder.AppendLine(GetBacnetWirelessInputEDE(CType(resource, BacnetWirelessInputResource)))
                ElseIf type Is GetType(BacnetLightOutputResource) Then
                    stringBuilder.AppendLine(GetBacnetLightOutputEDE(CType(resource, BacnetLightOutputResource)))
                ElseIf type Is GetType(BacnetSunblindOutputResource) Then
                    ' The sunblind builder returns two lines, translation then rotation, with the
                    ' second unterminated, so AppendLine closes it.
                    stringBuilder.AppendLine(GetBacnetSunblindOutputEDE(CType(resource, BacnetSunblindOutputResource)))
                ElseIf type Is GetType(BacnetLightAndSunblindModuleInputResource) Then
                    stringBuilder.AppendLine(GetBacnetLightAndSunblindModuleInputEDE(CType(resource, BacnetLightAndSunblindModuleInputResource)))
                End If
            Next
            ' Then write the file
            IO.File.WriteAllText(EdeFilePath, stringBuilder.ToString())
        End Sub

        ''' <summary>
        ''' Produces one line for a physical input; the signal interpretation decides the object
        ''' type code, number format, limits, alarms, state text and unit, and a disconnected input
        ''' returns Nothing so the caller writes nothing for it.
        ''' </summary>
        Private Function GetBacnetHardwareInputEDE(resourceObject As BacnetHardwareInputResource) As String
            Dim result As String
            ' The key column is taken from GetUniqueKey on the resource name, while the
            ' description column keeps the name unchanged.
            Dim name As String = GetUniqueKey(resourceObject.Name)
            Dim description As String = resourceObject.Name
            ' The object's own instance comes from its object identifier; the device instance set
            ' in the constructor goes into a separate column.
            Dim objectDeviceInstance As Integer = resourceObject.GetObjectIdentifier().InstanceId
            ' A null or empty description becomes String.Empty, so this column never reaches
            ' FormatLineEDE as Nothing.
            Dim rsName As String = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)

            Dim objectType As Integer
            ' These starting values hold for any interpretation the Select does not list: format
            ' "{0}", object type 0, and empty strings for limits, alarms, state text and unit,
            ' which export as empty columns.
            Dim format As String = "{0}"
            Dim lowLimit As Object = ""
            Dim highLimit As Object = ""
            Dim lowAlarm As Object = ""
            Dim highAlarm As Object = ""
            Dim stateText As Object = ""
            Dim objectUnit As Object = ""
            Select Case resourceObject.SignalInterpretation.Value
                Case InputSignalInterpretation.Disconnected
                    result = Nothing
                    ' When disconnected, do not export the line
                    Return result
                Case InputSignalInterpretation.Digital
                    objectType = 3
                    ' The "{0:0}" format rounds to a whole number, so a default of 0.6 exports as
                    ' "1" and 1 exports as "1".
                    format = "{0:0}"
                    If Not IsNothing(resourceObject.Enumeration) Then
                        ' The value StateTexts.Add returns for the enumeration becomes the
                        ' state-text column; without an enumeration that column stays empty.
                        stateText = StateTexts.Add(resourceObject.Enumeration)
                    End If
                Case InputSignalInterpretation.Linear
                    objectType = 0
                    ' "{0:0.0#####}" always keeps one decimal place and allows up to six: 20 gives
                    ' "20.0", 21.25 gives "21.25" and 1.23456789 gives "1.234568"; without a
                    ' format provider the decimal separator follows the current culture.
                    format = "{0:0.0#####}"
                    ' Only the Linear case fills the low and high limit columns, from Minimum and
                    ' Maximum, formatted the same way as the default.
                    lowLimit = String.Format(format, resourceObject.Minimum.Value)
                    highLimit = String.Format(format, resourceObject.Maximum.Value)
                    If resourceObject.AlarmEnable.Value Then
                        ' Index 1 of LimitEnable gates the high alarm and index 2 the low alarm;
                        ' here any nonzero flag enables it, while the Pulse, SetpointOffset,
                        ' TransTable and Thermistor cases below require the flag to equal 1.
                        If resourceObject.AlarmParameters.LimitEnable.Value(1).Value <> 0 Then
                            highAlarm = String.Format(format, resourceObject.AlarmParameters.HighLimit.Value)

                        End If
                        If resourceObject.AlarmParameters.LimitEnable.Value(2).Value <> 0 Then
                            lowAlarm = String.Format(format, resourceObject.AlarmParameters.LowLimit.Value)
                        End If
                    End If
                    ' The unit column is empty when there is no unit object; otherwise it holds
                    ' the unit's Id converted to an integer.
                    objectUnit = If(resourceObject.UnitFromObject Is Nothing, String.Empty, CInt(resourceObject.UnitFromObject.Id))

                Case InputSignalInterpretation.MultiLevel
                    objectType = 13
                    ' With an empty format string, String.Format has no placeholder to fill, so a
                    ' Single default for a multi-level input exports as an empty string.
                    format = ""
                    If Not IsNothing(resourceObject.Enumeration) Then
                        ' Add a value in the state text list
                        stateText = StateTexts.Add(resourceObject.Enumeration)
                    End If
                Case InputSignalInterpretation.Pulse
                    ' Pulse inputs get their own type code and carry alarms and a unit, but no low
                    ' or high limits.
                    objectType = 24
                    format = "{0:0.0#####}"

                    ' Check alarm data
                    If resourceObject.AlarmEnable.Value Then
                        If resourceObject.AlarmParameters.LimitEnable.Value(1).Value = 1 Then
                            highAlarm = String.Format(format, resourceObject.AlarmParameters.HighLimit.Value)
                        End If
                        If resourceObject.AlarmParameters.LimitEnable.Value(2).Value = 1 Then
                            lowAlarm = String.Format(format, resourceObject.AlarmParameters.LowLimit.Value)
                        End If
                    End If
                    objectUnit = If(resourceObject.UnitFromObject Is Nothing, String.Empty, CInt(resourceObject.UnitFromObject.Id))
                Case InputSignalInterpretation.SetpointOffset
                    ' SetpointOffset uses the same type code and format as Linear but exports no
                    ' limits.
                    objectType = 0
                    format = "{0:0.0#####}"

                    ' Check alarm data
                    If resourceObject.AlarmEnable.Value Then
                        If resourceObject.AlarmParameters.LimitEnable.Value(1).Value = 1 Then
                            highAlarm = String.Format(format, resourceObject.AlarmParameters.HighLimit.Value)
                        End If
                        If resourceObject.AlarmParameters.LimitEnable.Value(2).Value = 1 Then
                            lowAlarm = String.Format(format, resourceObject.AlarmParameters.LowLimit.Value)
                        End If
                    End If
                    objectUnit = If(resourceObject.UnitFromObject Is Nothing, String.Empty, CInt(resourceObject.UnitFromObject.Id))
                Case InputSignalInterpretation.TransTable, InputSignalInterpretation.Thermistor
                    ' TransTable and Thermistor share one branch whose content matches
                    ' SetpointOffset.
                    objectType = 0
                    format = "{0:0.0#####}"

                    ' Check alarm data
                    If resourceObject.AlarmEnable.Value Then
                        If resourceObject.AlarmParameters.LimitEnable.Value(1).Value = 1 Then
                            highAlarm = String.Format(format, resourceObject.AlarmParameters.HighLimit.Value)
                        End If
                        If resourceObject.AlarmParameters.LimitEnable.Value(2).Value = 1 Then
                            lowAlarm = String.Format(format, resourceObject.AlarmParameters.LowLimit.Value)
                        End If
                    End If
                    objectUnit = If(resourceObject.UnitFromObject Is Nothing, String.Empty, CInt(resourceObject.UnitFromObject.Id))
            End Select
            Dim defaultValue As ResourceProperty = resourceObject.DefaultValueProperty
            Dim strDefaultValue As Object = ""
            ' Only a Single default goes through the case's format, for example 21.25 under Linear
            ' gives "21.25"; any other value type is written with its own ToString.
            If defaultValue.ValueType.Name = "Single" Then
                strDefaultValue = String.Format(format, defaultValue.Value)
            Else
                strDefaultValue = defaultValue.Value.ToString()
            End If
            If Not TypeOf lowLimit Is String Then
                format = "{0:0.0####}"
                lowLimit = String.Format(format, lowLimit)
                highLimit = String.Format(format, highLimit)
            End If
            ' The priority column is "Y" only when the resource reports a priority table; the next
            ' argument is fixed at "Y".
            result = FormatLineEDE(name, DeviceInstance, description, objectType, objectDeviceInstance, rsName, strDefaultValue, lowLimit, highLimit, If(resourceObject.HasPriorityTable(), "Y", "N"), "Y", highAlarm, lowAlarm, stateText, objectUnit)
            Return result
        End Function
        ''' <summary>
        ''' Produces one line for a physical output; the two outputs of a floating pair share one
        ''' line, and an unassigned output returns Nothing.
        ''' </summary>
        Private Function GetBacnetHardwareOutputEDE(resourceObject As BacnetHardwareOutputResource) As String
            Dim result As String

            Dim name As String = ""
            Dim description As String = ""
            Dim rsName As String = ""
            ' For floating outputs the key, description and description text come from the shared
            ' floating resource rather than from the individual output.
            If resourceObject.SignalType.Value = OutputSignalType.Floating Then
                Dim fltResource As BacnetFloatingOutputResource = resourceObject.GetFloatingResource()
                ' FloatingPairs persists across the calls of one export, so the first output of
                ' pair index 3 records 3 and writes the line, and the second finds 3 already
                ' recorded and returns Nothing, which WriteEdeData skips.
                If FloatingPairs.Contains(fltResource.Index) Then
                    result = Nothing
                    ' Nothing to write
                    Exit Function
                Else
                    FloatingPairs.Add(fltResource.Index)
                    ' Initializes some variables
                    name = GetUniqueKey(fltResource.Name)
                    description = fltResource.Name
                    rsName = fltResource.Description
                End If
            Else
                ' Initializes some variables
                name = GetUniqueKey(resourceObject.Name)
                description = resourceObject.Name
                rsName = resourceObject.Description
            End If
            ' The object instance always comes from the output itself, including for the first
            ' output of a floating pair.
            Dim objectDeviceInstance As Integer = resourceObject.GetObjectIdentifier().InstanceId
            Dim objectType As Integer
            Dim format As String = "{0}"
            Dim lowLimit As Object = ""
            Dim highLimit As Object = ""
            Dim lowAlarm As Object = ""
            Dim highAlarm As Object = ""
            Dim stateText As Object = ""
            Dim objectUnit As Object = ""
            ' The same SignalType is tested again, so Floating outputs that passed the pair check
            ' above reach their own case here.
            Select Case resourceObject.SignalType.Value
                Case OutputSignalType.Unassigned
                    result = Nothing
                    ' When disconnected, do not export the line
                    Return result
                Case OutputSignalType.Digital
                    objectType = 4
                    format = "{0:0}"
                    If Not IsNothing(resourceObject.Enumeration) Then
                        ' For digital outputs the state-text column holds the enumeration's Key as
                        ' an integer, and the enumeration is still registered in StateTexts.
                        stateText = CInt(resourceObject.Enumeration.Key)
                        ' Add a value in the state text list
                        StateTexts.Add(resourceObject.Enumeration)
                    End If
                Case OutputSignalType.Analog0To10Volts, OutputSignalType.Analog0To20Milliamps
                    objectType = 1
                    format = "{0:0.0#####}"
                    ' Analog output limits and alarms are passed as raw values without formatting,
                    ' and FormatLineEDE receives them as objects.
                    lowLimit = resourceObject.Minimum.Value
                    highLimit = resourceObject.Maximum.Value

                    ' Check alarm data
                    If resourceObject.AlarmEnable.Value Then
                        If resourceObject.AlarmParameters.LimitEnable.Value(1).Value = 1 Then
                            highAlarm = resourceObject.AlarmParameters.HighLimit.Value
                        End If
                        If resourceObject.AlarmParameters.LimitEnable.Value(2).Value = 1 Then
                            lowAlarm = resourceObject.AlarmParameters.LowLimit.Value
                        End If
                    End If
                    ' The unit column holds ObjectUnit converted to an integer, so that property
                    ' must hold a numeric value.
                    objectUnit = CInt(resourceObject.ObjectUnit.Value)
                Case OutputSignalType.Pulse
                    objectType = 1
                    ' The empty format makes a Single default export as an empty string for pulse
                    ' outputs.
                    format = ""

                    ' Check alarm data
                    If resourceObject.AlarmEnable.Value Then
                        If resourceObject.AlarmParameters.LimitEnable.Value(1).Value = 1 Then
                            highAlarm = resourceObject.AlarmParameters.HighLimit.Value
                        End If
                        If resourceObject.AlarmParameters.LimitEnable.Value(2).Value = 1 Then
                            lowAlarm = resourceObject.AlarmParameters.LowLimit.Value
                        End If
                    End If
                    objectUnit = CInt(resourceObject.ObjectUnit.Value)

                Case OutputSignalType.Floating, OutputSignalType.PulseWidthModulation
                    objectType = 1
                    format = "{0:0.0#####}"

                    If resourceObject.AlarmEnable.Value Then
                        ' Floating and PWM outputs enable an alarm on any nonzero flag, while the
                        ' analog and pulse cases above require exactly 1.
                        If resourceObject.AlarmParameters.LimitEnable.Value(1).Value <> 0 Then
                            highAlarm = resourceObject.AlarmParameters.HighLimit.Value
                        End If
                        If resourceObject.AlarmParameters.LimitEnable.Value(2).Value <> 0 Then
                            lowAlarm = resourceObject.AlarmParameters.LowLimit.Value
                        End If
                    End If
                    objectUnit = CInt(resourceObject.ObjectUnit.Value)
            End Select
            Dim defaultValue As ResourceProperty = resourceObject.[Default]
            Dim strDefaultValue As Object = ""
            ' Only a Single default is written; any other value type leaves the default column
            ' empty, with no ToString fallback as inputs have.
            If defaultValue.ValueType.Name = "Single" Then
                strDefaultValue = String.Format(format, defaultValue.Value)
            End If
            result = FormatLineEDE(name, DeviceInstance, description, objectType, objectDeviceInstance, rsName, strDefaultValue, lowLimit, highLimit, If(resourceObject.HasPriorityTable(), "Y", "N"), "Y", highAlarm, lowAlarm, stateText, objectUnit)
            Return result
        End Function


        ''' <summary>
        ''' Produces one line for an analog value with a fixed type code, a formatted default,
        ''' optional alarms and a unit, and no limits.
        ''' </summary>
        Private Function GetBacnetAnalogValueEDE(resourceObject As BacnetAnalogValueResource) As String
            Dim name As String = GetUniqueKey(resourceObject.Name)
            Dim description As String = resourceObject.Name
            Dim objectType As Integer = 2
            Dim objectDeviceInstance As Integer = resourceObject.GetObjectIdentifier().InstanceId
            Dim rsName As String = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)
            ' The default always goes through the six-decimal format, so 5 exports as "5.0".
            Dim defaultValue As Object = String.Format("{0:0.0#####}", resourceObject.DefaultValue.Value)
            Dim highAlarm As Object = ""
            Dim lowAlarm As Object = ""
            If resourceObject.AlarmEnable.Value Then
                ' Here the limit flags are looked up by name rather than by index, and any value
                ' above zero enables the alarm.
                If resourceObject.AlarmParameters.LimitEnable.Properties("HighLimit").Value > 0 Then
                    highAlarm = String.Format("{0:0.0#####}", resourceObject.AlarmParameters.HighLimit.Value)
                End If
                If resourceObject.AlarmParameters.LimitEnable.Properties("LowLimit").Value > 0 Then
                    lowAlarm = String.Format("{0:0.0#####}", resourceObject.AlarmParameters.LowLimit.Value)
                End If
            End If
            Dim objectUnit As Object = CInt(resourceObject.ObjectUnit.Value)
            Return FormatLineEDE(name, DeviceInstance, description, objectType, objectDeviceInstance, rsName, defaultValue, "", "", If(resourceObject.HasPriorityTable(), "Y", "N"), "Y", highAlarm, lowAlarm, "", objectUnit)
        End Function

        ''' <summary>
        ''' Produces one line for a binary value with a whole-number default and a state-text
        ''' column.
        ''' </summary>
        Private Function GetBacnetBinaryValueEDE(resourceObject As BacnetBinaryValueResource) As String
            Dim name As String = GetUniqueKey(resourceObject.Name)
            Dim description As String = resourceObject.Name
            Dim objectType As Integer = 5
            Dim objectDeviceInstance As Integer = resourceObject.GetObjectIdentifier().InstanceId
            Dim rsName As String = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)
            Dim defaultValue As Object = String.Format("{0:0}", resourceObject.DefaultValue.Value)
            Dim stateText As Object = ""
            If Not IsNothing(resourceObject.Enumeration) Then
                ' With an enumeration the state-text column is the enumeration Key as an integer
                ' and the enumeration is registered in StateTexts; without one the column is fixed
                ' at 1.
                stateText = CInt(resourceObject.Enumeration.Key)
                StateTexts.Add(resourceObject.Enumeration)
            Else
                stateText = 1
            End If
            Return FormatLineEDE(name, DeviceInstance, description, objectType, objectDeviceInstance, rsName, defaultValue, "", "", If(resourceObject.HasPriorityTable(), "Y", "N"), "Y", "", "", stateText, "")
        End Function

        ''' <summary>
        ''' Produces one line for a multi-state value; default, limits, alarms and unit are all
        ''' passed as empty.
        ''' </summary>
        Private Function GetBacnetMultiStateValueEDE(resourceObject As BacnetMultiStateValueResource) As String
            Dim name As String = GetUniqueKey(resourceObject.Name)
            Dim description As String = resourceObject.Name
            Dim objectType As Integer = 19
            Dim objectDeviceInstance As Integer = resourceObject.GetObjectIdentifier().InstanceId
            Dim rsName As String = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)
            Dim defaultValue As String = String.Format("{0:0}", resourceObject.DefaultValue.Value)
            Dim stateText As Object = ""
            If Not IsNothing(resourceObject.Enumeration) Then
                stateText = CInt(resourceObject.Enumeration.Key)
                ' The value StateTexts.Add returns replaces the Key assigned just before, so the
                ' column ends up holding Add's result.
                stateText = StateTexts.Add(resourceObject.Enumeration)
            End If
            Return FormatLineEDE(name, DeviceInstance, description, objectType, objectDeviceInstance, rsName, "", "", "", If(resourceObject.HasPriorityTable(), "Y", "N"), "Y", "", "", stateText, "")
        End Function

        ''' <summary>
        ''' Produces one line for a calendar, taking the state text from the matching calendar shape
        ''' when there is one.
        ''' </summary>
        Private Function GetBacnetCalendarEDE(resourceObject As BacnetCalendarResource) As String
            Dim name As String = GetUniqueKey(resourceObject.Name)
            Dim description As String = resourceObject.Name
            Dim objectType As Integer = 6
            Dim objectDeviceInstance As Integer = resourceObject.GetObjectIdentifier().InstanceId
            Dim rsName As String = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)
            Dim stateText As Object = ""
            ' The shape whose Index equals the resource's Index is chosen;
            ' DefaultIfEmpty(Nothing).FirstOrDefault yields Nothing when none matches, and the
            ' first one wins if several do.
            Dim cal As BacnetCalendar = Project.GetShapesOfType(GetType(BacnetCalendar)).Select(Function(shape) CType(shape, BacnetCalendar)).Where(Function(calShape) calShape.Index = resourceObject.Index).DefaultIfEmpty(Nothing).FirstOrDefault()
            If Not IsNothing(cal) Then
                ' The calendar registers the format of the shape's CurrentState port without
                ' checking IsSupportedFormat, unlike the schedule builder.
                stateText = StateTexts.Add(cal.OutputPorts("CurrentState").Format)
            End If
            ' Calendar and schedule lines pass "N" in the argument after the priority flag, where
            ' every other builder passes "Y".
            Return FormatLineEDE(name, DeviceInstance, description, objectType, objectDeviceInstance, rsName, "", "", "", If(resourceObject.HasPriorityTable(), "Y", "N"), "N", "", "", stateText, "")
        End Function

        Private Function GetBacnetScheduleEDE(resourceObject As BacnetScheduleResource) As String
            Dim name As String = GetUniqueKey(resourceObject.Name)
            Dim description As String = resourceObject.Name
            Dim objectType As Integer = 17
            Dim objectDeviceInstance As Integer = resourceObject.GetObjectIdentifier().InstanceId
            Dim rsName As String = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)
            Dim stateText As Object = ""
            ' State texts are taken from the BacnetSchedule shape whose Index matches this
            ' schedule, when its format is supported.
            Dim sch As BacnetSchedule = Project.GetShapesOfType(GetType(BacnetSchedule)).Select(Function(shape) CType(shape, BacnetSchedule)).Where(Function(schShape) schShape.Index = resourceObject.Index).DefaultIfEmpty(Nothing).FirstOrDefault()
            ' AndAlso short-circuits, so a missing schedule shape never reaches OutputPorts, and
            ' an unsupported format leaves the state text empty.
            If Not IsNothing(sch) AndAlso StateTexts.IsSupportedFormat(sch.OutputPorts("CurrentState").Format) Then
                stateText = StateTexts.Add(sch.OutputPorts("CurrentState").Format)
            End If
            Return FormatLineEDE(name, DeviceInstance, description, objectType, objectDeviceInstance, rsName, "", "", "", If(resourceObject.HasPriorityTable(), "Y", "N"), "N", "", "", stateText, "")
        End Function

        ''' <summary>
        ''' Produces one line for a light-and-sunblind module input, named after the resource that
        ''' feeds it.
        ''' </summary>
        Private Function GetBacnetLightAndSunblindModuleInputEDE(resourceObject As BacnetLightAndSunblindModuleInputResource) As String
            ' The name joins the source resource of the first relation that targets this input
            ' with the input's own name, for example "Module1" and "In2" give "Module1_In2"; First
            ' throws InvalidOperationException when no relation targets this resource.
            Dim name As String = GetUniqueKey(resourceObject.GetRelationsAsTarget().First().FromResource.Name & "_" & resourceObject.Name)
            Dim description As String = resourceObject.GetRelationsAsTarget().First().FromResource.Name & "_" & resourceObject.Name
            Dim objectType As Integer = 13
            ' The instance comes from the associated object resource, not from this resource's own
            ' identifier.
            Dim objectDeviceInstance As Integer = resourceObject.GetObjectResource().GetObjectIdentifier().InstanceId
            Dim rsName As String = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)

            Dim stateText As Object = ""

            ' State text is filled only when the resource format is an EnumFormat, whose
            ' enumeration is resolved against the project before registration.
            If TypeOf resourceObject.ResourceFormat Is EnumFormat Then
                stateText = StateTexts.Add(CType(resourceObject.ResourceFormat, EnumFormat).GetEnumeration(Project))
            End If
            ' The priority column is fixed at "N" for these inputs.
            Return FormatLineEDE(name, DeviceInstance, description, objectType, objectDeviceInstance, rsName, "", "", "", "N", "Y", "", "", stateText, "")
        End Function

        ''' <summary>
        ''' Produces one line for a light output, either as a binary mode object with state text or
        ''' as an electrical object with a unit.
        ''' </summary>
        Private Function GetBacnetLightOutputEDE(resourceObject As BacnetLightOutputResource) As String
            ' The generated format is used only in the binary branch, and only when StateTexts
            ' supports it.
            Dim resourceFormat As PortFormat = resourceObject.GenerateResourceFormat()
            Dim name As String = GetUniqueKey(resourceObject.GetRelationsAsTarget().First().FromResource.Name & "_" & resourceObject.Name)
            Dim description As String = resourceObject.GetRelationsAsTarget().First().FromResource.Name & "_" & resourceObject.Name
            Dim objectDeviceInstance As Integer = resourceObject.GetObjectResource().GetObjectIdentifier().InstanceId
            Dim rsName As String = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)

            Dim stateText As Object = ""
            Dim objectUnits As Object = ""
            Dim objectType As String = ""


            ' ObjectType 1 selects type code 4 with state text; any other value selects type code
            ' 1 and takes the unit from an EngineeringUnitsFormat.
            If resourceObject.ObjectType.Value = 1 Then 'mode binary
                objectType = 4
                If StateTexts.IsSupportedFormat(resourceFormat) Then
                    stateText = StateTexts.Add(resourceFormat)
                End If
            Else 'electrical things
                objectType = 1
                If TypeOf resourceObject.ResourceFormat Is EngineeringUnitsFormat Then
                    ' The unit Id is written as a whole number, so Id 62 becomes "62"; other
                    ' format kinds leave the unit column empty.
                    objectUnits = String.Format("{0:0}", CInt(CType(resourceObject.ResourceFormat, EngineeringUnitsFormat).Units.Id))
                End If

            End If
            ' The priority flag is read from the associated object resource rather than from the
            ' light output.
            Return FormatLineEDE(name, DeviceInstance, description, objectType, objectDeviceInstance, rsName, "", "", "", If(resourceObject.GetObjectResource().HasPriorityTable(), "Y", "N"), "Y", "", "", stateText, objectUnits)
        End Function

        ''' <summary>
        ''' Emits the translation line, a line break, then the rotation line without a trailing
        ''' break, which the caller adds.
        ''' </summary>
        Private Function GetBacnetSunblindOutputEDE(resourceObject As BacnetSunblindOutputResource) As String
            Dim sb As New Text.StringBuilder
            ' Get translation
            sb.AppendLine(GetBacnetSunblindOutputTranslationEDE(resourceObject))
            ' Get rotation
            sb.Append(GetBacnetSunblindOutputRotationEDE(resourceObject))
            Return sb.ToString
        End Function

        Private Function GetBacnetSunblindOutputRotationEDE(resourceObject As BacnetSunblindOutputResource) As String
            ' The first relation whose target is a rotation object supplies it; when there is
            ' none, rotation is Nothing and reading its Name throws NullReferenceException, so the
            ' output needs such a relation.
            Dim rotation As BacnetSunblindOutputRotationObjectResource = resourceObject.GetRelationsAsSource _
                                                                         .Where(Function(res) TypeOf res.ToResource Is BacnetSunblindOutputRotationObjectResource) _
                                                                         .Select(Function(res) res.ToResource) _
                                                                         .DefaultIfEmpty(Nothing) _
                                                                         .FirstOrDefault()
            Dim name As String = GetUniqueKey(resourceObject.GetRelationsAsTarget().First().FromResource.Name & "_" & rotation.Name)
            Dim description As String = resourceObject.GetRelationsAsTarget().First().FromResource.Name & "_" & rotation.Name
            ' The instance and priority flag come from GetRotationObjectResource, separately from
            ' the relation lookup that supplies the name, description and unit.
            Dim objectDeviceInstance As Integer = resourceObject.GetRotationObjectResource().GetObjectIdentifier().InstanceId
            Dim rsName As String = If(String.IsNullOrEmpty(rotation.Description), String.Empty, rotation.Description)
            Dim objectUnits As Object = CInt(rotation.ObjectUnit.Value)
            ' Rotation lines use type code 1 and carry the rotation object's unit.
            Return FormatLineEDE(name, DeviceInstance, description, 1, objectDeviceInstance, rsName, "", "", "", If(resourceObject.GetRotationObjectResource.HasPriorityTable(), "Y", "N"), "Y", "", "", "", objectUnits)
        End Function

        Private Function GetBacnetSunblindOutputTranslationEDE(resourceObject As BacnetSunblindOutputResource) As String
            ' The translation object is found the same way, from the first relation targeting a
            ' translation object, and must exist for the name lookup below.
            Dim translation As BacnetSunblindOutputTranslationObjectResource = resourceObject.GetRelationsAsSource _
                                                                               .Where(Function(res) TypeOf res.ToResource Is BacnetSunblindOutputTranslationObjectResource) _
                                                                               .Select(Function(res) res.ToResource) _
                                                                               .DefaultIfEmpty(Nothing) _
                                                                               .FirstOrDefault()

            Dim name As String = GetUniqueKey(resourceObject.GetRelationsAsTarget().First().FromResource.Name & "_" & translation.Name)
            Dim description As String = resourceObject.GetRelationsAsTarget.First.FromResource.Name & "_" & translation.Name
            ' The instance and priority flag come from GetTranslationObjectResource, separately
            ' from the relation lookup.
            Dim objectDeviceInstance As Integer = resourceObject.GetTranslationObjectResource().GetObjectIdentifier().InstanceId
            Dim rsName As String = If(String.IsNullOrEmpty(translation.Description), String.Empty, translation.Description)
            Dim objectUnits As Object = CInt(translation.ObjectUnit.Value)
            Return FormatLineEDE(name, DeviceInstance, description, 1, objectDeviceInstance, rsName, "", "", "", If(resourceObject.GetTranslationObjectResource.HasPriorityTable(), "Y", "N"), "Y", "", "", "", objectUnits)
        End Function

        ''' <summary>
        ''' Emits illuminance, temperature and remote temperature lines in that order, each from its
        ''' own object resource.
        ''' </summary>
        Private Function GetBacnetMultiSensorEDE(resourceObject As BacnetMultiSensorResource) As String
            Dim sb As New Text.StringBuilder
            ' Get Illuminance
            sb.AppendLine(GetBacnetMultiSensorIlluminance(resourceObject.GetIlluminanceObjectResource()))
            ' Get Temperature
            sb.AppendLine(GetBacnetMultiSensorTemperature(resourceObject.GetTemperatureObjectResource()))
            ' Get Remote temperature
            sb.Append(GetBacnetMultiSensorRemoteTemperature(resourceObject.GetRemoteTemperatureObjectResource()))
            Return sb.ToString
        End Function

        Private Function GetBacnetMultiSensorIlluminance(resourceProperty As BacnetMultiSensorIlluminanceObjectResource) As String
            ' The name suffix and the description text are both the ObjectName property value, not
            ' the resource name, prefixed with the source resource of the first incoming relation.
            Dim name As String = GetUniqueKey(resourceProperty.GetRelationsAsTarget().First().FromResource.Name & "_" & CStr(resourceProperty.ObjectName.Value))
            Dim description As String = resourceProperty.GetRelationsAsTarget().First().FromResource.Name & "_" & CStr(resourceProperty.ObjectName.Value)
            ' Illuminance and temperature lines use type code 0 with a unit.
            Dim objectType As Integer = 0
            Dim objectDeviceInstance As Integer = resourceProperty.GetObjectIdentifier().InstanceId
            Dim rsName As String = CStr(resourceProperty.ObjectName.Value)
            Dim objectUnits As Object = CInt(resourceProperty.ObjectUnit.Value)
            Return FormatLineEDE(name, DeviceInstance, description, objectType, objectDeviceInstance, rsName, "", "", "", If(resourceProperty.HasPriorityTable(), "Y", "N"), "Y", "", "", "", objectUnits)
        End Function

        Private Function GetBacnetMultiSensorRemoteTemperature(resourceProperty As BacnetMultiSensorRemoteTemperatureObjectResource) As String
            Dim name As String = GetUniqueKey(resourceProperty.GetRelationsAsTarget().First().FromResource.Name & "_" & CStr(resourceProperty.ObjectName.Value))
            Dim description As String = resourceProperty.GetRelationsAsTarget().First().FromResource.Name & "_" & CStr(resourceProperty.ObjectName.Value)
            ' The remote temperature line uses type code 13 yet still carries a unit.
            Dim objectType As Integer = 13
            Dim objectDeviceInstance As Integer = resourceProperty.GetObjectIdentifier().InstanceId
            Dim rsName As String = CStr(resourceProperty.ObjectName.Value)
            Dim objectUnits As Object = CInt(resourceProperty.ObjectUnit.Value)
            Return FormatLineEDE(name, DeviceInstance, description, objectType, objectDeviceInstance, rsName, "", "", "", If(resourceProperty.HasPriorityTable(), "Y", "N"), "Y", "", "", "", objectUnits)
        End Function
        Private Function GetBacnetMultiSensorTemperature(resourceProperty As BacnetMultiSensorTemperatureObjectResource) As String
            Dim name As String = GetUniqueKey(resourceProperty.GetRelationsAsTarget().First().FromResource.Name & "_" & CStr(resourceProperty.ObjectName.Value))
            Dim description As String = resourceProperty.GetRelationsAsTarget().First().FromResource.Name & "_" & CStr(resourceProperty.ObjectName.Value)
            Dim objectType As Integer = 0
            Dim objectDeviceInstance As Integer = resourceProperty.GetObjectIdentifier().InstanceId
            Dim rsName As String = CStr(resourceProperty.ObjectName.Value)
            Dim objectUnits As Object = CInt(resourceProperty.ObjectUnit.Value)
            Return FormatLineEDE(name, DeviceInstance, description, objectType, objectDeviceInstance, rsName, "", "", "", If(resourceProperty.HasPriorityTable(), "Y", "N"), "Y", "", "", "", objectUnits)
        End Function
        ''' <summary>
        ''' Produces one line for a PID resource with a fixed type code and a unit, and no default,
        ''' limits or alarms.
        ''' </summary>
        Private Function GetBacnetPidEDE(resourceObject As BacnetPidResource) As String
            Dim name As String = GetUniqueKey(resourceObject.Name)
            Dim description As String = resourceObject.Name
            Dim objectType As Integer = 12
            Dim objectDeviceInstance As Integer = resourceObject.GetObjectIdentifier().InstanceId
            Dim rsName As String = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)
            Dim objectUnits As Object = CInt(resourceObject.ObjectUnit.Value)
            Return FormatLineEDE(name, DeviceInstance, description, objectType, objectDeviceInstance, rsName, "", "", "", If(resourceObject.HasPriorityTable(), "Y", "N"), "Y", "", "", "", objectUnits)
        End Function

        ''' <summary>
        ''' Emits one line for each input type the module supports, each terminated by its own
        ''' newline, so a module with no supported types yields an empty string.
        ''' </summary>
        Private Function GetBacnetSmartVueModuleEDE(resourceObject As BacnetSmartVueModuleResource) As String
            Dim name As String = ""
            Dim description As String = ""
            Dim rsName As String = ""
            Dim objectType As Integer
            Dim objectDeviceInstance As Integer
            Dim objectName As String = ""
            Dim smartVueModuleObject As BacnetObjectAndAlarmParametersProperty
            Dim lowAlarm As Object = ""
            Dim highAlarm As Object = ""
            Dim stateText As Object = ""
            Dim objectUnits As Object = ""
            ' Alarm values use up to five decimals: 18 gives "18.0" and 18.123456 gives
            ' "18.12346".
            Dim format As String = "{0:0.0####}"

            Dim sb As New Text.StringBuilder
            ' Enum.GetValues returns the members sorted by underlying value, which fixes the order
            ' of the module's lines.
            For Each type As SmartVueInputType In [Enum].GetValues(GetType(SmartVueInputType))
                If resourceObject.SupportsInputType(type) Then
                    ' The enum member name is used as the suffix, so module "Room" with Motion
                    ' gives description "Room_Motion" and description text "Room Motion".
                    objectName = [Enum].GetName(GetType(SmartVueInputType), type)
                    name = GetUniqueKey(resourceObject.Name & "_" & objectName)
                    description = resourceObject.Name & "_" & objectName
                    ' Each input type gets its own object instance from the module.
                    objectDeviceInstance = resourceObject.GetObjectInstanceId(type)
                    rsName = (resourceObject.Name & " " & objectName).Trim()
                    ' ModuleObjects is indexed by the input type; CType throws
                    ' InvalidCastException if that element is not a
                    ' BacnetObjectAndAlarmParametersProperty.
                    smartVueModuleObject = CType(resourceObject.ModuleObjects.Elements(type), BacnetObjectAndAlarmParametersProperty)

                    'Alarms
                    If resourceObject.ModuleAlarmsEnable.Value(type).value Then
                        highAlarm = ""
                        lowAlarm = ""
                        ' The limit flags are read by name, and any value above zero fills the
                        ' matching alarm column.
                        If smartVueModuleObject.AlarmParameters.LimitEnable.Properties("HighLimit").Value > 0 Then
                            'process highlimits first
                            highAlarm = String.Format(format, smartVueModuleObject.AlarmParameters.HighLimit.Value)
                        End If
                        If smartVueModuleObject.AlarmParameters.LimitEnable.Properties("LowLimit").Value > 0 Then
                            lowAlarm = String.Format(format, smartVueModuleObject.AlarmParameters.LowLimit.Value)
                        End If
                    Else
                        highAlarm = ""
                        lowAlarm = ""
                    End If
                    ' Only Motion gets state text, from the format of the "Motion" output port on
                    ' the SmartVue shape with the same Index; if no shape matches, the column
                    ' stays empty.
                    If type = SmartVueInputType.Motion Then
                        stateText = ""
                        Dim module1 As BacnetSmartVueModule = Project.GetShapesOfType(GetType(BacnetSmartVueModule)).Select(Function(b) CType(b, BacnetSmartVueModule)).Where(Function(b) b.Index = resourceObject.Index).DefaultIfEmpty(Nothing).FirstOrDefault()
                        If Not module1 Is Nothing Then
                            Dim output As OutputPort = module1.OutputPorts("Motion")
                            stateText = StateTexts.Add(output.Format)
                        End If

                    Else
                        stateText = ""
                    End If
                    ' Motion becomes type code 3 with no unit; every other input type becomes type
                    ' code 0 with its object's unit.
                    If type <> SmartVueInputType.Motion Then
                        objectUnits = CInt(smartVueModuleObject.ObjectUnit.Value)
                        objectType = 0
                    Else
                        objectUnits = ""
                        objectType = 3
                    End If
                    ' Priority is fixed at "N" and no default or limits are written for module
                    ' lines.
                    sb.AppendLine(FormatLineEDE(name, DeviceInstance, description, objectType, objectDeviceInstance, rsName, "", "", "", "N", "Y", highAlarm, lowAlarm, stateText, objectUnits))

                End If
            Next
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Emits the setpoint line first, then the position line, each ending in a newline.
        ''' </summary>
        Private Function GetBacnetVavActuatorEDE(resourceObject As BacnetVavActuatorResource) As String
            Dim sb As New Text.StringBuilder()
            sb.AppendLine(GetBacnetVavActuatorSetpointEDE(resourceObject.ActuatorSetpoint))
            sb.AppendLine(GetBacnetVavActuatorPositionEDE(resourceObject.ActuatorPosition))
            Return sb.ToString()
        End Function
        ''' <summary>
        ''' The position object uses the fixed instance 6 and type code 1 with priority "Y"; with no
        ''' As clause the function returns Object.
        ''' </summary>
        Private Function GetBacnetVavActuatorPositionEDE(objectParameter As BacnetObjectParametersProperty)
            Dim name As String = GetUniqueKey(objectParameter.Owner.Name & "_" & objectParameter.Name)
            Dim description As String = objectParameter.Owner.Name & "_" & objectParameter.Name
            Dim objectType As Integer = 1
            Dim objectDeviceInstance As Integer = 6
            ' When the owner has no description, trimming leaves only the DisplayName, for example
            ' " Position" becomes "Position".
            Dim rsName As String = (objectParameter.Owner.Description & " " & objectParameter.DisplayName).trim()

            Return FormatLineEDE(name, DeviceInstance, description, objectType, objectDeviceInstance, rsName, "", "", "", "Y", "Y", "", "", "", "")
        End Function

        ''' <summary>
        ''' The setpoint object uses the fixed instance 7 and type code 2 with a unit and priority
        ''' "N"; it also returns Object.
        ''' </summary>
        Private Function GetBacnetVavActuatorSetpointEDE(objectParameter As BacnetObjectParametersProperty)
            Dim name As String = GetUniqueKey(objectParameter.Owner.Name & "_" & objectParameter.Name)
            Dim description As String = objectParameter.Owner.Name & "_" & objectParameter.Name
            Dim objectType As Integer = 2
            Dim objectDeviceInstance As Integer = 7
            Dim rsName As String = (objectParameter.Owner.Description & " " & objectParameter.DisplayName).trim()
            Dim objectUnits As Object = CInt(objectParameter.ObjectUnit.Value)

            Return FormatLineEDE(name, DeviceInstance, description, objectType, objectDeviceInstance, rsName, "", "", "", "N", "Y", "", "", "", objectUnits)
        End Function

        ''' <summary>
        ''' Produces one line for a VAV differential pressure resource with type code 0 and a unit,
        ''' and no default, limits or alarms.
        ''' </summary>
        Private Function GetBacnetVavDiffPressureEDE(resourceObject As BacnetVavDiffPressureResource) As String
            Dim name As String = GetUniqueKey(resourceObject.Name)
            Dim description As String = resourceObject.Name
            Dim objectType As Integer = 0
            Dim objectDeviceInstance As Integer = resourceObject.GetObjectIdentifier().InstanceId
            Dim rsName As String = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description)
            Dim objectUnits As Object = CInt(resourceObject.ObjectUnit.Value)

            Return FormatLineEDE(name, DeviceInstance, description, objectType, objectDeviceInstance, rsName, "", "", "", If(resourceObject.HasPriorityTable(), "Y", "N"), "Y", "", "", "", objectUnits)
        End Function

        ''' <summary>
        ''' Produces one line for a wireless input: analog with unit and alarms when there is no
        ''' enumeration, or type code 3 with state text when there is one.
        ''' </summary>
        Private Function GetBacnetWirelessInputEDE(resourceObject As BacnetWirelessInputResource) As String
            Dim name As String = GetUniqueKey(resourceObject.Name)
            Dim description As String = resourceObject.Name
            Dim objectType As Integer

            Dim objectDeviceInstance As Integer = resourceObject.GetObjectIdentifier().InstanceId

            ' The description is trimmed only when it is non-empty; otherwise String.Empty is
            ' used.
            Dim rsName As String = If(String.IsNullOrEmpty(resourceObject.Description), String.Empty, resourceObject.Description.Trim())

            Dim stateText As Object = ""
            Dim objectUnits As Object = ""
            Dim format As String = ""
            ' The presence of an enumeration chooses both the type code and the format used for
            ' the default and the alarms.
            If IsNothing(resourceObject.Enumeration) Then
                format = "{0:0.0#####}"
                objectUnits = CInt(resourceObject.ObjectUnit.Value)
                objectType = 0
            Else
                format = "{0:0}"
                stateText = StateTexts.Add(resourceObject.Enumeration)
                objectType = 3
            End If
            ' The default uses the chosen format, so 21 gives "21.0" for an analog input and 1
            ' gives "1" for an enumerated one.
            Dim defaultValue As Object = String.Format(format, resourceObject.Default.Value)

            Dim highAlarm As Object = ""
            Dim lowAlarm As Object = ""

            ' And evaluates both operands without short-circuit, and alarms are exported only for
            ' inputs without an enumeration.
            If (resourceObject.AlarmEnable.Value And IsNothing(resourceObject.Enumeration)) Then

                ' Element 6 of AlarmParameters holds the enable flags; index 1 equal to 1 takes
                ' the high alarm from element 2, and index 2 equal to 1 takes the low alarm from
                ' element 3.
                If resourceObject.AlarmParameters.Value(6).value(1).value = 1 Then
                    highAlarm = String.Format(format, resourceObject.AlarmParameters.Value(2).value)
                End If
                If resourceObject.AlarmParameters.Value(6).value(2).value = 1 Then
                    lowAlarm = String.Format(format, resourceObject.AlarmParameters.Value(3).value)
                End If
            End If

            Return FormatLineEDE(name, DeviceInstance, description, objectType, objectDeviceInstance, rsName, defaultValue, "", "", If(resourceObject.HasPriorityTable(), "Y", "N"), "Y", highAlarm, lowAlarm, stateText, objectUnits)
        End Function
    End Class
End Namespace
