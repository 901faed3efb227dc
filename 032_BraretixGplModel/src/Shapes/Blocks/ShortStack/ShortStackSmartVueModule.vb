Imports System.ComponentModel
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Shapes.Blocks.ShortStack
	''' <summary>
	''' <c>ShortStackSmartVueModule</c> represents a SmartVue Module that is connected to a Smart Sensor.
	''' </summary>
	''' <remarks></remarks>
	<Serializable(), SinglePlatformRequirement("ShortStack"), SinglePlatformRequirement("ComSensor"), ContextualHelp(1008)> public _
	Class ShortStackSmartVueModule : Inherits CollapsibleBlock : Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent, IMeasurementConvertible

		''' <summary>
		''' Overrides <see cref="Block.ProgrammaticName"/> in order to return the name of the resource.
		''' </summary>
		''' <value>The name of the block</value>
		''' <remarks></remarks>
		Public Overrides ReadOnly Property ProgrammaticName() As String
			Get
				' Outside a document, or before a module resource is assigned, the generic display
				' name of the resource type is used instead of the assigned module's name.
				If Not Me.Document Is Nothing AndAlso Not Me.IndexProperty.Resource Is Nothing Then
					Return CType(Me.IndexProperty.Resource, ShortStackSmartVueModuleResource).GetDefaultNameToDisplay()
				End If

				Return ResourceManager.GetResourceDisplayName(GetType(ShortStackSmartVueModuleResource))
			End Get
		End Property

		''' <summary>
		''' Overrides <see cref="Block.InternalGetImage"/> in order to specify the proper image.
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Protected Overrides Function InternalGetImage() As System.Drawing.Image
			Return GetBlockImage("SmartSensorInput")
		End Function

		''' <summary>
		''' Overrides <see cref="Block.Category"/> in order to change the block's category.
		''' </summary>
		''' <value></value>
		''' <remarks></remarks>
		Public Overrides ReadOnly Property Category() As BlockCategory
			Get
				Return BlockCategory.SmartSensor
			End Get
		End Property

		''' <summary>
		''' Gets the index of the SmartVVue module.
		''' </summary>
		''' <value>The index of the SmartVue module.</value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
			Get
				' The key "Index" must match the name registered in CreateProperties, or this cast
				' gets Nothing and Index throws.
				Return CType(Properties("Index"), LimitedResourceProperty)
			End Get
		End Property

		''' <summary>
		''' Gets or sets the index of the SmartVue module.
		''' </summary>
		''' <value>The index of the SmartVue module.</value>
		''' <remarks></remarks>
		Public Property Index() As Integer Implements ILimitedResource.Index
			Get
				Return CInt(Me.IndexProperty.Value)
			End Get
			Set(ByVal Value As Integer)
				Me.IndexProperty.Value = Value
			End Set
		End Property
		
		''' <summary>
		''' Gets the type of the resource.
		''' </summary>
		''' <value>A <see cref="System.Type">Type</see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property ResourceType() As System.Type Implements ILimitedResource.ResourceType
			Get
				Return GetType(ShortStackSmartVueModuleResource)
			End Get
		End Property

		''' <summary>
		''' Tells the resource user if the resource synchronization is enabled. This is ised to know if the
		''' actions made to the resource should be processed or ignored.
		''' </summary>
		''' <remarks></remarks>
		<NonSerialized()> _
		Private m_ResourceManagementEnabled As Boolean = True


		''' <summary>
		''' Gets or sets a value indicating whether resource management is enabled.
		''' </summary>
		''' <value></value>
		''' <remarks></remarks>
		Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
			Get
				Return Me.m_ResourceManagementEnabled
			End Get
			Set(ByVal Value As Boolean)
				Me.m_ResourceManagementEnabled = Value
			End Set
		End Property

		''' <summary>
		''' Specifies if the block will use dynamic port creation. Since we have a fixed
		''' number of ports, we use static creation.
		''' </summary>
		''' <value></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property UseDynamicPortCreation() As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
			Get
				' All ports are created once in CreatePorts; resource changes only show, hide or
				' mark them program-only, and never add or remove them.
				Return False
			End Get
		End Property

		''' <summary>
		''' Gets the Elevation input port.
		''' </summary>
		''' <value>An <see cref="InputPort"></see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property ElevationInput() As InputPort
			Get
				Return CType(InputPorts("Elevation"), InputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the SpaceTemp output port.
		''' </summary>
		''' <value>An <see cref="OutputPort"></see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property SpaceTempOutput() As OutputPort
			Get
				Return CType(OutputPorts("SpaceTemp"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the Humidity output port.
		''' </summary>
		''' <value>An <see cref="OutputPort"></see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property HumidityOutput() As OutputPort
			Get
				Return CType(OutputPorts("Humidity"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the CO2 output port.
		''' </summary>
		''' <value>An <see cref="OutputPort"></see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property CO2Output() As OutputPort
			Get
				Return CType(OutputPorts("CO2"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the Occupancy output port.
		''' </summary>
		''' <value>An <see cref="OutputPort"></see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property OccupancyOutput() As OutputPort
			Get
				' The Occupancy accessors use port keys beginning with "Motion", not "Occupancy";
				' the key strings must match the names used in CreatePorts.
				Return CType(OutputPorts("Motion"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the SpaceTemp out of service output port.
		''' </summary>
		''' <value>An <see cref="OutputPort"></see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property SpaceTempOutOfServiceOutput() As OutputPort
			Get
				Return CType(OutputPorts("SpaceTempOutOfService"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the CO2 out of service output port.
		''' </summary>
		''' <value>An <see cref="OutputPort"></see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property CO2OutOfServiceOutput() As OutputPort
			Get
				Return CType(OutputPorts("CO2OutOfService"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the CO2 fault output port.
		''' </summary>
		''' <value>An <see cref="OutputPort"></see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property CO2FaultOutput() As OutputPort
			Get
				Return CType(OutputPorts("CO2Fault"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the CO2 reliability output port.
		''' </summary>
		''' <value>An <see cref="OutputPort"></see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property CO2ReliabilityOutput() As OutputPort
			Get
				Return CType(OutputPorts("CO2Reliability"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the SpaceTemp fault output port.
		''' </summary>
		''' <value>An <see cref="OutputPort"></see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property SpaceTempFaultOutput() As OutputPort
			Get
				Return CType(OutputPorts("SpaceTempFault"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the SpaceTemp reliability output port.
		''' </summary>
		''' <value>An <see cref="OutputPort"></see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property SpaceTempReliabilityOutput() As OutputPort
			Get
				Return CType(OutputPorts("SpaceTempReliability"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the Humidity out of service output port.
		''' </summary>
		''' <value>An <see cref="OutputPort"></see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property HumidityOutOfServiceOutput() As OutputPort
			Get
				Return CType(OutputPorts("HumidityOutOfService"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the Humidity fault output port.
		''' </summary>
		''' <value>An <see cref="OutputPort"></see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property HumidityFaultOutput() As OutputPort
			Get
				Return CType(OutputPorts("HumidityFault"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the Humidity reliability output port.
		''' </summary>
		''' <value>An <see cref="OutputPort"></see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property HumidityReliabilityOutput() As OutputPort
			Get
				Return CType(OutputPorts("HumidityReliability"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the Occupancy out of service output port.
		''' </summary>
		''' <value>An <see cref="OutputPort"></see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property OccupancyOutOfServiceOutput() As OutputPort
			Get
				Return CType(OutputPorts("MotionOutOfService"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the Occupancy fault output port.
		''' </summary>
		''' <value>An <see cref="OutputPort"></see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property OccupancyFaultOutput() As OutputPort
			Get
				Return CType(OutputPorts("MotionFault"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the Occupancy reliability output port.
		''' </summary>
		''' <value>An <see cref="OutputPort"></see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property OccupancyReliabilityOutput() As OutputPort
			Get
				Return CType(OutputPorts("MotionReliability"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Gets the Number output port.
		''' </summary>
		''' <value>An <see cref="OutputPort"></see></value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public ReadOnly Property NumberOutput() As OutputPort
			Get
				Return CType(OutputPorts("Number"), OutputPort)
			End Get
		End Property


		''' <summary>
		''' Gets the version of the block.
		''' </summary>
		''' <value>
		''' 	Version 1: Initial version
		''' 	Version 2: changed CO2
		''' </value>
		''' <remarks></remarks>
		<Browsable(False)> _
		Public Overrides ReadOnly Property Version() As String
			Get
				' Raising this value needs a matching branch in OnShapeVersionChanged; only a
				' shape at version "1" is migrated there.
				Return "2"
			End Get
		End Property

        ''' <summary>
        ''' Creates a new instance.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
			Me.Width = 120

			' Ports must exist before the formats below are set, because each accessor looks its
			' port up by name.
			Me.CreatePorts()

			Me.SpaceTempOutOfServiceOutput.Format = New BooleanFormat()
			Me.SpaceTempFaultOutput.Format = New BooleanFormat()
			Me.SpaceTempReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")

			' Humidity and CO2 units are fixed here, but SpaceTemp gets no format yet;
			' UpdateSpaceTempPorts picks it from the project's measurement system.
			Me.HumidityOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.PercentRelativeHumidity))
			Me.HumidityOutOfServiceOutput.Format = New BooleanFormat()
			Me.HumidityFaultOutput.Format = New BooleanFormat()
			Me.HumidityReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")

			Me.CO2Output.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.PartsPerMillion))
			Me.CO2OutOfServiceOutput.Format = New BooleanFormat()
			Me.CO2FaultOutput.Format = New BooleanFormat()
			Me.CO2ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")

			Me.OccupancyOutput.Format = New BooleanFormat()
			Me.OccupancyOutOfServiceOutput.Format = New BooleanFormat()
			Me.OccupancyFaultOutput.Format = New BooleanFormat()
			Me.OccupancyReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")
		End Sub

		''' <summary>
		''' Initializes the new instance by deserializing it.
		''' </summary>
		''' <param name="info"></param>
		''' <param name="context"></param>
        ''' <remarks></remarks>
		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)

			' Ports are rebuilt rather than read back, and the formats assigned in the
			' parameterless constructor are not reapplied on this path.
			Me.CreatePorts()
		End Sub

		''' <summary>
		''' Overrides <see cref="Shape.CreateProperties"/> in order to add the index property.
		''' </summary>
		''' <remarks></remarks>
		Protected Overrides Sub CreateProperties()
			' The name "Index" is the key IndexProperty reads; the property ties the block to one
			' ShortStackSmartVueModuleResource.
			Me.Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackSmartVueModuleResource)))
		End Sub

		''' <summary>
		''' Not serialized, so it is False after loading; only OnDevicePlatformChanged sets it, and
		''' the next non-null UpdateContent clears it.
		''' </summary>
		<NonSerialized()> _
		Private m_Deserializing As Boolean

		''' <summary>
		''' Adds the ports to the block.
		''' </summary>
		''' <remarks></remarks>
		Private Sub CreatePorts()
			' These names are the keys the port accessors look up; renaming one here without its
			' accessor breaks that accessor.
			OutputPorts.Add(New OutputPort(Me, "SpaceTemp", PortType.Numeric, False))
			OutputPorts.Add(New OutputPort(Me, "SpaceTempOutOfService", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "SpaceTempFault", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "SpaceTempReliability", PortType.Numeric))

			OutputPorts.Add(New OutputPort(Me, "Humidity", PortType.Numeric, False))
			OutputPorts.Add(New OutputPort(Me, "HumidityOutOfService", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "HumidityFault", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "HumidityReliability", PortType.Numeric))

			OutputPorts.Add(New OutputPort(Me, "CO2", PortType.Numeric, False))
			OutputPorts.Add(New OutputPort(Me, "CO2OutOfService", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "CO2Fault", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "CO2Reliability", PortType.Numeric))

			' Elevation is the only input port; its program-only state follows CO2 support in
			' UpdateCO2Ports.
			InputPorts.Add(New InputPort(Me, "Elevation", PortType.Numeric))

			OutputPorts.Add(New OutputPort(Me, "Motion", PortType.Numeric, False))
			OutputPorts.Add(New OutputPort(Me, "MotionOutOfService", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "MotionFault", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "MotionReliability", PortType.Numeric))

			OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
            ' Elevation starts in feet on both sides; the MeasurementSystem setter switches this
            ' conversion when the project system changes.
            Me.ElevationInput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.Feet, EngineeringUnits.Feet, True, False)
            ' Status ports start hidden, and the Update methods never change their visibility;
            ' they only mark them program-only.
            Me.SpaceTempOutOfServiceOutput.Visible = False
			Me.SpaceTempFaultOutput.Visible = False
			Me.SpaceTempReliabilityOutput.Visible = False
			Me.HumidityOutOfServiceOutput.Visible = False
			Me.HumidityFaultOutput.Visible = False
			Me.HumidityReliabilityOutput.Visible = False
			Me.ElevationInput.Visible = False
			Me.CO2OutOfServiceOutput.Visible = False
			Me.CO2FaultOutput.Visible = False
			Me.CO2ReliabilityOutput.Visible = False
			Me.OccupancyOutOfServiceOutput.Visible = False
			Me.OccupancyFaultOutput.Visible = False
			Me.OccupancyReliabilityOutput.Visible = False
            ' Number is hidden here and is not touched by UpdateContent.
            Me.NumberOutput.Visible = False
        End Sub

		''' <summary>
		''' Overrides <see cref="Shape.Clone"/> in order to return a valid filter shape.
		''' </summary>
		''' <returns>A clone of this object.</returns>
		''' <remarks></remarks>
		Public Overrides Function Clone() As Shape
			' Going through the parameterless constructor gives the copy its ports and default
			' formats before the shape properties are copied onto it.
			Dim shape As New ShortStackSmartVueModule()
			Me.CopyShapeProperties(shape)
			Return shape
		End Function

		''' <summary>
		''' Removes the block from the resource.
		''' </summary>
		''' <param name="resource"></param>
		''' <remarks></remarks>
		Public Sub DeattachFromResource(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource

		End Sub

		''' <summary>
		''' Replaces the block's ports based on the resource.
		''' </summary>
		''' <param name="resource">Resource containing the information used to configure the block.</param>
		''' <remarks></remarks>
		Public Sub UpdateContent(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
			' A null resource leaves every port as it was.
			If Not resource Is Nothing Then
				Dim state As BlockState = Nothing
				' Only during a platform change is a BlockState snapshot taken before the ports
				' are updated, and restored after them.
				If m_Deserializing Then state = New BlockState(Me)

				' Each cast throws if the resource is not a ShortStackSmartVueModuleResource.
				Me.UpdateSpaceTempPorts(CType(resource, ShortStackSmartVueModuleResource))
				Me.UpdateHumidityPorts(CType(resource, ShortStackSmartVueModuleResource))
				Me.UpdateCO2Ports(CType(resource, ShortStackSmartVueModuleResource))
				Me.UpdateMotionPorts(CType(resource, ShortStackSmartVueModuleResource))

				If m_Deserializing Then
					' Cleared so that only the first update after a platform change does the
					' snapshot and restore.
					m_Deserializing = False
					If Not state Is Nothing Then state.Restore(Me)
				End If
			End If
		End Sub

		''' <summary>
		''' Updates the SpaceTemp port states so that they are only visible if supported. 
		''' </summary>
		''' <param name="resource">The resource for the current for this block.</param>
		''' <remarks></remarks>
		Private Sub UpdateSpaceTempPorts(ByVal resource As ShortStackSmartVueModuleResource)
			' When the input is unsupported, the main output is hidden and marked program-only;
			' the status ports, already hidden, are only marked program-only.
			Dim isSupported As Boolean = resource.SupportsInputType(SmartVueInputType.SpaceTemp)

			' The temperature unit is re-chosen on every update, so changing the project system
			' switches Fahrenheit and Celsius here; resource.Project must not be Nothing.
			If resource.Project.MeasurementSystem = MeasurementSystem.US Then
				Me.SpaceTempOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DegreesFahrenheit))
			Else
				Me.SpaceTempOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DegreesCelsius))
			End If

			Me.SpaceTempOutput.SetProgramOnly(Not isSupported)
			Me.SpaceTempOutput.Visible = isSupported
			Me.SpaceTempOutOfServiceOutput.SetProgramOnly(Not isSupported)
			Me.SpaceTempFaultOutput.SetProgramOnly(Not isSupported)
			Me.SpaceTempReliabilityOutput.SetProgramOnly(Not isSupported)
		End Sub

		''' <summary>
		''' Updates the Humidity port states so that they are only visible if supported. 
		''' </summary>
		''' <param name="resource">The resource for the current for this block.</param>
		''' <remarks></remarks>
		Private Sub UpdateHumidityPorts(ByVal resource As ShortStackSmartVueModuleResource)
			Dim isSupported As Boolean = resource.SupportsInputType(SmartVueInputType.Humidity)

			Me.HumidityOutput.SetProgramOnly(Not isSupported)
			Me.HumidityOutput.Visible = isSupported
			Me.HumidityOutOfServiceOutput.SetProgramOnly(Not isSupported)
			Me.HumidityFaultOutput.SetProgramOnly(Not isSupported)
			Me.HumidityReliabilityOutput.SetProgramOnly(Not isSupported)
		End Sub

		''' <summary>
		''' Updates the CO2 port states so that they are only visible if supported. 
		''' </summary>
		''' <param name="resource">The resource for the current for this block.</param>
		''' <remarks></remarks>
		Private Sub UpdateCO2Ports(ByVal resource As ShortStackSmartVueModuleResource)
			Dim isSupported As Boolean = resource.SupportsInputType(SmartVueInputType.CO2)

			' Elevation is grouped with CO2: it becomes program-only whenever CO2 is unsupported.
			Me.ElevationInput.SetProgramOnly(Not isSupported)
			Me.CO2Output.SetProgramOnly(Not isSupported)
			Me.CO2Output.Visible = isSupported
			Me.CO2OutOfServiceOutput.SetProgramOnly(Not isSupported)
			Me.CO2FaultOutput.SetProgramOnly(Not isSupported)
			Me.CO2ReliabilityOutput.SetProgramOnly(Not isSupported)
		End Sub

		''' <summary>
		''' Updates the Motion port states so that they are only visible if supported. 
		''' </summary>
		''' <param name="resource">The resource for the current for this block.</param>
		''' <remarks></remarks>
		Private Sub UpdateMotionPorts(ByVal resource As ShortStackSmartVueModuleResource)
			Dim isSupported As Boolean = resource.SupportsInputType(SmartVueInputType.Motion)

			Me.OccupancyOutput.SetProgramOnly(Not isSupported)
			Me.OccupancyOutput.Visible = isSupported
			Me.OccupancyOutOfServiceOutput.SetProgramOnly(Not isSupported)
			Me.OccupancyFaultOutput.SetProgramOnly(Not isSupported)
			Me.OccupancyReliabilityOutput.SetProgramOnly(Not isSupported)
		End Sub

        ''' <summary>
        ''' Changes the format on some ports.
        ''' </summary>
        ''' <param name="oldVersion">The version before the update.</param>
        ''' <remarks></remarks>
        Protected Overrides Sub OnShapeVersionChanged(ByVal oldVersion As String)
			MyBase.OnShapeVersionChanged(oldVersion)

            ' Only a shape saved at version "1" gets the CO2 and Motion formats reassigned;
            ' Version returns "2".
            If oldVersion = "1" Then
				' Version 2: Changed CO2
                Me.CO2Output.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.PartsPerMillion))
                Me.CO2OutOfServiceOutput.Format = New BooleanFormat()
                Me.CO2FaultOutput.Format = New BooleanFormat()
                Me.CO2ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")

                Me.OccupancyOutput.Format = New BooleanFormat()
                Me.OccupancyOutOfServiceOutput.Format = New BooleanFormat()
                Me.OccupancyFaultOutput.Format = New BooleanFormat()
                Me.OccupancyReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")
            End If
        End Sub

		''' <summary>
		''' Gets or sets the Measurement system.
		''' </summary>
		''' <value></value>
		''' <remarks></remarks>
		Private Property MeasurementSystem() As MeasurementSystem Implements IMeasurementConvertible.MeasurementSystem
			Get
				' A block with no project reports Metric.
				If Me.Project Is Nothing Then
					Return Braretix.Network.Data.MeasurementSystem.Metric
				End If
				Return Me.Project.MeasurementSystem
			End Get
			Set(ByVal value As MeasurementSystem)
				' In case of the control, we need to manually force the change of port format.
				Me.ElevationInput.Configuration.UnitConversion.ChangeMeasurementSystem(value)
			End Set
		End Property

		''' <summary>
		''' Handles the device platform change by starting the deserialization.
		''' </summary>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Protected Overrides Sub OnDevicePlatformChanged(ByVal e As EventArgs)
			' The flag is set before the base handler runs, so any UpdateContent that follows it
			' keeps the block's state.
			m_Deserializing = True
			MyBase.OnDevicePlatformChanged(e)
		End Sub

	End Class


End Namespace
