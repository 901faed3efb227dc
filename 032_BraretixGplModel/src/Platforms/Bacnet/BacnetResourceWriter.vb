' Emits a BACnet project's resources as XML Point elements through the inherited Writer.
' WritePoint checks the resource's type and sends module-style resources to dedicated writers,
' each of which can emit several Points. All other resources go to the base class, whose behaviour
' this class adjusts through the InternalWritePoint, WriteResourceIndex and GetResourceTypeId
' overrides. Most typeId values follow one scheme: the BACnet object type plus 100. After the
' points, WriteAdditionalInformation appends a Schedules section covering both schedule and
' calendar resources.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Network.Data

Namespace Platforms.Bacnet
    Public Class BacnetResourceWriter
        Inherits ResourceWriter
        ''' <summary>
        ''' Version text handed to the base writer for this platform's output.
        ''' </summary>
        Protected Overrides ReadOnly Property Version As String
            Get
                Return "3.0"
            End Get
        End Property

        ''' <summary>
        ''' Starting index value supplied to the base writer for this platform.
        ''' </summary>
        Protected Overrides ReadOnly Property StartIndex As Integer
            Get
                Return 1
            End Get
        End Property

        Public Sub New(ByVal project As Project)
            MyBase.New(project)
        End Sub

        Public Sub New(ByVal project As Project, ByVal resources As IEnumerable(Of ResourceUsageInfo))
            MyBase.New(project, resources)
        End Sub

        Protected Overrides Sub WritePoint(ByVal resource As ResourceUsageInfo)
            ' Select Case True tests each TypeOf in order and takes the first match, so a type
            ' that derives from two listed types is handled by the earlier case. Unmatched
            ' resources fall through to the base writer.
            Select Case True
                Case TypeOf resource Is BacnetSmartVueModuleResource
                    Me.WriteSmartVueModule(CType(resource, BacnetSmartVueModuleResource))
                Case TypeOf resource Is BacnetVavActuatorResource
                    Me.WriteVavActuator(CType(resource, BacnetVavActuatorResource))
                Case TypeOf resource Is BacnetLightAndSunblindModuleInputResource
                    Me.WriteLightSunblindInput(CType(resource, BacnetLightAndSunblindModuleInputResource))
                Case TypeOf resource Is BacnetLightOutputResource
                    Me.WriteLightOutput(CType(resource, BacnetLightOutputResource))
                Case TypeOf resource Is BacnetSunblindOutputResource
                    Me.WriteSunblindOutput(CType(resource, BacnetSunblindOutputResource))
                Case TypeOf resource Is BacnetMultiSensorResource
                    Me.WriteMultiSensor(CType(resource, BacnetMultiSensorResource))
                Case Else
                    MyBase.WritePoint(resource)
            End Select
        End Sub

        ''' <summary>
        ''' Writes up to four Points, one for each input type the module supports. Each name is
        ''' taken by fixed position in ModuleObjects: 0 temperature, 1 humidity, 2 CO2, 3 motion.
        ''' </summary>
        Private Sub WriteSmartVueModule(ByVal resource As BacnetSmartVueModuleResource)
            If resource.SupportsInputType(SmartVueInputType.SpaceTemp) Then
                Me.Writer.WriteStartElement("Point")
                ' typeId 100 fits the object type + 100 scheme for object type 0; the motion Point
                ' uses 103, which is object type 3.
                Me.Writer.WriteAttributeString("typeId", CStr(100))
                ' Spaces are stripped from the display name, so "Smart Vue Module" would become
                ' "SmartVueModule".
                Me.Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType()).Replace(" ", ""))
                Me.Writer.WriteElementString("Name", CType(resource.ModuleObjects.Elements(0), BacnetObjectParametersProperty).ObjectName.Value)
                ' Index is the object instance id the resource reports for this input type, not
                ' the ModuleObjects position.
                Me.Writer.WriteElementString("Index", CStr(resource.GetObjectInstanceId(SmartVueInputType.SpaceTemp)))
                Me.Writer.WriteElementString("BacProp", String.Empty)
                ' Only the US measurement system gives Fahrenheit; every other setting gives
                ' Celsius.
                If resource.Project.MeasurementSystem = MeasurementSystem.US Then
                    Me.WriteResourceFormat(New EngineeringUnitsFormat(Units.EngineeringUnits.TemperatureInFahrenheit))
                Else
                    Me.WriteResourceFormat(New EngineeringUnitsFormat(Units.EngineeringUnits.TemperatureInCelsius))
                End If
                Me.Writer.WriteEndElement()
            End If

            If resource.SupportsInputType(SmartVueInputType.Humidity) Then
                Me.Writer.WriteStartElement("Point")
                Me.Writer.WriteAttributeString("typeId", CStr(100))
                Me.Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType()).Replace(" ", ""))
                Me.Writer.WriteElementString("Name", CType(resource.ModuleObjects.Elements(1), BacnetObjectParametersProperty).ObjectName.Value)
                Me.Writer.WriteElementString("Index", CStr(resource.GetObjectInstanceId(SmartVueInputType.Humidity)))
                Me.Writer.WriteElementString("BacProp", String.Empty)
                Me.WriteResourceFormat(New EngineeringUnitsFormat(Units.EngineeringUnits.RelativeHumidityInPercent))
                Me.Writer.WriteEndElement()
            End If

            If resource.SupportsInputType(SmartVueInputType.CO2) Then
                Me.Writer.WriteStartElement("Point")
                Me.Writer.WriteAttributeString("typeId", CStr(100))
                Me.Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType()).Replace(" ", ""))
                Me.Writer.WriteElementString("Name", CType(resource.ModuleObjects.Elements(2), BacnetObjectParametersProperty).ObjectName.Value)
                Me.Writer.WriteElementString("Index", CStr(resource.GetObjectInstanceId(SmartVueInputType.CO2)))
                Me.Writer.WriteElementString("BacProp", String.Empty)
                Me.WriteResourceFormat(New EngineeringUnitsFormat(Units.EngineeringUnits.CO2Ppm))
                Me.Writer.WriteEndElement()
            End If

            If resource.SupportsInputType(SmartVueInputType.Motion) Then
                Me.Writer.WriteStartElement("Point")
                Me.Writer.WriteAttributeString("typeId", CStr(103))
                Me.Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType()).Replace(" ", ""))
                Me.Writer.WriteElementString("Name", CType(resource.ModuleObjects.Elements(3), BacnetObjectParametersProperty).ObjectName.Value)
                Me.Writer.WriteElementString("Index", CStr(resource.GetObjectInstanceId(SmartVueInputType.Motion)))
                Me.Writer.WriteElementString("BacProp", String.Empty)
                ' The motion Point uses a BooleanFormat with no labels, unlike the ON/OFF form
                ' used for light outputs.
                Me.WriteResourceFormat(New BooleanFormat())
                Me.Writer.WriteEndElement()
            End If
        End Sub

        ''' <summary>
        ''' Writes two Points at fixed indexes: the actuator position at Index 6 with an empty
        ''' BacProp, then the setpoint at Index 7. Each Point's unit is its object's ObjectUnit
        ''' value cast to EngineeringUnits.
        ''' </summary>
        Private Sub WriteVavActuator(ByVal resource As BacnetVavActuatorResource)
            Me.Writer.WriteStartElement("Point")
            Me.Writer.WriteAttributeString("typeId", CStr(100))
            Me.Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType()).Replace(" ", ""))
            Me.Writer.WriteElementString("Name", resource.ActuatorPosition.ObjectName.Value)
            Me.Writer.WriteElementString("Index", CStr(6))
            Me.Writer.WriteElementString("BacProp", String.Empty)
            Me.WriteResourceFormat(New EngineeringUnitsFormat(CType(resource.ActuatorPosition.ObjectUnit.Value, Units.EngineeringUnits)))

            Me.Writer.WriteEndElement()

            Me.Writer.WriteStartElement("Point")
            Me.Writer.WriteAttributeString("typeId", CStr(101))
            Me.Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType()).Replace(" ", ""))
            Me.Writer.WriteElementString("Name", resource.ActuatorSetpoint.ObjectName.Value)
            Me.Writer.WriteElementString("Index", CStr(7))
            ' cmd="t" on BacProp together with WriteAccess ovr="t" is the same marking that
            ' InternalWritePoint gives objects with a priority table.
            Me.Writer.WriteStartElement("BacProp")
            Me.Writer.WriteAttributeString("cmd", "t")
            Me.Writer.WriteEndElement()
            Me.Writer.WriteStartElement("WriteAccess")
            Me.Writer.WriteAttributeString("ovr", "t")
            Me.Writer.WriteEndElement()
            Me.WriteResourceFormat(New EngineeringUnitsFormat(CType(resource.ActuatorSetpoint.ObjectUnit.Value, Units.EngineeringUnits)))

            Me.Writer.WriteEndElement()

        End Sub

        Private Sub WriteLightSunblindInput(ByVal resource As BacnetLightAndSunblindModuleInputResource)
            Me.Writer.WriteStartElement("Point")
            ' typeId is the object's type plus 100; for example, object type 3 yields "103".
            Me.Writer.WriteAttributeString("typeId", CStr(CInt(resource.GetObjectResource.GetObjectIdentifier.ObjectType) + 100))
            Me.Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType()).Replace(" ", ""))
            Me.Writer.WriteElementString("Name", resource.GetObjectResource.ObjectName.Value)
            Me.Writer.WriteElementString("Index", CStr(resource.GetObjectResource.GetObjectIdentifier.InstanceId))
            Me.Writer.WriteElementString("BacProp", String.Empty)

            ' The format is an enum keyed "ST" whose second argument is the object's unit value
            ' written as a string.
            Me.WriteResourceFormat(New EnumFormat("ST", CStr(resource.GetObjectResource.ObjectUnit.Value)))

            Me.Writer.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Writes a single commandable Point whose Index is the object's BACnet instance id.
        ''' </summary>
        Private Sub WriteLightOutput(ByVal resource As BacnetLightOutputResource)
            Me.Writer.WriteStartElement("Point")
            Me.Writer.WriteAttributeString("typeId", CStr(CInt(resource.GetObjectResource.GetObjectIdentifier.ObjectType) + 100))
            Me.Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType()).Replace(" ", ""))
            Me.Writer.WriteElementString("Name", resource.GetObjectResource.ObjectName.Value)
            Me.Writer.WriteElementString("Index", CStr(resource.GetObjectResource.GetObjectIdentifier.InstanceId))
            Me.Writer.WriteStartElement("BacProp")
            Me.Writer.WriteAttributeString("cmd", "t")
            Me.Writer.WriteEndElement()

            Me.Writer.WriteStartElement("WriteAccess")
            Me.Writer.WriteAttributeString("ovr", "t")
            Me.Writer.WriteEndElement()

            ' Format precedence: an explicit ResourceFormat on the resource first, then an ON/OFF
            ' boolean when the object type value is 1, and otherwise engineering units from the
            ' object's unit.
            If resource.ResourceFormat IsNot Nothing Then
                Me.WriteResourceFormat(resource.ResourceFormat)
            ElseIf resource.GetObjectResource.ObjectType.Value = 1 Then
                Me.WriteResourceFormat(New BooleanFormat("ON", "OFF"))
            Else
                Me.WriteResourceFormat(New EngineeringUnitsFormat(CType(resource.GetObjectResource.ObjectUnit.Value, Units.EngineeringUnits)))
            End If
            Me.Writer.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Writes two commandable Points for one sunblind output: translation in percent, then
        ''' rotation in angular degrees. Each takes its typeId, name and index from its own BACnet
        ''' object.
        ''' </summary>
        Private Sub WriteSunblindOutput(ByVal resource As BacnetSunblindOutputResource)
            Me.Writer.WriteStartElement("Point")
            Me.Writer.WriteAttributeString("typeId", CStr(CInt(resource.GetTranslationObjectResource.GetObjectIdentifier.ObjectType) + 100))
            Me.Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType()).Replace(" ", ""))
            Me.Writer.WriteElementString("Name", resource.GetTranslationObjectResource.ObjectName.Value)
            Me.Writer.WriteElementString("Index", CStr(resource.GetTranslationObjectResource.GetObjectIdentifier.InstanceId))
            Me.Writer.WriteStartElement("BacProp")
            Me.Writer.WriteAttributeString("cmd", "t")
            Me.Writer.WriteEndElement()

            Me.Writer.WriteStartElement("WriteAccess")
            Me.Writer.WriteAttributeString("ovr", "t")
            Me.Writer.WriteEndElement()

            Me.WriteResourceFormat(New EngineeringUnitsFormat(Units.EngineeringUnits.PERCENT))
            Me.Writer.WriteEndElement()

            Me.Writer.WriteStartElement("Point")
            Me.Writer.WriteAttributeString("typeId", CStr(CInt(resource.GetRotationObjectResource.GetObjectIdentifier.ObjectType) + 100))
            Me.Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType()).Replace(" ", ""))
            Me.Writer.WriteElementString("Name", resource.GetRotationObjectResource.ObjectName.Value)
            Me.Writer.WriteElementString("Index", CStr(resource.GetRotationObjectResource.GetObjectIdentifier.InstanceId))
            Me.Writer.WriteStartElement("BacProp")
            Me.Writer.WriteAttributeString("cmd", "t")
            Me.Writer.WriteEndElement()

            Me.Writer.WriteStartElement("WriteAccess")
            Me.Writer.WriteAttributeString("ovr", "t")
            Me.Writer.WriteEndElement()

            Me.WriteResourceFormat(New EngineeringUnitsFormat(Units.EngineeringUnits.DegreesAngular))

            Me.Writer.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Writes three read-only Points (empty BacProp): temperature, illuminance in lux, and
        ''' remote temperature. Both temperatures follow the project's measurement system.
        ''' </summary>
        Private Sub WriteMultiSensor(ByVal resource As BacnetMultiSensorResource)
            Me.Writer.WriteStartElement("Point")
            Me.Writer.WriteAttributeString("typeId", CStr(CInt(resource.GetTemperatureObjectResource.GetObjectIdentifier.ObjectType) + 100))
            Me.Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType()).Replace(" ", ""))
            Me.Writer.WriteElementString("Name", resource.GetTemperatureObjectResource.ObjectName.Value)
            Me.Writer.WriteElementString("Index", CStr(resource.GetTemperatureObjectResource.GetObjectIdentifier.InstanceId))
            Me.Writer.WriteElementString("BacProp", String.Empty)
            If resource.Project.MeasurementSystem = MeasurementSystem.US Then
                Me.WriteResourceFormat(New EngineeringUnitsFormat(Units.EngineeringUnits.TemperatureInFahrenheit))
            Else
                Me.WriteResourceFormat(New EngineeringUnitsFormat(Units.EngineeringUnits.TemperatureInCelsius))
            End If
            Me.Writer.WriteEndElement()

            Me.Writer.WriteStartElement("Point")
            Me.Writer.WriteAttributeString("typeId", CStr(CInt(resource.GetIlluminanceObjectResource.GetObjectIdentifier.ObjectType) + 100))
            Me.Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType()).Replace(" ", ""))
            Me.Writer.WriteElementString("Name", resource.GetIlluminanceObjectResource.ObjectName.Value)
            Me.Writer.WriteElementString("Index", CStr(resource.GetIlluminanceObjectResource.GetObjectIdentifier.InstanceId))
            Me.Writer.WriteElementString("BacProp", String.Empty)
            Me.WriteResourceFormat(New EngineeringUnitsFormat(Units.EngineeringUnits.Lux))
            Me.Writer.WriteEndElement()

            Me.Writer.WriteStartElement("Point")
            Me.Writer.WriteAttributeString("typeId", CStr(CInt(resource.GetRemoteTemperatureObjectResource.GetObjectIdentifier.ObjectType) + 100))
            Me.Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType()).Replace(" ", ""))
            Me.Writer.WriteElementString("Name", resource.GetRemoteTemperatureObjectResource.ObjectName.Value)
            Me.Writer.WriteElementString("Index", CStr(resource.GetRemoteTemperatureObjectResource.GetObjectIdentifier.InstanceId))
            Me.Writer.WriteElementString("BacProp", String.Empty)
            If resource.Project.MeasurementSystem = MeasurementSystem.US Then
                Me.WriteResourceFormat(New EngineeringUnitsFormat(Units.EngineeringUnits.TemperatureInFahrenheit))
            Else
                Me.WriteResourceFormat(New EngineeringUnitsFormat(Units.EngineeringUnits.TemperatureInCelsius))
            End If
            Me.Writer.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Adds the BacProp and WriteAccess children only for BACnet object resources; other
        ''' resources get neither from this override.
        ''' </summary>
        Protected Overrides Sub InternalWritePoint(ByVal resource As ResourceUsageInfo)
            If TypeOf resource Is BacnetObjectResource Then
                Dim bacnetResource As BacnetObjectResource = CType(resource, BacnetObjectResource)

                Me.Writer.WriteStartElement("BacProp")
                ' cmd is "t" when the object has a priority table and "f" otherwise.
                If bacnetResource.HasPriorityTable Then
                    Me.Writer.WriteAttributeString("cmd", "t")
                Else
                    Me.Writer.WriteAttributeString("cmd", "f")
                End If
                Me.Writer.WriteEndElement()

                ' With a priority table, access is override. Without one, access is set, except
                ' for hardware input, wireless input, PID and VAV differential pressure resources,
                ' which get no WriteAccess. Example: a PID resource with no priority table is
                ' written as cmd="f" with no WriteAccess.
                If bacnetResource.HasPriorityTable Then
                    Me.Writer.WriteStartElement("WriteAccess")
                    Me.Writer.WriteAttributeString("ovr", "t")
                    Me.Writer.WriteEndElement()
                ElseIf Not TypeOf bacnetResource Is BacnetHardwareInputResource AndAlso
                        Not TypeOf bacnetResource Is BacnetWirelessInputResource AndAlso
                        Not TypeOf bacnetResource Is BacnetPidResource AndAlso
                        Not TypeOf bacnetResource Is BacnetVavDiffPressureResource Then
                    Me.Writer.WriteStartElement("WriteAccess")
                    Me.Writer.WriteAttributeString("set", "t")
                    Me.Writer.WriteEndElement()
                End If
            End If
        End Sub

        ''' <summary>
        ''' VAV differential pressure always gets Index 5, and wireless inputs use their BACnet
        ''' instance id. All other resources get the base index.
        ''' </summary>
        Protected Overrides Sub WriteResourceIndex(ByVal resource As ResourceUsageInfo)
            Select Case True
                Case TypeOf resource Is BacnetVavDiffPressureResource
                    Me.Writer.WriteElementString("Index", CStr(5))
                Case TypeOf resource Is BacnetWirelessInputResource
                    Me.Writer.WriteElementString("Index", CStr(CType(resource, BacnetWirelessInputResource).GetObjectIdentifier.InstanceId))
                Case Else
                    MyBase.WriteResourceIndex(resource)
            End Select
        End Sub

        Protected Overrides Sub WriteAdditionalInformation()
            Me.WriteSchedules()
        End Sub

        Protected Sub WriteSchedules()
            ' Schedules are listed first and calendars are appended after them, so output follows
            ' that order.
            Dim schedules As List(Of ResourceUsageInfo) = Me.Project.ResourceManager.GetResources(GetType(BacnetScheduleResource))
            schedules.AddRange(Me.Project.ResourceManager.GetResources(GetType(BacnetCalendarResource)))
            ' The Schedules wrapper is omitted entirely when there are no schedule or calendar
            ' resources.
            If schedules.Count > 0 Then
                Me.Writer.WriteStartElement("Schedules")

                For Each resource As ResourceUsageInfo In schedules
                    Me.WriteSchedule(resource)
                Next

                Me.Writer.WriteEndElement()
            End If
        End Sub

        Protected Sub WriteSchedule(ByVal resource As ResourceUsageInfo)
            Dim attribute As ResourceConfigurationInfoAttribute

            ' The element name comes from the first ResourceConfigurationInfoAttribute found on
            ' the resource type or its base types. A type without the attribute makes the (0)
            ' index throw.
            attribute = CType(resource.GetType().GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)(0), ResourceConfigurationInfoAttribute)

            Me.Writer.WriteStartElement(attribute.ComponentName)
            Me.Writer.WriteAttributeString("index", CStr(resource.Index))
            Me.Writer.WriteAttributeString("name", Me.GetResourceName(resource))
            Me.Writer.WriteEndElement()
        End Sub

        ''' <summary>
        ''' A BACnet object resource maps to its object type plus 100 (for example, object type 2
        ''' gives 102); any other resource gives 0.
        ''' </summary>
        Protected Overrides Function GetResourceTypeId(ByVal resource As ResourceUsageInfo) As Integer
            If TypeOf resource Is BacnetObjectResource Then
                Return CInt(CType(resource, BacnetObjectResource).GetObjectIdentifier.ObjectType) + 100
            End If

            Return 0
        End Function
    End Class
End Namespace
