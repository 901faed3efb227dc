' Defines a ShortStack multi-sensor block that is tied to one ShortStackMultiSensorResource slot.
' It has one Numeric input and a fixed set of Numeric outputs for local and remote sensor values
' and for eight command groups. Both constructors call CreatePorts, which adds every port and
' hides the status, update and extra group ports. Only the default constructor then assigns
' formats. UpdateContent later sets the unit of the two temperature outputs from the project's
' measurement system. OnShapeVersionChanged reapplies three group formats to shapes saved as
' version "1", and GetOutputNumberFromPort maps ports to output numbers 0 to 16.
#Region " Imports "

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Formats
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units

#End Region

Namespace Shapes.Blocks.ShortStack
   ''' <summary>
   ''' Multi-sensor block, limited to the ShortStack platform and the MultiSensor template. Each
   ''' instance holds one ShortStackMultiSensorResource slot, chosen through the Index property.
   ''' </summary>
   <Serializable, SinglePlatformRequirement("ShortStack"), SinglePlatformRequirement("Template:MultiSensor"), ContextualHelp(409)>
   Public Class ShortStackMultiSensor
      Inherits Block
      Implements ISelfResourceManageable
      Implements ILimitedResource
      Implements IResourceDrivenContent

#Region " Fields "

      ''' <summary>
      ''' This flag is runtime-only and never written into saved projects. The initializer sets it
      ''' to True on construction.
      ''' </summary>
      <NonSerialized>
      Private m_ResourceManagementEnabled As Boolean = True

#End Region ' Fields

