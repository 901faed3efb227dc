' Defines a diagram block for a BACnet multi-sensor with one numeric input and a fixed set of
' numeric outputs for temperature, light level, motion, remote user requests and eight group
' commands. Both constructors build the ports through CreatePorts, and every port accessor fetches
' its port from the collection by name, so the names in CreatePorts and in the accessors must stay
' identical. The parameterless constructor then assigns display formats. UpdateContent later picks
' Celsius or Fahrenheit for the two space temperature outputs from the attached resource's
' project, and OnShapeVersionChanged fills in formats when a version "1" shape is upgraded. The
' block is bound to a BacnetMultiSensorResource through the "Index" limited-resource property, and
' GetOutputNumberFromPort maps output ports to small integers.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Structure
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units

Namespace Shapes.Blocks.Bacnet
    <Serializable()>
    <SinglePlatformRequirement("Bacnet")>
    <SinglePlatformRequirement("Template:MultiSensor")>
    <ContextualHelp(408)>
    Public Class BacnetMultiSensor
        Inherits Block
        Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent

#Region " Constructor & Co "

        Public Sub New()
            ' The ports must exist before any format is assigned, because each ...Output accessor
            ' fetches its port from OutputPorts by name; moving this call below the format lines
            ' would leave those lookups with no port to find.
            CreatePorts()
            ' Fixed default width for a new block; the clone path inherits it because Clone goes
            ' through this constructor.
            Me.Width = 180

            'set the default format
            SensorMotionOutput.Format = New BooleanFormat
            ' All three reliability outputs (sensor temperature, lux level, remote temperature)
            ' use the same enumeration format, fetched by key from the general enumeration
            ' manager.
            SensorSpaceTempReliabilityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            SensorSpaceTempOutOfServiceOutput.Format = New BooleanFormat
            SensorSpaceTempFaultOutput.Format = New BooleanFormat

            ' The lux unit is fixed here regardless of measurement system. The two space
            ' temperature outputs get no format in this constructor; their units come from
            ' UpdateContent once a resource is known.
            SensorLuxLevelOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Luxes))
            SensorLuxLevelReliabilityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            SensorLuxLevelOutOfServiceOutput.Format = New BooleanFormat
            SensorLuxLevelFaultOutput.Format = New BooleanFormat

            RemoteSpaceTempReliabilityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            RemoteSpaceTempOutOfServiceOutput.Format = New BooleanFormat
            RemoteSpaceTempFaultOutput.Format = New BooleanFormat

            ' The three "Update" flags are boolean; each pairs with the value port of the same
            ' name prefix and shares its number in GetOutputNumberFromPort.
            RemoteSetpointUpdateOutput.Format = New BooleanFormat
            RemoteFanSpeedUpdateOutput.Format = New BooleanFormat
            ' Fan speed requests use an enumeration format specific to this controller type rather
            ' than a numeric unit.
            RemoteFanSpeedOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.MultiSensorRemoteFanSpeed")

            RemoteOccupancyUpdateOutput.Format = New BooleanFormat
            RemoteOccupancyOutput.Format = New BooleanFormat

            ' Group1 to Group8 and LastGroupCommand share the group command enumeration, while
            ' LastGroupUpdated uses the separate group enumeration.
            Group1Output.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroupCommand")
            Group2Output.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroupCommand")
            Group3Output.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroupCommand")
            Group4Output.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroupCommand")
            Group5Output.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroupCommand")
            Group6Output.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroupCommand")
            Group7Output.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroupCommand")
            Group8Output.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroupCommand")

            ' These three formats are the same ones OnShapeVersionChanged assigns when a shape
            ' stored as version "1" is upgraded.
            LastGroupUpdatedOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroup")
            LastGroupCommandOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroupCommand")
            GroupUpdateOutput.Format = New BooleanFormat

        End Sub

        ''' <summary>
        ''' Deserialization path: the base restores the stored state, then the ports are rebuilt by
        ''' the same CreatePorts call as the parameterless constructor. Unlike that constructor, no
        ''' formats are assigned here.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        ''' <summary>
        ''' Registers the single "Index" property, tied to the BacnetMultiSensorResource type;
        ''' IndexProperty and Index read it back by that exact key, so the key must match in all
        ''' three places.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Properties.Add(New LimitedResourceProperty("Index", GetType(BacnetMultiSensorResource)))
        End Sub

        ''' <summary>
        ''' Adds the one input and every output, then hides those not shown by default. The string
        ''' passed to each port is the key its accessor property uses later, so renaming a port here
        ''' means renaming it in the accessor and in GetOutputNumberFromPort's prefix tests.
        ''' </summary>
        Private Sub CreatePorts()
            ' SensorZone is the only input port; no accessor other than SensorZoneInput refers to
            ' it.
            InputPorts.Add(New InputPort(Me, "SensorZone", PortType.Numeric, True))

            OutputPorts.Add(New OutputPort(Me, "SensorSpaceTemp", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "SensorSpaceTempOutOfService", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "SensorSpaceTempFault", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "SensorSpaceTempReliability", PortType.Numeric))

            OutputPorts.Add(New OutputPort(Me, "SensorLuxLevel", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "SensorLuxLevelOutOfService", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "SensorLuxLevelFault", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "SensorLuxLevelReliability", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "SensorMotion", PortType.Numeric))

            OutputPorts.Add(New OutputPort(Me, "RemoteSpaceTemp", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "RemoteSpaceTempOutOfService", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "RemoteSpaceTempFault", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "RemoteSpaceTempReliability", PortType.Numeric))

            OutputPorts.Add(New OutputPort(Me, "RemoteSetpoint", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "RemoteSetpointUpdate", PortType.Numeric))

            OutputPorts.Add(New OutputPort(Me, "RemoteOccupancy", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "RemoteOccupancyUpdate", PortType.Numeric))

            OutputPorts.Add(New OutputPort(Me, "RemoteFanSpeed", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "RemoteFanSpeedUpdate", PortType.Numeric))

            OutputPorts.Add(New OutputPort(Me, "Group1", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Group2", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Group3", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Group4", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Group5", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Group6", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Group7", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Group8", PortType.Numeric))

            OutputPorts.Add(New OutputPort(Me, "LastGroupUpdated", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "LastGroupCommand", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "GroupUpdate", PortType.Numeric))

            ' The Number port is added last and hidden. It gets no format in the constructor and
            ' matches none of the tests in GetOutputNumberFromPort, so it falls through to that
            ' method's final result of 0.
            OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
            NumberOutput.Visible = False

            ' These Visible assignments go through the name-based accessors, so they must come
            ' after every Add above. Left visible by default: SensorSpaceTemp, SensorLuxLevel,
            ' SensorMotion, RemoteSpaceTemp, RemoteSetpoint, RemoteOccupancy, RemoteFanSpeed,
            ' Group1 and Group2.
            SensorSpaceTempOutOfServiceOutput.Visible = False
            SensorSpaceTempFaultOutput.Visible = False
            SensorSpaceTempReliabilityOutput.Visible = False

            SensorLuxLevelOutOfServiceOutput.Visible = False
            SensorLuxLevelFaultOutput.Visible = False
            SensorLuxLevelReliabilityOutput.Visible = False

            RemoteSpaceTempOutOfServiceOutput.Visible = False
            RemoteSpaceTempFaultOutput.Visible = False
            RemoteSpaceTempReliabilityOutput.Visible = False

            RemoteFanSpeedUpdateOutput.Visible = False
            RemoteSetpointUpdateOutput.Visible = False
            RemoteOccupancyUpdateOutput.Visible = False

            ' Of the group ports only Group1 and Group2 remain visible; the rest, plus the
            ' last-group and GroupUpdate outputs, start hidden.
            Group3Output.Visible = False
            Group4Output.Visible = False
            Group5Output.Visible = False
            Group6Output.Visible = False
            Group7Output.Visible = False
            Group8Output.Visible = False
            LastGroupUpdatedOutput.Visible = False
            LastGroupCommandOutput.Visible = False
            GroupUpdateOutput.Visible = False
        End Sub

        ''' <summary>
        ''' The block picture is looked up by the key "MultiSensor".
        ''' </summary>
        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return GetBlockImage("MultiSensor")
        End Function

