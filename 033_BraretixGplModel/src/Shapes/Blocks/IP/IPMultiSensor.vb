' Models a multi-sensor as a diagram block with one zone input and a fixed set of output ports.
' The outputs cover sensed space temperature, light level and motion, the remote temperature,
' setpoint, occupancy and fan speed values, and eight group commands with their summary ports.
' CreatePorts builds every port by name, and the accessor properties find those ports by the same
' names, so the ports must exist before any accessor or format assignment runs. The parameterless
' constructor sets the display formats, except for the two space-temperature outputs, whose unit
' UpdateContent chooses later from the project's measurement system. An index property tied to a
' limited resource type links the block to a configured resource, and GetOutputNumberFromPort maps
' a port back to a numeric output slot.
#Region " Imports "

Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.CustomEnumerations
#End Region

Namespace Shapes.Blocks.IP

    ''' <summary>
    ''' Diagram block limited to the IP platform and the multi-sensor template; it counts as one
    ''' instance of a limited resource and updates its temperature formats when its resource content
    ''' changes.
    ''' </summary>
    <Serializable(), SinglePlatformRequirement("IP"), SinglePlatformRequirement("Template:MultiSensor"), ContextualHelp(408)>
    Public Class IPMultiSensor
        Inherits Block
        Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent

#Region " Constructor "
        ''' <summary>
        ''' Builds the port set first, because each Format assignment below reaches its port through
        ''' a name lookup in OutputPorts, and that lookup only finds ports CreatePorts has already
        ''' added.
        ''' </summary>
        Public Sub New()
            CreatePorts()

            Me.Width = 180

            'outputs
            Me.SensorMotionOutput.Format = New BooleanFormat()
            ' Reliability outputs share one enumeration format fetched by key from the
            ' GeneralEnumerationManager singleton; the same key is used again for the lux-level
            ' and remote temperature reliability ports.
            Me.SensorSpaceTempReliabilityOutput.Format = GeneralEnumerationManager.Instance().GetEnumerationFormat("Bacnet.Standard.Reliability")
            Me.SensorSpaceTempOutOfServiceOutput.Format = New BooleanFormat()
            Me.SensorSpaceTempFaultOutput.Format = New BooleanFormat()
            ' Light level is given a fixed engineering unit here; SensorSpaceTemp, RemoteSpaceTemp
            ' and RemoteSetpoint get no format in this constructor, and the two temperature
            ' outputs receive degrees later in UpdateContent.
            Me.SensorLuxLevelOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Luxes))
            Me.SensorLuxLevelReliabilityOutput.Format = GeneralEnumerationManager.Instance().GetEnumerationFormat("Bacnet.Standard.Reliability")
            Me.SensorLuxLevelOutOfServiceOutput.Format = New BooleanFormat()
            Me.SensorLuxLevelFaultOutput.Format = New BooleanFormat()
            Me.RemoteSpaceTempReliabilityOutput.Format = GeneralEnumerationManager.Instance().GetEnumerationFormat("Bacnet.Standard.Reliability")
            Me.RemoteSpaceTempOutOfServiceOutput.Format = New BooleanFormat()
            Me.RemoteSpaceTempFaultOutput.Format = New BooleanFormat()
            Me.RemoteSetpointUpdateOutput.Format = New BooleanFormat()
            Me.RemoteFanSpeedUpdateOutput.Format = New BooleanFormat()
            ' Fan speed and the group ports use controller-specific enumeration keys; all eight
            ' GroupN outputs and LastGroupCommand share the group command enumeration, while
            ' LastGroupUpdated uses a different key, so its values are labelled from a different
            ' list.
            Me.RemoteFanSpeedOutput.Format = GeneralEnumerationManager.Instance().GetEnumerationFormat("Bacnet.Controllers.MultiSensorRemoteFanSpeed")
            Me.RemoteOccupancyUpdateOutput.Format = New BooleanFormat()
            Me.RemoteOccupancyOutput.Format = New BooleanFormat()
            Me.Group1Output.Format = GeneralEnumerationManager.Instance().GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroupCommand")
            Me.Group2Output.Format = GeneralEnumerationManager.Instance().GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroupCommand")
            Me.Group3Output.Format = GeneralEnumerationManager.Instance().GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroupCommand")
            Me.Group4Output.Format = GeneralEnumerationManager.Instance().GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroupCommand")
            Me.Group5Output.Format = GeneralEnumerationManager.Instance().GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroupCommand")
            Me.Group6Output.Format = GeneralEnumerationManager.Instance().GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroupCommand")
            Me.Group7Output.Format = GeneralEnumerationManager.Instance().GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroupCommand")
            Me.Group8Output.Format = GeneralEnumerationManager.Instance().GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroupCommand")
            Me.LastGroupUpdatedOutput.Format = GeneralEnumerationManager.Instance().GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroup")
            Me.LastGroupCommandOutput.Format = GeneralEnumerationManager.Instance().GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroupCommand")
            ' GroupUpdate is formatted as a flag, like the other update outputs above.
            Me.GroupUpdateOutput.Format = New BooleanFormat()


        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Each accessor returns the output port registered under its name string, so that string
        ''' must match the one used in CreatePorts exactly; the lookup is by name, and a mismatch is
        ''' not caught at compile time.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property SensorSpaceTempOutput() As OutputPort
            Get
                Return Me.OutputPorts("SensorSpaceTemp")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property SensorSpaceTempOutOfServiceOutput() As OutputPort
            Get
                Return Me.OutputPorts("SensorSpaceTempOutOfService")
            End Get
        End Property

        <Browsable(False)> _
            Public ReadOnly Property SensorSpaceTempFaultOutput() As OutputPort
            Get
                Return Me.OutputPorts("SensorSpaceTempFault")
            End Get
        End Property

        <Browsable(False)> _
            Public ReadOnly Property SensorSpaceTempReliabilityOutput() As OutputPort
            Get
                Return Me.OutputPorts("SensorSpaceTempReliability")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property SensorMotionOutput() As OutputPort
            Get
                Return Me.OutputPorts("SensorMotion")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property SensorLuxLevelOutput() As OutputPort
            Get
                Return Me.OutputPorts("SensorLuxLevel")
            End Get
        End Property

        <Browsable(False)> _
            Public ReadOnly Property SensorLuxLevelOutOfServiceOutput() As OutputPort
            Get
                Return Me.OutputPorts("SensorLuxLevelOutOfService")
            End Get
        End Property

        <Browsable(False)> _
            Public ReadOnly Property SensorLuxLevelFaultOutput() As OutputPort
            Get
                Return Me.OutputPorts("SensorLuxLevelFault")
            End Get
        End Property

        <Browsable(False)> _
            Public ReadOnly Property SensorLuxLevelReliabilityOutput() As OutputPort
            Get
                Return Me.OutputPorts("SensorLuxLevelReliability")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property RemoteSpaceTempOutput() As OutputPort
            Get
                Return Me.OutputPorts("RemoteSpaceTemp")
            End Get
        End Property

        <Browsable(False)> _
            Public ReadOnly Property RemoteSpaceTempOutOfServiceOutput() As OutputPort
            Get
                Return Me.OutputPorts("RemoteSpaceTempOutOfService")
            End Get
        End Property

        <Browsable(False)> _
            Public ReadOnly Property RemoteSpaceTempFaultOutput() As OutputPort
            Get
                Return Me.OutputPorts("RemoteSpaceTempFault")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property RemoteSpaceTempReliabilityOutput() As OutputPort
            Get
                Return Me.OutputPorts("RemoteSpaceTempReliability")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property RemoteFanSpeedOutput() As OutputPort
            Get
                Return Me.OutputPorts("RemoteFanSpeed")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property RemoteFanSpeedUpdateOutput() As OutputPort
            Get
                Return Me.OutputPorts("RemoteFanSpeedUpdate")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property RemoteSetpointOutput() As OutputPort
            Get
                Return Me.OutputPorts("RemoteSetpoint")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property RemoteSetpointUpdateOutput() As OutputPort
            Get
                Return Me.OutputPorts("RemoteSetpointUpdate")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property RemoteOccupancyOutput() As OutputPort
            Get
                Return Me.OutputPorts("RemoteOccupancy")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property RemoteOccupancyUpdateOutput() As OutputPort
            Get
                Return Me.OutputPorts("RemoteOccupancyUpdate")
            End Get
        End Property

        ''' <summary>
        ''' Group1 through Group8 are compared by object identity, not by name, in
        ''' GetOutputNumberFromPort.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property Group1Output() As OutputPort
            Get
                Return Me.OutputPorts("Group1")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property Group2Output() As OutputPort
            Get
                Return Me.OutputPorts("Group2")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property Group3Output() As OutputPort
            Get
                Return Me.OutputPorts("Group3")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property Group4Output() As OutputPort
            Get
                Return Me.OutputPorts("Group4")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property Group5Output() As OutputPort
            Get
                Return Me.OutputPorts("Group5")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property Group6Output() As OutputPort
            Get
                Return Me.OutputPorts("Group6")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property Group7Output() As OutputPort
            Get
                Return Me.OutputPorts("Group7")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property Group8Output() As OutputPort
            Get
                Return Me.OutputPorts("Group8")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property LastGroupUpdatedOutput() As OutputPort
            Get
                Return Me.OutputPorts("LastGroupUpdated")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property LastGroupCommandOutput() As OutputPort
            Get
                Return Me.OutputPorts("LastGroupCommand")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property GroupUpdateOutput() As OutputPort
            Get
                Return Me.OutputPorts("GroupUpdate")
            End Get
        End Property

        ''' <summary>
        ''' Only input of the block; it is created through the overridable
        ''' CreateSensorZoneInputPort, so this lookup depends on that method adding a port named
        ''' SensorZone.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property SensorZoneInput() As InputPort
            Get
                Return Me.InputPorts("SensorZone")
            End Get
        End Property

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' Display name is looked up from the resource manager for
                ' BacnetMultiSensorResource.
                Return ResourceManager.GetResourceDisplayName(GetType(BacnetMultiSensorResource))
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            ' Icon is fetched by the key MultiSensor.
            Return GetBlockImage("MultiSensor")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                ' Files the block under the SmartSensor category.
                Return BlockCategory.SmartSensor
            End Get
        End Property
#End Region

#Region " ILimitedResource Members "

        Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' Fetches the LimitedResourceProperty that CreateProperties registers under the
                ' shared index property name; the CType cast expects the entry under that name to
                ' be of that type.
                Return CType(Me.Properties(LimitedResourceProperty.LimitedResourceIndexPropertyName), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes go through IndexProperty, so the index value is stored in the block's
        ''' property collection, not in a field of this class.
        ''' </summary>
        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                Return IndexProperty.Value
            End Get
            Set(ByVal Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' Overridable; CreateProperties passes this value to the index property, so an override
        ''' changes which resource type the index is tied to.
        ''' </summary>
        Public Overridable ReadOnly Property ResourceType() As System.Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(IPMultiSensorResource)
            End Get
        End Property

#End Region

#Region " ISelfResourceManageable Implementation "

        ''' <summary>
        ''' NonSerialized, so this flag is not written out with the block; a newly constructed
        ''' instance starts with it set to True.
        ''' </summary>
        <NonSerialized()> _
        Private m_ResourceManagementEnabled As Boolean = True

        ''' <summary>
        ''' Private, so outside code can reach the flag only through the ISelfResourceManageable
        ''' interface.
        ''' </summary>
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return Me.m_ResourceManagementEnabled
            End Get
            Set(ByVal Value As Boolean)
                Me.m_ResourceManagementEnabled = Value
            End Set
        End Property

#End Region

        <Browsable(False)> _
        Public ReadOnly Property NumberOutput() As OutputPort
            Get
                ' Number is created hidden in CreatePorts and matches no branch in
                ' GetOutputNumberFromPort, which returns -1 for it.
                Return Me.OutputPorts("Number")
            End Get
        End Property

        Public ReadOnly Property UseDynamicPortCreation() As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
            Get
                ' Always False: the block reports that it does not use dynamic port creation, and
                ' its ports are the fixed set built in CreatePorts.
                Return False
            End Get
        End Property

#Region " Block Methods "

        Protected Overrides Sub CreateProperties()
            ' Registers the limited resource index property under the shared name that
            ' IndexProperty later looks up, tied to the current ResourceType.
            Me.Properties.Add(New LimitedResourceProperty(LimitedResourceProperty.LimitedResourceIndexPropertyName, Me.ResourceType))
        End Sub

        ''' <summary>
        ''' Deserialization constructor: the base class restores the serialized state first, then
        ''' the port set is rebuilt in code. The format assignments made by the parameterless
        ''' constructor are not part of this path.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        ''' <summary>
        ''' Adds 31 outputs and hides 22 of them. That leaves nine visible by default:
        ''' SensorSpaceTemp, SensorLuxLevel, SensorMotion, the four remote value ports, Group1 and
        ''' Group2. The method is Overridable and both constructors call it, so an override runs for
        ''' new and deserialized instances alike.
        ''' </summary>
        Protected Overridable Sub CreatePorts()
            CreateSensorZoneInputPort()

            ' Port names here are also the keys used by the accessor properties and the prefixes
            ' tested in GetOutputNumberFromPort, so renaming a port means changing all three
            ' places.
            Me.OutputPorts.Add(New OutputPort(Me, "SensorSpaceTemp", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "SensorSpaceTempOutOfService", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "SensorSpaceTempFault", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "SensorSpaceTempReliability", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "SensorLuxLevel", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "SensorLuxLevelOutOfService", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "SensorLuxLevelFault", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "SensorLuxLevelReliability", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "SensorMotion", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "RemoteSpaceTemp", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "RemoteSpaceTempOutOfService", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "RemoteSpaceTempFault", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "RemoteSpaceTempReliability", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "RemoteSetpoint", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "RemoteSetpointUpdate", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "RemoteOccupancy", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "RemoteOccupancyUpdate", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "RemoteFanSpeed", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "RemoteFanSpeedUpdate", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "Group1", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "Group2", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "Group3", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "Group4", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "Group5", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "Group6", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "Group7", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "Group8", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "LastGroupUpdated", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "LastGroupCommand", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "GroupUpdate", PortType.Real))
            Me.OutputPorts.Add(New OutputPort(Me, "Number", PortType.Real))

            ' Visibility is set only after all Add calls, because each accessor needs its port to
            ' be registered already.
            Me.NumberOutput.Visible = False
            Me.SensorSpaceTempOutOfServiceOutput.Visible = False
            Me.SensorSpaceTempFaultOutput.Visible = False
            Me.SensorSpaceTempReliabilityOutput.Visible = False
            Me.SensorLuxLevelOutOfServiceOutput.Visible = False
            Me.SensorLuxLevelFaultOutput.Visible = False
            Me.SensorLuxLevelReliabilityOutput.Visible = False
            Me.RemoteSpaceTempOutOfServiceOutput.Visible = False
            Me.RemoteSpaceTempFaultOutput.Visible = False
            Me.RemoteSpaceTempReliabilityOutput.Visible = False
            Me.RemoteFanSpeedUpdateOutput.Visible = False
            Me.RemoteSetpointUpdateOutput.Visible = False
            Me.RemoteOccupancyUpdateOutput.Visible = False
            ' Groups 3 to 8 start hidden, while Group1 and Group2 stay shown.
            Me.Group3Output.Visible = False
            Me.Group4Output.Visible = False
            Me.Group5Output.Visible = False
            Me.Group6Output.Visible = False
            Me.Group7Output.Visible = False
            Me.Group8Output.Visible = False
            Me.LastGroupUpdatedOutput.Visible = False
            Me.LastGroupCommandOutput.Visible = False
            Me.GroupUpdateOutput.Visible = False

        End Sub

        ''' <summary>
        ''' Separate overridable hook, so a derived block can replace the zone input without
        ''' rewriting CreatePorts.
        ''' </summary>
        Protected Overridable Sub CreateSensorZoneInputPort()
            Me.InputPorts.Add(New InputPort(Me, "SensorZone", PortType.Real, True))
        End Sub

        ''' <summary>
        ''' Builds a fresh instance through the parameterless constructor, which supplies the ports
        ''' and their default formats, then has the base class copy this shape's properties onto it.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim s As New IPMultiSensor()
            MyBase.CopyShapeProperties(s)
            Return s
        End Function