#Region " Public Methods "

      Public Overrides ReadOnly Property ProgrammaticName As String
         Get
            ' The name comes from the resource manager, so it always matches the display name of
            ' the resource type this block uses.
            Return Configuration.ResourceManager.GetResourceDisplayName(GetType(ShortStackMultiSensorResource))
         End Get
      End Property
      Protected Overrides Function InternalGetImage() As Image
         Return Shape.GetBlockImage("MultiSensor")
      End Function

      Public Overrides ReadOnly Property Category As BlockCategory
         Get
            Return Gpl.Model.Shapes.Blocks.BlockCategory.SmartSensor
         End Get
      End Property

      ''' <summary>
      ''' Index has no field of its own. It reads and writes the Value of the "Index"
      ''' LimitedResourceProperty, so the slot number is kept in Properties with the other shape
      ''' properties.
      ''' </summary>
      Public Property Index As Integer Implements ILimitedResource.Index
         Get
            Return CType(IndexProperty.Value, Integer)
         End Get
         Set(value As Integer)
            IndexProperty.Value = value
         End Set
      End Property

      Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
         Get
            ' The key "Index" must match the property name added in CreateProperties, or this cast
            ' fails.
            Return CType(Properties("Index"), LimitedResourceProperty)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
         Get
            ' This type must stay the same as the one passed to LimitedResourceProperty in
            ' CreateProperties.
            Return GetType(ShortStackMultiSensorResource)
         End Get
      End Property

      ''' <summary>
      ''' This property is Private, so other code can reach the flag only through the
      ''' ISelfResourceManageable interface.
      ''' </summary>
      Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
         Get
            Return m_ResourceManagementEnabled
         End Get
         Set(value As Boolean)
            m_ResourceManagementEnabled = value
         End Set
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
         Get
            ' The port set is fixed and fully built in CreatePorts.
            Return False
         End Get
      End Property

      ''' <summary>
      ''' Every port accessor looks up by name. Each name must match one added in CreatePorts, or
      ''' the accessor throws or returns Nothing.
      ''' </summary>
      <ComponentModel.Browsable(False)>
      Public ReadOnly Property SensorSpaceTempOutput As OutputPort
         Get
            Return CType(OutputPorts("SensorSpaceTemp"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property SensorSpaceTempOutOfServiceOutput As OutputPort
         Get
            Return CType(OutputPorts("SensorSpaceTempOutOfService"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property SensorSpaceTempFaultOutput As OutputPort
         Get
            Return CType(OutputPorts("SensorSpaceTempFault"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property SensorSpaceTempReliabilityOutput As OutputPort
         Get
            Return CType(OutputPorts("SensorSpaceTempReliability"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property SensorMotionOutput As OutputPort
         Get
            Return CType(OutputPorts("SensorMotion"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property SensorLuxLevelOutput As OutputPort
         Get
            Return CType(OutputPorts("SensorLuxLevel"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property SensorLuxLevelOutOfServiceOutput As OutputPort
         Get
            Return CType(OutputPorts("SensorLuxLevelOutOfService"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property SensorLuxLevelFaultOutput As OutputPort
         Get
            Return CType(OutputPorts("SensorLuxLevelFault"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property SensorLuxLevelReliabilityOutput As OutputPort
         Get
            Return CType(OutputPorts("SensorLuxLevelReliability"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property RemoteSpaceTempOutput As OutputPort
         Get
            Return CType(OutputPorts("RemoteSpaceTemp"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property RemoteSpaceTempOutOfServiceOutput As OutputPort
         Get
            Return CType(OutputPorts("RemoteSpaceTempOutOfService"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property RemoteSpaceTempFaultOutput As OutputPort
         Get
            Return CType(OutputPorts("RemoteSpaceTempFault"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property RemoteSpaceTempReliabilityOutput As OutputPort
         Get
            Return CType(OutputPorts("RemoteSpaceTempReliability"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property RemoteFanSpeedOutput As OutputPort
         Get
            Return CType(OutputPorts("RemoteFanSpeed"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property RemoteFanSpeedUpdateOutput As OutputPort
         Get
            Return CType(OutputPorts("RemoteFanSpeedUpdate"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property RemoteSetpointOutput As OutputPort
         Get
            Return CType(OutputPorts("RemoteSetpoint"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property RemoteSetpointUpdateOutput As OutputPort
         Get
            Return CType(OutputPorts("RemoteSetpointUpdate"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property RemoteOccupancyOutput As OutputPort
         Get
            Return CType(OutputPorts("RemoteOccupancy"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property RemoteOccupancyUpdateOutput As OutputPort
         Get
            Return CType(OutputPorts("RemoteOccupancyUpdate"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property NumberOutput As OutputPort
         Get
            Return CType(OutputPorts("Number"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property Group1Output As OutputPort
         Get
            Return CType(OutputPorts("Group1"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property Group2Output As OutputPort
         Get
            Return CType(OutputPorts("Group2"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property Group3Output As OutputPort
         Get
            Return CType(OutputPorts("Group3"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property Group4Output As OutputPort
         Get
            Return CType(OutputPorts("Group4"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property Group5Output As OutputPort
         Get
            Return CType(OutputPorts("Group5"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property Group6Output As OutputPort
         Get
            Return CType(OutputPorts("Group6"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property Group7Output As OutputPort
         Get
            Return CType(OutputPorts("Group7"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property Group8Output As OutputPort
         Get
            Return CType(OutputPorts("Group8"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property LastGroupUpdatedOutput As OutputPort
         Get
            Return CType(OutputPorts("LastGroupUpdated"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property LastGroupCommandOutput As OutputPort
         Get
            Return CType(OutputPorts("LastGroupCommand"), OutputPort)
         End Get
      End Property

      <ComponentModel.Browsable(False)>
      Public ReadOnly Property GroupUpdateOutput As OutputPort
         Get
            Return CType(OutputPorts("GroupUpdate"), OutputPort)
         End Get
      End Property

		''' <summary>
		''' SensorZone is the only input port. It is found in InputPorts, not OutputPorts, and the
		''' constructor gives it no format.
		''' </summary>
		<ComponentModel.Browsable(False)>
		Public ReadOnly Property SensorZoneInput As InputPort
			Get
				Return CType(InputPorts("SensorZone"), InputPort)
			End Get
		End Property

		<ComponentModel.Browsable(False)>
		Public Overrides ReadOnly Property Version As String
			Get
				' OnShapeVersionChanged migrates shapes saved as version "1". Raise this value and
				' add a branch there whenever saved shapes need adjusting.
				Return "2"
			End Get
		End Property

		Public Sub New()
			MyBase.New()

			' Ports must exist before anything below, because every port accessor looks them up by
			' name.
			CreatePorts()
			' Width is set only in this constructor. The deserialization constructor does not
			' touch it.
			Me.Width = 180

			' Formats are assigned only in this constructor. The deserialization constructor
			' rebuilds the ports without setting any formats.
			Me.SensorMotionOutput.Format = New BooleanFormat()

			' All three Reliability outputs get their format from the same enumeration key,
			' "ShortStack.Standard.Reliability".
			Me.SensorSpaceTempReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")
			Me.SensorSpaceTempOutOfServiceOutput.Format = New BooleanFormat()
			Me.SensorSpaceTempFaultOutput.Format = New BooleanFormat()

			' Space temperature outputs get no unit here. UpdateContent sets Fahrenheit or Celsius
			' once the project's measurement system is known.
			Me.SensorLuxLevelOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Luxes))
			Me.SensorLuxLevelReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")
			Me.SensorLuxLevelOutOfServiceOutput.Format = New BooleanFormat()
			Me.SensorLuxLevelFaultOutput.Format = New BooleanFormat()

			Me.RemoteSpaceTempReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")
			Me.RemoteSpaceTempOutOfServiceOutput.Format = New BooleanFormat()
			Me.RemoteSpaceTempFaultOutput.Format = New BooleanFormat()
			' RemoteSetpoint itself gets no format in this constructor. Only its Update flag is
			' given a BooleanFormat.
			Me.RemoteSetpointUpdateOutput.Format = New BooleanFormat()

			' RemoteFanSpeed is the one remote value that uses an enumeration format. Its Update
			' flag is Boolean, like the other Update flags.
			Me.RemoteFanSpeedOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.MultiSensorRemoteFanSpeed")
			Me.RemoteFanSpeedUpdateOutput.Format = New BooleanFormat()
			Me.RemoteOccupancyOutput.Format = New BooleanFormat()
			Me.RemoteOccupancyUpdateOutput.Format = New BooleanFormat()

			' All eight groups use the same key. A ninth group would need a line here, a port in
			' CreatePorts, an accessor and a branch in GetOutputNumberFromPort.
			Me.Group1Output.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.MultiSensorGroupCommand")
			Me.Group2Output.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.MultiSensorGroupCommand")
			Me.Group3Output.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.MultiSensorGroupCommand")
			Me.Group4Output.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.MultiSensorGroupCommand")
			Me.Group5Output.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.MultiSensorGroupCommand")
			Me.Group6Output.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.MultiSensorGroupCommand")
			Me.Group7Output.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.MultiSensorGroupCommand")
			Me.Group8Output.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.MultiSensorGroupCommand")
			' LastGroupUpdated uses the group enumeration, while the group outputs and
			' LastGroupCommand use the group command enumeration.
			Me.LastGroupUpdatedOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.MultiSensorGroup")
			Me.LastGroupCommandOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.MultiSensorGroupCommand")
			' OnShapeVersionChanged assigns these last three formats again for shapes saved as
			' version "1". A change here needs the same change there, or migrated shapes will
			' differ from new ones.
			Me.GroupUpdateOutput.Format = New BooleanFormat()

		End Sub

      Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
         MyBase.New(info, context)

			' Ports are rebuilt on load, as in the default constructor, but without the width or
			' the formats.
			CreatePorts()

		End Sub

      ''' <summary>
      ''' Adds the single LimitedResourceProperty under the key "Index". IndexProperty casts it back
      ''' by that key, and Index reads and writes its Value, so both depend on this key and this
      ''' type.
      ''' </summary>
      Protected Overrides Sub CreateProperties()
         Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackMultiSensorResource)))
      End Sub

      Private Sub CreatePorts()
         InputPorts.Add(New InputPort(Me, "SensorZone", PortType.Numeric, True))

         ' All outputs are Numeric ports, including the Boolean-like status ports. Only the
         ' formats assigned in the constructor differ.
         OutputPorts.Add(New OutputPort(Me, "SensorSpaceTemp", PortType.Numeric))
         OutputPorts.Add(New OutputPort(Me, "SensorSpaceTempOutOfService", PortType.Numeric))
         OutputPorts.Add(New OutputPort(Me, "SensorSpaceTempFault", PortType.Numeric))
         OutputPorts.Add(New OutputPort(Me, "SensorSpaceTempReliability", PortType.Numeric))

         OutputPorts.Add(New OutputPort(Me, "SensorLuxLevel", PortType.Numeric))
         OutputPorts.Add(New OutputPort(Me, "SensorLuxLevelOutOfService", PortType.Numeric))
         OutputPorts.Add(New OutputPort(Me, "SensorLuxLevelFault", PortType.Numeric))
         OutputPorts.Add(New OutputPort(Me, "SensorLuxLevelReliability", PortType.Numeric))

         ' The position of an Add call does not set the output number. SensorMotion is added after
         ' the lux ports but gets number 2 in GetOutputNumberFromPort, which matches by name or by
         ' reference.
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

			' These three group-summary ports come after Group8 and start hidden, like the groups
			' above 2.
			OutputPorts.Add(New OutputPort(Me, "LastGroupUpdated", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "LastGroupCommand", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "GroupUpdate", PortType.Numeric))

			' Number is created but always hidden.
			OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))

			' The Number Output port is now always hidden
			Me.NumberOutput.Visible = False

			' Hide Output Status ports
         Me.SensorSpaceTempOutOfServiceOutput.Visible = False
         Me.SensorSpaceTempFaultOutput.Visible = False
         Me.SensorSpaceTempReliabilityOutput.Visible = False

         Me.SensorLuxLevelOutOfServiceOutput.Visible = False
         Me.SensorLuxLevelFaultOutput.Visible = False
         Me.SensorLuxLevelReliabilityOutput.Visible = False

         Me.RemoteSpaceTempOutOfServiceOutput.Visible = False
         Me.RemoteSpaceTempFaultOutput.Visible = False
         Me.RemoteSpaceTempReliabilityOutput.Visible = False

			' The Update flags for fan speed, setpoint and occupancy start hidden, while their
			' value ports stay visible.
			Me.RemoteFanSpeedUpdateOutput.Visible = False
			Me.RemoteSetpointUpdateOutput.Visible = False
			Me.RemoteOccupancyUpdateOutput.Visible = False

			' Only groups 1 and 2 are shown by default.
			Me.Group3Output.Visible = False
			Me.Group4Output.Visible = False
			Me.Group5Output.Visible = False
			Me.Group6Output.Visible = False
			Me.Group7Output.Visible = False
			Me.Group8Output.Visible = False
			' With these hidden, the visible outputs by default are nine: SensorSpaceTemp,
			' SensorLuxLevel, SensorMotion, RemoteSpaceTemp, RemoteSetpoint, RemoteOccupancy,
			' RemoteFanSpeed, Group1 and Group2.
			Me.LastGroupUpdatedOutput.Visible = False
			Me.LastGroupCommandOutput.Visible = False
			Me.GroupUpdateOutput.Visible = False

		End Sub

      Public Overrides Function Clone() As Shape
         ' Clone builds a fresh block with its own ports and then copies the shape properties onto
         ' it.
         Dim clonedShape As New ShortStackMultiSensor()
         ' The clone runs the default constructor, so it starts with width 180 and that
         ' constructor's formats before CopyShapeProperties copies the shape properties onto it.
         CopyShapeProperties(clonedShape)

         Return clonedShape
      End Function

      ' Do nothing on deattachment
      Public Sub DeattachFromResource(resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
      End Sub

      ' Only modify our outputs on content updated
      Public Sub UpdateContent(resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
         ' With no resource, the current temperature formats are kept.
         If resource Is Nothing Then
            Exit Sub
         End If

         ' Any measurement system other than US gets Celsius.
         If resource.Project.MeasurementSystem = MeasurementSystem.US Then
            ' Units
            Me.SensorSpaceTempOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DegreesFahrenheit))
            ' Both temperature outputs always switch together, so the sensor and remote readings
            ' show the same unit. Each call builds new format objects.
            Me.RemoteSpaceTempOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DegreesFahrenheit))

         Else
            ' Units
            Me.SensorSpaceTempOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DegreesCelsius))
            ' Each call replaces both formats, so the unit follows whatever measurement system the
            ' project has at this UpdateContent. The previous unit is not remembered. The call
            ' reads resource.Project, so a resource passed in must have a Project.
            Me.RemoteSpaceTempOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DegreesCelsius))
         End If
      End Sub