#End Region

        ''' <summary>
        ''' Building the copy through the parameterless constructor gives it its own ports and
        ''' default formats before CopyShapeProperties copies this instance's shape properties onto
        ''' it.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim clonedShape As New BacnetMultiSensor
            CopyShapeProperties(clonedShape)
            Return clonedShape
        End Function

        ''' <summary>
        ''' The name shown for the block comes from the resource manager's display name for the
        ''' resource type, not from fixed text in this class.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return ResourceManager.GetResourceDisplayName(GetType(BacnetMultiSensorResource))
            End Get
        End Property

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.SmartSensor
            End Get
        End Property

        ''' <summary>
        ''' The version "2" pairs with OnShapeVersionChanged, which acts only on an old version of
        ''' "1".
        ''' </summary>
        <Browsable(False)>
        Public Overrides ReadOnly Property Version As String
            Get
                Return "2"
            End Get
        End Property

        ''' <summary>
        ''' Returns the entry registered under "Index" in CreateProperties.
        ''' </summary>
        Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                Return Properties("Index")
            End Get
        End Property

        ''' <summary>
        ''' The value lives in IndexProperty.Value as an object. The getter converts it with CInt,
        ''' so a value of Nothing reads as 0, and a value that cannot be converted to Integer raises
        ''' an exception.
        ''' </summary>
        Public Property Index As Integer Implements ILimitedResource.Index
            Get
                Return CInt(IndexProperty.Value)
            End Get
            Set(ByVal Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' The same resource type as CreateProperties and ProgrammaticName use; keeping all three
        ''' identical keeps the index, display name and resource binding consistent.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(BacnetMultiSensorResource)
            End Get
        End Property

        ''' <summary>
        ''' False because the port set is fixed by CreatePorts rather than built from configuration.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Each accessor below looks up its port by the name used in CreatePorts, so it returns the
        ''' port registered under that key in the block's collection.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property SensorZoneInput As InputPort
            Get
                Return InputPorts("SensorZone")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property NumberOutput As OutputPort
            Get
                Return OutputPorts("Number")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SensorSpaceTempOutput As OutputPort
            Get
                Return OutputPorts("SensorSpaceTemp")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SensorSpaceTempOutOfServiceOutput As OutputPort
            Get
                Return OutputPorts("SensorSpaceTempOutOfService")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SensorSpaceTempFaultOutput As OutputPort
            Get
                Return OutputPorts("SensorSpaceTempFault")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SensorSpaceTempReliabilityOutput As OutputPort
            Get
                Return OutputPorts("SensorSpaceTempReliability")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SensorMotionOutput As OutputPort
            Get
                Return OutputPorts("SensorMotion")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SensorLuxLevelOutput As OutputPort
            Get
                Return OutputPorts("SensorLuxLevel")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SensorLuxLevelOutOfServiceOutput As OutputPort
            Get
                Return OutputPorts("SensorLuxLevelOutOfService")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SensorLuxLevelFaultOutput As OutputPort
            Get
                Return OutputPorts("SensorLuxLevelFault")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SensorLuxLevelReliabilityOutput As OutputPort
            Get
                Return OutputPorts("SensorLuxLevelReliability")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RemoteSpaceTempOutput As OutputPort
            Get
                Return OutputPorts("RemoteSpaceTemp")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RemoteSpaceTempOutOfServiceOutput As OutputPort
            Get
                Return OutputPorts("RemoteSpaceTempOutOfService")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RemoteSpaceTempFaultOutput As OutputPort
            Get
                Return OutputPorts("RemoteSpaceTempFault")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RemoteSpaceTempReliabilityOutput As OutputPort
            Get
                Return OutputPorts("RemoteSpaceTempReliability")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RemoteFanSpeedOutput As OutputPort
            Get
                Return OutputPorts("RemoteFanSpeed")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RemoteFanSpeedUpdateOutput As OutputPort
            Get
                Return OutputPorts("RemoteFanSpeedUpdate")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RemoteSetpointOutput As OutputPort
            Get
                Return OutputPorts("RemoteSetpoint")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RemoteSetpointUpdateOutput As OutputPort
            Get
                Return OutputPorts("RemoteSetpointUpdate")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RemoteOccupancyOutput As OutputPort
            Get
                Return OutputPorts("RemoteOccupancy")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RemoteOccupancyUpdateOutput As OutputPort
            Get
                Return OutputPorts("RemoteOccupancyUpdate")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property Group1Output As OutputPort
            Get
                Return OutputPorts("Group1")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property Group2Output As OutputPort
            Get
                Return OutputPorts("Group2")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property Group3Output As OutputPort
            Get
                Return OutputPorts("Group3")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property Group4Output As OutputPort
            Get
                Return OutputPorts("Group4")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property Group5Output As OutputPort
            Get
                Return OutputPorts("Group5")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property Group6Output As OutputPort
            Get
                Return OutputPorts("Group6")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property Group7Output As OutputPort
            Get
                Return OutputPorts("Group7")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property Group8Output As OutputPort
            Get
                Return OutputPorts("Group8")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property LastGroupUpdatedOutput As OutputPort
            Get
                Return OutputPorts("LastGroupUpdated")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property LastGroupCommandOutput As OutputPort
            Get
                Return OutputPorts("LastGroupCommand")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property GroupUpdateOutput As OutputPort
            Get
                Return OutputPorts("GroupUpdate")
            End Get
        End Property

        ''' <summary>
        ''' Marked NonSerialized, so it is never written out. In VB the initializer runs in both
        ''' constructors, so a restored block also starts with resource management enabled.
        ''' </summary>
        <NonSerialized()>
        Private m_ResourceManagementEnabled As Boolean = True

        ''' <summary>
        ''' Implemented privately, so it can be read or set only through an ISelfResourceManageable
        ''' reference.
        ''' </summary>
        Private Property ISelfResourceManageable_ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

#Region " Overrides "

        ''' <summary>
        ''' The body is empty, so detaching leaves in place the formats UpdateContent set on the
        ''' temperature outputs.
        ''' </summary>
        Public Sub DeattachFromResource(resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource

        End Sub

        ''' <summary>
        ''' Update unit formats depending on the resource type.
        ''' </summary>
        ''' <param name="resource"></param>
        Public Sub UpdateContent(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
            ' With no resource the call changes nothing and both temperature outputs keep whatever
            ' format they already had.
            If resource IsNot Nothing Then
                ' The project's measurement system decides the unit. US gives degrees Fahrenheit
                ' on both the sensor and remote space temperature outputs; any other value gives
                ' degrees Celsius.
                If resource.Project.MeasurementSystem = MeasurementSystem.US Then
                    SensorSpaceTempOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DegreesFahrenheit))
                    RemoteSpaceTempOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DegreesFahrenheit))
                Else
                    ' Each call assigns a new format object, so repeated updates replace the
                    ' previous unit instead of converting any value.
                    SensorSpaceTempOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DegreesCelsius))
                    RemoteSpaceTempOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DegreesCelsius))
                End If
            End If
        End Sub

        ''' <summary>
        ''' The base handling runs first, then the formats for ports added in version "2" are filled
        ''' in.
        ''' </summary>
        Protected Overrides Sub OnShapeVersionChanged(oldVersion As String)
            MyBase.OnShapeVersionChanged(oldVersion)
            ' Only an old version exactly equal to "1" triggers this branch. It gives the
            ' last-group and GroupUpdate outputs the same formats the parameterless constructor
            ' uses; any other old version leaves formats untouched.
            If oldVersion = "1" Then
                LastGroupUpdatedOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroup")
                LastGroupCommandOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.MultiSensorGroupCommand")
                GroupUpdateOutput.Format = New BooleanFormat
            End If
        End Sub

        ''' <summary>
        ''' Maps an output port to a number from 0 to 16. Value, fault, out-of-service, reliability
        ''' and update ports of one quantity share a number because they are matched by name prefix.
        ''' For example, SensorSpaceTempFault gives 0, SensorLuxLevelReliability gives 1 and
        ''' RemoteFanSpeedUpdate gives 6. The port must not be Nothing, since its Name is read
        ''' before any other test.
        ''' </summary>
        Public Function GetOutputNumberFromPort(port As IPort) As Integer
            ' Prefix tests use invariant-culture, case-insensitive comparison. None of the tested
            ' prefixes is a prefix of another, so their order does not change the result.
            If port.Name.StartsWith("SensorSpaceTemp", StringComparison.InvariantCultureIgnoreCase) Then
                Return 0
            Else
                If port.Name.StartsWith("SensorLuxLevel", StringComparison.InvariantCultureIgnoreCase) Then
                    Return 1
                Else
                    ' SensorMotion has no companion ports, so it is matched by object identity
                    ' against its accessor rather than by name.
                    If port Is SensorMotionOutput Then
                        Return 2
                    Else
                        If port.Name.StartsWith("RemoteSpaceTemp", StringComparison.InvariantCultureIgnoreCase) Then
                            Return 3
                        Else
                            If port.Name.StartsWith("RemoteSetpoint", StringComparison.InvariantCultureIgnoreCase) Then
                                Return 4
                            Else
                                If port.Name.StartsWith("RemoteOccupancy", StringComparison.InvariantCultureIgnoreCase) Then
                                    Return 5
                                Else
                                    If port.Name.StartsWith("RemoteFanSpeed", StringComparison.InvariantCultureIgnoreCase) Then
                                        Return 6
                                    Else
                                        ' Group1 to Group8 are compared by identity with the
                                        ' accessor results and map to 7 through 14 in order, for
                                        ' example Group3 gives 9.
                                        If port Is Group1Output Then
                                            Return 7
                                        Else
                                            If port Is Group2Output Then
                                                Return 8
                                            Else
                                                If port Is Group3Output Then
                                                    Return 9
                                                Else
                                                    If port Is Group4Output Then
                                                        Return 10
                                                    Else
                                                        If port Is Group5Output Then
                                                            Return 11
                                                        Else
                                                            If port Is Group6Output Then
                                                                Return 12
                                                            Else
                                                                If port Is Group7Output Then
                                                                    Return 13
                                                                Else
                                                                    If port Is Group8Output Then
                                                                        Return 14
                                                                    Else
                                                                        ' LastGroupCommand gives 15 and LastGroupUpdated
                                                                        ' gives 16, which is the reverse of the order in
                                                                        ' which CreatePorts adds them.
                                                                        If port Is LastGroupCommandOutput Then
                                                                            Return 15
                                                                        Else
                                                                            If port Is LastGroupUpdatedOutput Then
                                                                                Return 16
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Any port not matched above, such as GroupUpdate or Number, gets 0, the same number
            ' as the SensorSpaceTemp ports.
            Return 0
        End Function

#End Region
    End Class
End Namespace