#End Region

        ''' <summary>
        ''' Has no body, so detaching from a resource leaves the formats that UpdateContent set
        ''' unchanged.
        ''' </summary>
        Public Sub DeattachFromResource(ByVal resource As Braretix.Gpl.Model.Configuration.ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
        End Sub

        ''' <summary>
        ''' With a Nothing resource nothing changes, and the two temperature outputs keep whatever
        ''' format they had, which this class does not set on a new block.
        ''' </summary>
        Public Sub UpdateContent(ByVal resource As Braretix.Gpl.Model.Configuration.ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
            If resource IsNot Nothing Then
                ' Chooses the unit for both space-temperature outputs from the resource's project:
                ' MeasurementSystem.US gives degrees Fahrenheit, and any other value falls to the
                ' Else branch and gives degrees Celsius.
                If resource.Project.MeasurementSystem = MeasurementSystem.US Then
                    Me.SensorSpaceTempOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DegreesFahrenheit))
                    Me.RemoteSpaceTempOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DegreesFahrenheit))
                Else
                    Me.SensorSpaceTempOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DegreesCelsius))
                    Me.RemoteSpaceTempOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DegreesCelsius))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Maps a port to a slot number from 0 to 16, or -1 when nothing matches. The first seven
        ''' slots use invariant, case-insensitive prefix matching, so a family's status ports share
        ''' its number: SensorSpaceTempFault starts with SensorSpaceTemp and returns 0, and
        ''' RemoteSetpointUpdate returns 4. port.Name is read before any other check, so a Nothing
        ''' port raises a NullReferenceException.
        ''' </summary>
        Public Function GetOutputNumberFromPort(ByVal port As Braretix.Gpl.Model.Shapes.Blocks.IPort) As Integer
            If port.Name.StartsWith("SensorSpaceTemp", StringComparison.InvariantCultureIgnoreCase) Then
                Return 0
            ElseIf port.Name.StartsWith("SensorLuxLevel", StringComparison.InvariantCultureIgnoreCase) Then
                Return 1
            ElseIf port.Name.StartsWith("SensorMotion", StringComparison.InvariantCultureIgnoreCase) Then
                Return 2
            ElseIf port.Name.StartsWith("RemoteSpaceTemp", StringComparison.InvariantCultureIgnoreCase) Then
                Return 3
            ElseIf port.Name.StartsWith("RemoteSetpoint", StringComparison.InvariantCultureIgnoreCase) Then
                Return 4
            ElseIf port.Name.StartsWith("RemoteOccupancy", StringComparison.InvariantCultureIgnoreCase) Then
                Return 5
            ElseIf port.Name.StartsWith("RemoteFanSpeed", StringComparison.InvariantCultureIgnoreCase) Then
                Return 6
            ElseIf port Is Me.Group1Output Then
                Return 7
            ElseIf port Is Me.Group2Output Then
                Return 8
            ElseIf port Is Me.Group3Output Then
                Return 9
            ElseIf port Is Me.Group4Output Then
                Return 10
            ElseIf port Is Me.Group5Output Then
                Return 11
            ElseIf port Is Me.Group6Output Then
                Return 12
            ElseIf port Is Me.Group7Output Then
                Return 13
            ElseIf port Is Me.Group8Output Then
                Return 14
            ElseIf port Is Me.LastGroupCommandOutput Then
                Return 15
            ElseIf port Is Me.LastGroupUpdatedOutput Then
                Return 16
            End If

            ' Reached by Number, GroupUpdate, SensorZone and any port whose name matches none of
            ' the prefixes and that is not one of this block's group ports.
            Return -1
        End Function
    End Class

End Namespace