#End Region ' Public Methods

#Region " Overriden Methods "

		''' <summary>
		''' Runs the base handling first, then acts only when oldVersion is exactly "1". In that
		''' case it gives the three group-summary outputs the formats that the default constructor
		''' gives new blocks. Any other old version changes nothing in this method.
		''' </summary>
		Protected Overrides Sub OnShapeVersionChanged(oldVersion As String)
			MyBase.OnShapeVersionChanged(oldVersion)

			' Edit shape properties with auto-added groups to align with the new group logic
			If (oldVersion = "1") Then
				Me.LastGroupUpdatedOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.MultiSensorGroup")
				Me.LastGroupCommandOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.MultiSensorGroupCommand")
				Me.GroupUpdateOutput.Format = New BooleanFormat()
			End If

		End Sub

#End Region ' Overriden Methods

#Region " Implementation "

		''' <summary>
		''' Returns the output number for a given output port because the MultiSensor can output on several output numbers
		''' </summary>
		Public Function GetOutputNumberFromPort(port As IPort) As Integer
			' Ports that match no branch below return 0, the same number as SensorSpaceTemp. The
			' port must not be Nothing, because port.Name is read first.
			Dim outputNumber As Integer

			' A prefix match gives a value port and its status ports the same number. For example,
			' SensorLuxLevel, SensorLuxLevelFault and SensorLuxLevelReliability all give 1, and
			' RemoteSetpointUpdate gives 4.
			If (port.Name.StartsWith("SensorSpaceTemp", StringComparison.InvariantCultureIgnoreCase)) Then
				' Case is ignored, so a name such as "sensorspacetempfault" still gives 0.
				outputNumber = 0
			ElseIf (port.Name.StartsWith("SensorLuxLevel", StringComparison.InvariantCultureIgnoreCase)) Then
				outputNumber = 1
			ElseIf (port Is Me.SensorMotionOutput) Then
				outputNumber = 2
			ElseIf (port.Name.StartsWith("RemoteSpaceTemp", StringComparison.InvariantCultureIgnoreCase)) Then
				outputNumber = 3
			ElseIf (port.Name.StartsWith("RemoteSetpoint", StringComparison.InvariantCultureIgnoreCase)) Then
				outputNumber = 4
			ElseIf (port.Name.StartsWith("RemoteOccupancy", StringComparison.InvariantCultureIgnoreCase)) Then
				outputNumber = 5
			ElseIf (port.Name.StartsWith("RemoteFanSpeed", StringComparison.InvariantCultureIgnoreCase)) Then
				outputNumber = 6
			ElseIf (port Is Me.Group1Output) Then
				outputNumber = 7
			ElseIf (port Is Me.Group2Output) Then
				outputNumber = 8
			ElseIf (port Is Me.Group3Output) Then
				outputNumber = 9
			ElseIf (port Is Me.Group4Output) Then
				outputNumber = 10
			ElseIf (port Is Me.Group5Output) Then
				outputNumber = 11
			ElseIf (port Is Me.Group6Output) Then
				outputNumber = 12
			ElseIf (port Is Me.Group7Output) Then
				outputNumber = 13
			ElseIf (port Is Me.Group8Output) Then
				outputNumber = 14
			ElseIf (port Is Me.LastGroupCommandOutput) Then
				outputNumber = 15
			ElseIf (port Is Me.LastGroupUpdatedOutput) Then
				outputNumber = 16
			End If

			Return outputNumber
		End Function

#End Region ' Implementation

	End Class

End Namespace
