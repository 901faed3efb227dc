' Builds the Neuron Chip flavour of the GPL user interface by binding drawing blocks to the device
' resources that back them. Initialize runs the base setup and then adds four link-to-menu tools
' and six resource viewers. The overridden Create* methods register three things: property-grid
' entries with getter and setter delegates, context actions that open configuration or value
' dialogs, and handlers for newly added shapes. Most callbacks follow one path. They start from
' the block's IndexProperty.Resource (or from the device options resource at index 0), read or
' write a value or format there, and then push the change to the device and notify the project or
' the resource.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Gpl.UI.Documents.Managers
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Win.Lon
Imports Braretix.Shared.Locale
Imports Braretix.Shared.Properties
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.UI.Documents
Imports System.Drawing
Imports Braretix.Network.Win
Imports System.Collections.Generic
Imports Braretix.Shared.Runtime
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Reflection
Imports System.IO
Imports Braretix.Gpl.Model.CustomEnumerations.Lon
Imports Braretix.Gpl.UI.My.Resources

Namespace UIPlatforms.NeuronChip

	''' <summary>
	''' Represents the Neuron Chip user interface platform.
	''' </summary>
	''' <remarks></remarks>
	<SupportsDevicePlatformType(GetType(NeuronChipPlatform))> _
	Public Class NeuronChipUIPlatform
		Inherits UIPlatform

#Region " Public Properties "

		''' <summary>
		''' Always False for this platform, so it never claims that device information can be shown
		''' offline.
		''' </summary>
		Public Overrides ReadOnly Property SupportsOfflineDeviceInformation() As Boolean
			Get
				Return False
			End Get
		End Property

#End Region

#Region " Constructors "

		''' <summary>
		''' Everything below reaches the project manager, device platform and main form through the
		''' Application passed here to the base class.
		''' </summary>
		Public Sub New(ByVal application As GplApplication)
			MyBase.New(application)

		End Sub

#End Region

#Region " Protected Methods "

		''' <summary>
		''' Nothing to release here, because every dialog this class opens is either disposed by a
		''' Using block or disposed explicitly after ShowDialog.
		''' </summary>
		Protected Overrides Sub InternalDispose()

		End Sub

		''' <summary>
		''' The base initialization runs before the platform-specific tools and viewers are added on
		''' top of it.
		''' </summary>
		Public Overrides Sub Initialize()
			MyBase.Initialize()

			CreateCustomTools()

			RegisterResourceViewers()
		End Sub


		''' <summary>
		''' Registers four link-to-menu tools, two for constants and two for variables. Each tool
		''' gets a key, a caption, a Boolean flag, an integer, the block image looked up by name
		''' through Shape.GetBlockImage, and one of the link callbacks further down. Clicking a tool
		''' links the selected port to a new block of the matching type.
		''' </summary>
		Private Sub CreateCustomTools()

			RegisterLinkToMenuTool("ConstantEnum", "Constant Enum", False, 3, LinkToMenuDisplayMode.AlwaysDisplay, Shape.GetBlockImage("GlobalConstantEnum"), AddressOf OnConstantEnum)
			RegisterLinkToMenuTool("ConstantNumeric", "Constant Numeric", False, 4, LinkToMenuDisplayMode.AlwaysDisplay, Shape.GetBlockImage("InternalConstantNumeric"), AddressOf OnConstantNumeric)

			RegisterLinkToMenuTool("VariableEnum", "Variable Enum", True, 7, LinkToMenuDisplayMode.AlwaysDisplay, Shape.GetBlockImage("VariableEnum"), AddressOf OnVariableEnum)
			RegisterLinkToMenuTool("VariableNumeric", "Variable Numeric", False, 8, LinkToMenuDisplayMode.AlwaysDisplay, Shape.GetBlockImage("VariableNumeric"), AddressOf OnVariableNumeric)

		End Sub

        ''' <summary>
        ''' Adds the six Neuron Chip resource viewers (hardware I/O, wireless input, smart sensor
        ''' inputs, network variables, constants, variables) to the application's resources viewer,
        ''' in this order.
        ''' </summary>
        Private Sub RegisterResourceViewers()
            Application.ResourcesViewer.RegisterResourceViewer(New ResourceViewers.NeuronChip.HardwareIOsViewer)
            Application.ResourcesViewer.RegisterResourceViewer(New ResourceViewers.NeuronChip.WirelessInputViewer)
            Application.ResourcesViewer.RegisterResourceViewer(New ResourceViewers.NeuronChip.SmartSensorInputsViewer)
            Application.ResourcesViewer.RegisterResourceViewer(New ResourceViewers.NeuronChip.NetworkVariablesViewer)
            Application.ResourcesViewer.RegisterResourceViewer(New ResourceViewers.NeuronChip.ConstantsViewer)
            Application.ResourcesViewer.RegisterResourceViewer(New ResourceViewers.NeuronChip.VariablesViewer)

        End Sub

		''' <summary>
		''' Runs the base registration first and then adds the platform's own property-grid entries.
		''' Each ShapePropertyInfo takes a name, a value type, a getter, a setter, a description, a
		''' category and an optional callback evaluated per object. Passing Nothing as the setter,
		''' as the Unit entries do, leaves only a getter.
		''' </summary>
		Protected Overrides Sub CreateObjectProperties()
			MyBase.CreateObjectProperties()

			' The Value of a global constant is read from and written to the ConstantValue field
			' of its NeuronChipConstantResource.
			Dim prop As ObjectPropertyInfo = New ShapePropertyInfo("Value", GetType(String), AddressOf OnGetGlobalConstantValueProperty, AddressOf OnSetGlobalConstantValueProperty, "The value of the constant.", "Design", Nothing)
			RegisterObjectProperty(GetType(GlobalConstant), prop)

			' The time base is stored on the NeuronChipTimerResource found by the timer block's
			' index, not on the block itself.
			prop = New ShapePropertyInfo("TimeBase", GetType(TimerIntervalType), AddressOf OnGetTimerIntervalTypeValue, AddressOf OnSetTimerIntervalTypeValue, "The time base of the timer.", "Design", Nothing)
			prop.DefaultValue = TimerIntervalType.Second
			RegisterObjectProperty(GetType(Blocks.Timer), prop)

			' The format converter is built from the current device platform, so the list of
			' format names it offers depends on that platform.
			prop = New ShapePropertyInfo("Format", GetType(String), AddressOf OnGetNvFormatValue, AddressOf OnSetNvFormatValue, "The format apply to the variable.", "Design", Nothing)
			prop.Converter = New NetworkVariableFormatTypeConverter(Application.DevicePlatform)
			RegisterObjectProperty(GetType(Blocks.NetworkVariable), prop)

			' Unit has no setter. It is derived from the current format's ConversionInfo and
			' changes only when Format changes.
			prop = New ShapePropertyInfo("Unit", GetType(String), AddressOf OnGetNvUnitValue, Nothing, "The unit of the variable according to the format.", "Design", Nothing)
			RegisterObjectProperty(GetType(Blocks.NetworkVariable), prop)


			' The pressure format converter is tied to NeuronChipVavPressureModuleResource.
			' MergablePropertyAttribute(False) keeps the entry out of the grid when several
			' objects are selected at once. HidePressureFormatAndUnit is the per-object callback.
			prop = New ShapePropertyInfo("PressureFormat", GetType(String), AddressOf OnGetPressureFormatValue, AddressOf OnSetPressureFormatValue, "The format apply on the diffential pressure.", "Design", AddressOf HidePressureFormatAndUnit)
			prop.Converter = New VavFormatTypeConverter(Application.DevicePlatform, GetType(NeuronChipVavPressureModuleResource))
			prop.Attributes.Add(New MergablePropertyAttribute(False))
			' The converter's exclusion list and extra-type list are set after the converter is
			' constructed, replacing whatever lists it held before.
			SetPressureTypesNotSupported(DirectCast(prop.Converter, VavFormatTypeConverter))
			SetPressureExtraTypeSupported(DirectCast(prop.Converter, VavFormatTypeConverter))
			RegisterObjectProperty(GetType(FlowSensor), prop)

			prop = New ShapePropertyInfo("PressureUnit", GetType(String), AddressOf OnGetPressureUnitValue, Nothing, "The unit of the the diffential pressure according to the format.", "Design", AddressOf HidePressureFormatAndUnit)
			prop.Attributes.Add(New MergablePropertyAttribute(False))
			RegisterObjectProperty(GetType(FlowSensor), prop)

			' The flow entries mirror the pressure ones but use NeuronChipVavFlowSensorResource,
			' the flow-specific type lists and HideFlowFormatAndUnit.
			prop = New ShapePropertyInfo("FlowFormat", GetType(String), AddressOf OnGetFlowFormatValue, AddressOf OnSetFlowFormatValue, "The format apply on the flow.", "Design", AddressOf HideFlowFormatAndUnit)
			prop.Converter = New VavFormatTypeConverter(Application.DevicePlatform, GetType(NeuronChipVavFlowSensorResource))
			prop.Attributes.Add(New MergablePropertyAttribute(False))
			SetFlowTypesNotSupported(DirectCast(prop.Converter, VavFormatTypeConverter))
			SetFlowExtraTypeSupported(DirectCast(prop.Converter, VavFormatTypeConverter))
			RegisterObjectProperty(GetType(FlowSensor), prop)

			prop = New ShapePropertyInfo("FlowUnit", GetType(String), AddressOf OnGetFlowUnitValue, Nothing, "The unit of the the flow according to the format.", "Design", AddressOf HideFlowFormatAndUnit)
			prop.Attributes.Add(New MergablePropertyAttribute(False))
			RegisterObjectProperty(GetType(FlowSensor), prop)

			' Changing the module index changes which resource the block points at.
			' RefreshProperties.All makes the property grid re-query every property afterwards, so
			' the dependent values are redisplayed.
			prop = New ShapePropertyInfo("Module", GetType(Integer), AddressOf OnGetWirelessModule, AddressOf OnSetWirelessModule, "The wireless module to use.", "Design", Nothing)
            prop.Editor = New WirelessModuleEditor(Application)
			prop.Attributes.Add(New RefreshPropertiesAttribute(RefreshProperties.All))
			prop.Converter = New WirelessModuleTypeConverter
			RegisterObjectProperty(GetType(WirelessModule), prop)

			' Same pattern as Module: custom editor, type converter and a full property refresh
			' after the floating output index changes.
			prop = New ShapePropertyInfo("FloatingPair", GetType(Integer), AddressOf OnGetFloatingOutput, AddressOf OnSetFloatingOutput, "The floating module to use.", "Design", Nothing)
			prop.Editor = New FloatingOutputEditor(Application)
			prop.Attributes.Add(New RefreshPropertiesAttribute(RefreshProperties.All))
			prop.Converter = New FloatingOutputTypeConverter
			RegisterObjectProperty(GetType(FloatingOutput), prop)

			' Location lives on the device options resource, not on the project object it is
			' registered for. The setter rejects text longer than 31 characters.
			prop = New ShapePropertyInfo("Location", GetType(String), AddressOf OnGetDeviceLocation, AddressOf OnSetDeviceLocation, "The location of the device (SCPTLocation).", "Device", Nothing)
			RegisterObjectProperty(GetType(Project), prop)

			' The two heartbeat times default to 30 and 600. Both are read and written through the
			' device options resource at index 0.
			prop = New ShapePropertyInfo("MinSendTime", GetType(Double), AddressOf OnGetGlobalMinSendTime, AddressOf OnSetGlobalMinSendTime, "The min send time of intermal points network variables (SCPTMinSendTime).", "Global Heartbeat", Nothing)
			prop.DefaultValue = 30
			RegisterObjectProperty(GetType(Project), prop)

			prop = New ShapePropertyInfo("MaxSendTime", GetType(Double), AddressOf OnGetGlobalMaxSendTime, AddressOf OnSetGlobalMaxSendTime, "The max send time of intermal points network variables (SCPTMaxSendTime).", "Global Heartbeat", Nothing)
			prop.DefaultValue = 600
			RegisterObjectProperty(GetType(Project), prop)


		End Sub

		''' <summary>
		''' Registers the context actions for this platform. Each ShapeActionInfo takes a caption,
		''' an image, a handler, a string, an integer and, optionally, a Boolean callback consulted
		''' for each object. The base actions are registered last, after all of these.
		''' </summary>
		Protected Overrides Sub CreateObjectActions()
			Dim action As ObjectActionInfo = New ShapeActionInfo("Select Enumeration...", Nothing, AddressOf OnPickEnumeration, String.Empty, 5)
			RegisterObjectAction(GetType(IEnumeratedConstant), action)

			action = New ShapeActionInfo("Configure...", Nothing, AddressOf OnConfigureInput, String.Empty, 500)
			RegisterObjectAction(GetType(HardwareInput), action)

			action = New ShapeActionInfo("Configure...", Nothing, AddressOf OnConfigureOutput, String.Empty, 500)
			RegisterObjectAction(GetType(HardwareOutput), action)

			action = New ShapeActionInfo("Configure...", Nothing, AddressOf OnConfigurePid, String.Empty, 100)
			RegisterObjectAction(GetType(DualPid), action)

			' The action object is always created, but it is registered only when the connected
			' device's Lon service reports NetworkVariableChangeType support. The test runs once
			' at registration, and Application.DevicePlatform.Device must already be set at that
			' point or the cast fails.
			action = New ShapeActionInfo("Change Type...", Nothing, AddressOf OnNetworkVariableChangeType, String.Empty, 5)

			If (DirectCast(Application.DevicePlatform.Device, INetworkObject).GetService(Of ILonService)().IsFeatureSupported(ServerFeature.NetworkVariableChangeType) = True) Then
				RegisterObjectAction(GetType(Blocks.NetworkVariable), action)
			End If

			' Synchronize Bindings is attached to every network variable input.
			' IsRegisterSynchronizeBindings decides per object whether it applies.
			Dim queryCallback As ObjectActionQueryCallback = New ObjectActionQueryCallback(AddressOf IsRegisterSynchronizeBindings)
			action = New ShapeActionInfo("Synchronize Bindings", Nothing, AddressOf OnNetworkVariableInputSynchronizeBindings, String.Empty, 3, queryCallback)
			RegisterObjectAction(GetType(NetworkVariableInput), action)

			action = New ShapeActionInfo("Configure...", Nothing, AddressOf OnConfigureSmartSensorModule, String.Empty, 10)
			RegisterObjectAction(GetType(SmartSensorModule), action)

			' The wireless module and floating output actions each have a query callback, so they
			' apply only to blocks that already have a backing resource.
			action = New ShapeActionInfo("Configure...", Nothing, AddressOf OnConfigureWirelessModule, String.Empty, 10, AddressOf OnQueryConfigureWirelessModule)
			RegisterObjectAction(GetType(WirelessModule), action)

			action = New ShapeActionInfo("Configure...", Nothing, AddressOf OnConfigureFloatingOutput, String.Empty, 10, AddressOf OnQueryConfigureFloatingOutput)
			RegisterObjectAction(GetType(FloatingOutput), action)

			action = New ShapeActionInfo("Configure...", Nothing, AddressOf OnConfigureNetworkVariableInput, String.Empty, 100)
			RegisterObjectAction(GetType(NetworkVariableInput), action)

			action = New ShapeActionInfo("Configure...", Nothing, AddressOf OnConfigureNetworkVariableOutput, String.Empty, 100)
			RegisterObjectAction(GetType(NetworkVariableOutput), action)

			' One action instance serves four block types. OnSetMode branches on the runtime type
			' to find the right resource.
			action = New ShapeActionInfo("Edit Mode and Value...", Nothing, AddressOf OnSetMode, String.Empty, 50)
			RegisterObjectAction(GetType(Variable), action)
			RegisterObjectAction(GetType(HardwareInput), action)
			RegisterObjectAction(GetType(HardwareOutput), action)

			action = New ShapeActionInfo("Edit Value...", Nothing, AddressOf OnSetNviValueAction, String.Empty, 50)
			RegisterObjectAction(GetType(NetworkVariableInput), action)

			' Enumerated and numeric constants share one Edit Value action, handled by
			' OnSetConstantValueAction.
			action = New ShapeActionInfo("Edit Value...", Nothing, AddressOf OnSetConstantValueAction, String.Empty, 100)
			RegisterObjectAction(GetType(GlobalConstantEnum), action)
			RegisterObjectAction(GetType(GlobalConstantNumeric), action)

			action = New ShapeActionInfo("Configure...", Nothing, AddressOf OnConfigureVavDamper, String.Empty, 10)
			RegisterObjectAction(GetType(DamperControl), action)

			action = New ShapeActionInfo("Configure...", Nothing, AddressOf OnConfigureVavFlowSensor, String.Empty, 10)
			RegisterObjectAction(GetType(FlowSensor), action)


			' Reset Persistent Value applies only to objects that persist their value and only
			' while debugging is active (see OnQueryResetPersistentValue).
			action = New ShapeActionInfo("Reset Persistent Value", Nothing, AddressOf OnResetPersistentValue, String.Empty, 0, AddressOf OnQueryResetPersistentValue)
			RegisterObjectAction(GetType(IPersistentValue), action)
			' The base class registers its own actions here, after all of the platform's actions
			' above.
			MyBase.CreateObjectActions()
		End Sub

		''' <summary>
		''' Adds ShapeAdded handlers after the base handlers. They are keyed by block class or by
		''' interface, so any block implementing IMeasurementConvertible gets the measurement-system
		''' handler.
		''' </summary>
		Protected Overrides Sub CreateShapeManagementMethods()
			MyBase.CreateShapeManagementMethods()
			RegisterShapeManagementHandler(ShapeManagementEventType.ShapeAdded, GetType(Blocks.Timer), AddressOf OnTimerBlockAdded)
			RegisterShapeManagementHandler(ShapeManagementEventType.ShapeAdded, GetType(IMeasurementConvertible), AddressOf OnMeasurementConvertibleBlockAdded)
			RegisterShapeManagementHandler(ShapeManagementEventType.ShapeAdded, GetType(FlowSensor), AddressOf OnFlowSensorBlockAdded)
		End Sub

		Private Sub OnTimerBlockAdded(ByVal sender As Object, ByVal e As ShapeEventArgs)
			Dim timeBlock As Blocks.Timer = DirectCast(e.Shape, Blocks.Timer)
		End Sub
		''' <summary>
		''' Set the measurement system of measurementConvertible blocks
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Private Sub OnMeasurementConvertibleBlockAdded(ByVal sender As Object, ByVal e As ShapeEventArgs)
			' A new convertible block takes the project's measurement system at the moment it is
			' added. Later changes to the project setting are not applied by this handler.
			Dim measurementConvertible As IMeasurementConvertible = DirectCast(e.Shape, IMeasurementConvertible)

			measurementConvertible.MeasurementSystem = Application.ProjectManager.Project.MeasurementSystem
		End Sub

		''' <summary>
		''' When a flow sensor block is added, set the resource format of its flow and pressure resources.
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Private Sub OnFlowSensorBlockAdded(ByVal sender As Object, ByVal e As ShapeEventArgs)
			Dim sensor As FlowSensor = DirectCast(e.Shape, FlowSensor)
			' Flow and pressure resources are handled independently. TryCast skips any resource
			' that does not implement INetworkVariableChangeableType, so a sensor with only one
			' such resource still gets that one formatted.
			Dim nvChangeableType As INetworkVariableChangeableType = TryCast(sensor.FlowIndexProperty.Resource, INetworkVariableChangeableType)

			If nvChangeableType IsNot Nothing Then
				nvChangeableType.SetResourceFormat()
			End If

			nvChangeableType = TryCast(sensor.PressureIndexProperty.Resource, INetworkVariableChangeableType)

			If nvChangeableType IsNot Nothing Then
				nvChangeableType.SetResourceFormat()
			End If
		End Sub


#End Region

#Region "Link Menu Tool Callbacks"

		''' <summary>
		''' The four link callbacks act only when the active document is a
		''' DrawingDocumentController. With any other document active, the click does nothing.
		''' </summary>
		Private Sub OnVariableEnum(ByVal sender As Object, ByVal e As LinkToMenuToolClickedEventArgs)
			Dim drawingDoc As Documents.DrawingDocumentController = TryCast(Application.ProjectManager.ActiveDocument, Documents.DrawingDocumentController)

			If drawingDoc IsNot Nothing Then
				drawingDoc.LinkPortToBlock(e.SelectedPort, GetType(VariableEnum))
			End If
		End Sub

		Private Sub OnVariableNumeric(ByVal sender As Object, ByVal e As LinkToMenuToolClickedEventArgs)
			Dim drawingDoc As Documents.DrawingDocumentController = TryCast(Application.ProjectManager.ActiveDocument, Documents.DrawingDocumentController)

			If drawingDoc IsNot Nothing Then
				drawingDoc.LinkPortToBlock(e.SelectedPort, GetType(VariableNumeric))
			End If
		End Sub

		''' <summary>
		''' The constant link tools create GlobalConstantEnum or GlobalConstantNumeric blocks
		''' through the same LinkPortToBlock call that the variable tools use.
		''' </summary>
		Private Sub OnConstantEnum(ByVal sender As Object, ByVal e As LinkToMenuToolClickedEventArgs)
			Dim drawingDoc As Documents.DrawingDocumentController = TryCast(Application.ProjectManager.ActiveDocument, Documents.DrawingDocumentController)

			If drawingDoc IsNot Nothing Then
				drawingDoc.LinkPortToBlock(e.SelectedPort, GetType(GlobalConstantEnum))
			End If
		End Sub

		Private Sub OnConstantNumeric(ByVal sender As Object, ByVal e As LinkToMenuToolClickedEventArgs)
			Dim drawingDoc As Documents.DrawingDocumentController = TryCast(Application.ProjectManager.ActiveDocument, Documents.DrawingDocumentController)

			If drawingDoc IsNot Nothing Then
				drawingDoc.LinkPortToBlock(e.SelectedPort, GetType(GlobalConstantNumeric))
			End If
		End Sub

#End Region

#Region "Object Actions Callbacks"

		''' <summary>
		''' Lets the user choose a DRF enumeration for an enumerated constant. The picker is first
		''' preselected with the constant's current enumeration when that can be resolved. After OK,
		''' the constant gets a new EnumFormat keyed on the chosen enumeration. On cancel, or when
		''' the lookup finds nothing, the constant's format is left unchanged.
		''' </summary>
		Protected Overridable Sub OnPickEnumeration(ByVal action As ObjectActionInfo, ByVal obj As Object)
			Dim constant As IEnumeratedConstant = DirectCast(obj, IEnumeratedConstant)

			Using picker As EnumerationPicker = New EnumerationPicker
				' The string "77" is passed unchanged as the help context for the picker.
				picker.SetHelpFileContext(GplApplication.GetHelpFileNamePath(), "77")

				' Preselection needs three things: an EnumFormat, a DrfEnumerationManager from the
				' project, and enumeration info for the key. If any step yields nothing, the
				' picker opens with its default selection.
				If TypeOf constant.Format Is EnumFormat Then
					Dim format As EnumFormat = DirectCast(constant.Format, EnumFormat)
					Dim manager As CustomEnumerations.IEnumerationManager = format.GetEnumerationManager(Application.ProjectManager.Project)
					Dim drfManager As DrfEnumerationManager = TryCast(manager, DrfEnumerationManager)

					If drfManager IsNot Nothing Then
						Dim info As Braretix.Network.Data.Lon.Drf.EnumerationInfo = drfManager.GetEnumerationInfo(format.EnumerationKey)

						If info IsNot Nothing Then
							picker.SelectedFile = info.TypeFile
							picker.SelectedEnumeration = info
						End If
					End If
				End If

				picker.ShowDialog()

				If picker.DialogResult = Windows.Forms.DialogResult.OK Then
					' The chosen enumeration is looked up through the shared
					' DrfEnumerationManager.Instance, using the selected file's scope and program
					' id and the picker's enumeration index. SelectedFile must be a DrfFile for
					' the casts to succeed.
					Dim selectedEnumeration As CustomEnumerations.Enumeration = CustomEnumerations.Lon.DrfEnumerationManager.Instance.GetEnumeration(DirectCast(picker.SelectedFile, Drf.DrfFile).Scope, DirectCast(picker.SelectedFile, Drf.DrfFile).ProgramId, picker.SelectedEnumIndex)
					If selectedEnumeration IsNot Nothing Then
						' The new format uses the literal "DE" together with the selected
						' enumeration's key and replaces the constant's whole Format object.
						Dim newFormat As EnumFormat = New EnumFormat("DE", selectedEnumeration.Key)
						constant.Format = newFormat
					End If
				End If
			End Using
		End Sub

		''' <summary>
		''' Schedules are excluded from copy-limited-resource. Every other object is left to the
		''' base class's decision.
		''' </summary>
		Protected Overrides Function OnQueryCopyLimitedResource(ByVal action As ObjectActionInfo, ByVal obj As Object) As Boolean
			If TypeOf obj Is Schedule Then
				Return False
			Else
				Return MyBase.OnQueryCopyLimitedResource(action, obj)
			End If
		End Function

		''' <summary>
		''' The device options are fetched afresh on every call through CreateInactiveResource at
		''' index 0. All device-level getters and setters below share that single resource.
		''' </summary>
		Private Function OnGetDeviceLocation(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Object
			Dim deviceOption As NeuronChipDeviceOptions = DirectCast(Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(NeuronChipDeviceOptions), 0), NeuronChipDeviceOptions)
			Return deviceOption.Location.Value
		End Function

		Private Sub OnSetDeviceLocation(ByVal prop As ObjectPropertyInfo, ByVal obj As Object, ByVal value As Object)
			' A 32-character location throws ArgumentException before anything is changed; a
			' 31-character one is accepted.
			If CStr(value).Length > 31 Then
				Throw New ArgumentException("The location text can have a maximum of 31 characters.")
			End If

			' Order matters here. The value is stored on the options resource, then pushed to the
			' device asynchronously, and only then is the project marked as changed so the new
			' value is saved with it.
			Dim deviceOption As NeuronChipDeviceOptions = DirectCast(Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(NeuronChipDeviceOptions), 0), NeuronChipDeviceOptions)
			deviceOption.Location.Value = CStr(value)
			deviceOption.ConfigureDeviceAsync(Application.DevicePlatform)
			Application.ProjectManager.Project.NotifyProjectChanged()
		End Sub

		Private Function OnGetGlobalMinSendTime(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Object
			Dim deviceOption As NeuronChipDeviceOptions = DirectCast(Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(NeuronChipDeviceOptions), 0), NeuronChipDeviceOptions)
			Return deviceOption.GlobalMinSendtime.Value

		End Function

		''' <summary>
		''' The value is stored as the Object handed in by the property grid, with no conversion in
		''' this method.
		''' </summary>
		Private Sub OnSetGlobalMinSendTime(ByVal prop As ObjectPropertyInfo, ByVal obj As Object, ByVal value As Object)
			Dim deviceOption As NeuronChipDeviceOptions = DirectCast(Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(NeuronChipDeviceOptions), 0), NeuronChipDeviceOptions)
			deviceOption.GlobalMinSendtime.Value = value
			deviceOption.ConfigureDeviceAsync(Application.DevicePlatform)
			Application.ProjectManager.Project.NotifyProjectChanged()
		End Sub

		Private Function OnGetGlobalMaxSendTime(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Object
			Dim deviceOption As NeuronChipDeviceOptions = DirectCast(Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(NeuronChipDeviceOptions), 0), NeuronChipDeviceOptions)
			Return deviceOption.GlobalMaxSendtime.Value

		End Function

		''' <summary>
		''' Same write-push-notify sequence as the min send time, applied to GlobalMaxSendtime.
		''' </summary>
		Private Sub OnSetGlobalMaxSendTime(ByVal prop As ObjectPropertyInfo, ByVal obj As Object, ByVal value As Object)
			Dim deviceOption As NeuronChipDeviceOptions = DirectCast(Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(NeuronChipDeviceOptions), 0), NeuronChipDeviceOptions)
			deviceOption.GlobalMaxSendtime.Value = value
			deviceOption.ConfigureDeviceAsync(Application.DevicePlatform)
			Application.ProjectManager.Project.NotifyProjectChanged()
		End Sub

		''' <summary>
		''' The block's resource is cast to the concrete Neuron Chip input type for the dialog. The
		''' dialog also receives this platform, and the Using block disposes it when it closes.
		''' </summary>
		Private Sub OnConfigureNetworkVariableInput(ByVal action As ObjectActionInfo, ByVal obj As Object)
			Dim nvi As NetworkVariableInput = DirectCast(obj, NetworkVariableInput)

			Using config As NetworkVariableInputConfiguration = New NetworkVariableInputConfiguration
				config.UIPlatform = Me
				config.Resource = DirectCast(nvi.IndexProperty.Resource, NeuronChipNetworkVariableInput)
				config.ShowDialog()
			End Using
		End Sub

		''' <summary>
		''' Output counterpart of the input configuration: the resource is cast to
		''' NeuronChipNetworkVariableOutput before the dialog opens.
		''' </summary>
		Private Sub OnConfigureNetworkVariableOutput(ByVal action As ObjectActionInfo, ByVal obj As Object)
			Dim nvo As NetworkVariableOutput = DirectCast(obj, NetworkVariableOutput)

			Using config As NetworkVariableOutputConfiguration = New NetworkVariableOutputConfiguration
				config.UIPlatform = Me
				config.Resource = DirectCast(nvo.IndexProperty.Resource, NeuronChipNetworkVariableOutput)
				config.ShowDialog()
			End Using
		End Sub

		''' <summary>
		''' Changes the type of the device network variable behind a block. It needs a connected
		''' device; finds the variable by block index, looking in outputs when the block is a
		''' NetworkVariableOutput; opens the change-type dialog; and after OK re-derives the
		''' resource format and redraws the active view.
		''' </summary>
		Private Sub OnNetworkVariableChangeType(ByVal action As ObjectActionInfo, ByVal obj As Object)
			If IsDeviceConnected(True) Then
				Dim nv As Blocks.NetworkVariable = DirectCast(obj, Blocks.NetworkVariable)

				Dim nvbase As INetworkVariable = DirectCast(Application.DevicePlatform, NeuronChipPlatform).GetNetworkVariable(nv.Index, TypeOf nv Is NetworkVariableOutput)

				If nvbase Is Nothing Then
					MessageBox.Show(String.Format(UI_Strings.NeuronChipUIPlatform_OnNetworkVariableChangeType_NotFound), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
					Return
				End If

				Using changeTypeDialog As ChangeType = New ChangeType
					Dim lonService As ILonService = DirectCast(Application.DevicePlatform.Device, INetworkObject).GetService(Of ILonService)()

					' If the server supports NetworkVariableChangeFormat, the change goes ahead
					' even offline. If it does not, the device must be Online, otherwise an error
					' is shown and nothing changes.
					If lonService.IsFeatureSupported(ServerFeature.NetworkVariableChangeFormat) = False AndAlso lonService.State <> DeviceState.Online Then
						MessageBox.Show(String.Format(UI_Strings.NeuronChipUIPlatform_OnNetworkVariableChangeType_DeviceMustBeOnline), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
						Return
					End If

					' The dialog is given a one-element array holding only this network variable.
					changeTypeDialog.NetworkVariables = New INetworkVariable() {nvbase}

					' CanChangeType is checked before the dialog is shown. When it fails, the
					' dialog's ErrorMessage is displayed and the dialog never opens.
					If changeTypeDialog.CanChangeType() Then
						changeTypeDialog.ShowDialog()
						If changeTypeDialog.DialogResult = Windows.Forms.DialogResult.OK Then
							Dim nvChangeableType As INetworkVariableChangeableType = TryCast(nv.IndexProperty.Resource, INetworkVariableChangeableType)
							If nvChangeableType IsNot Nothing Then
								nvChangeableType.SetResourceFormat()
							End If
							Application.ProjectManager.ActiveDocument.View.UpdateView()
						End If
					Else
						MessageBox.Show(changeTypeDialog.ErrorMessage, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
					End If
				End Using
			End If
		End Sub

		''' <summary>
		''' Opens the change-format dialog for an internal network variable found by its
		''' programmatic name on the device.
		''' </summary>
		Private Sub OnNetworkVariableChangeFormat(ByVal prop As ObjectPropertyInfo, ByVal obj As Object)
			If IsDeviceConnected(True) Then
				Dim nvBlock As NetworkVariableInternal = DirectCast(obj, NetworkVariableInternal)
				Dim entityPath As String
				Select Case True

					Case TypeOf nvBlock Is NetworkVariableInputInternal

						' The name uses a 1-based, two-digit index. Block Index 0 gives nviFP_01,
						' and Index 11 on an output gives nvoFP_12. Block types other than the two
						' internal kinds return without doing anything.
						entityPath = String.Format("LonMarkObjects/NetworkVariables:ProgrammaticName=nviFP_{0}", (nvBlock.Index + 1).ToString("D2"))
					Case TypeOf nvBlock Is NetworkVariableOutputInternal

						entityPath = String.Format("LonMarkObjects/NetworkVariables:ProgrammaticName=nvoFP_{0}", (nvBlock.Index + 1).ToString("D2"))
					Case Else

						Return
				End Select
				' The path is resolved through the device root entity. If it resolves to nothing,
				' the path is included in the error message so the user can see which name was
				' missing.
				Dim nv As INetworkVariable = CType(DirectCast(DirectCast(Application.DevicePlatform, NeuronChipPlatform).Device, RootEntity).GetEntityFromQuery(entityPath), INetworkVariable)

				If nv IsNot Nothing Then
					Using changeFormatDialog As ChangeFormat = New ChangeFormat
						changeFormatDialog.DataEntity = nv
						changeFormatDialog.ShowDialog()
					End Using
				Else
					MessageBox.Show(String.Format(UI_Strings.NeuronChipUIPlatform_OnNetworkVariableChangeFormat_PathNotFound, entityPath), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)

				End If
			End If

		End Sub

		''' <summary>
		''' Creates a fresh bindings manager on every call and synchronizes the fan-in average
		''' binding for the input's index. Nothing happens when no device is connected.
		''' </summary>
		Private Sub OnNetworkVariableInputSynchronizeBindings(ByVal action As ObjectActionInfo, ByVal obj As Object)
			If IsDeviceConnected(True) Then
				Dim nvi As NetworkVariableInput = DirectCast(obj, NetworkVariableInput)
				Dim mng As NeuronChipBindingsManager = New NeuronChipBindingsManager(Application.DevicePlatform)
				mng.SynchronizeFanInAverageBinding(nvi.Index)
			End If
		End Sub

		''' <summary>
		''' Returns an empty string when there is no project manager or no changeable-type resource.
		''' Otherwise it returns the format name shown in the grid.
		''' </summary>
		Private Function OnGetNvFormatValue(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Object

			If Application.ProjectManager Is Nothing Then
				Return String.Empty
			End If

			' CType passes Nothing through as Nothing, which the following check catches. A
			' resource of an unrelated type makes CType throw instead.
			Dim resource As INetworkVariableChangeableType = CType(DirectCast(obj, Blocks.NetworkVariable).IndexProperty.Resource, INetworkVariableChangeableType)

			If resource Is Nothing Then
				Return String.Empty
			End If

			Return resource.Format.FormatName
		End Function

		Private Function OnGetNvUnitValue(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Object

			If Application.ProjectManager Is Nothing Then
				Return String.Empty
			End If

			Dim resource As INetworkVariableChangeableType = CType(DirectCast(obj, Blocks.NetworkVariable).IndexProperty.Resource, INetworkVariableChangeableType)

			If resource Is Nothing Then
				Return String.Empty
			End If

			' The unit text comes from the format's ConversionInfo, so it always matches the
			' format name returned by the Format getter.
			Return resource.Format.ConversionInfo.GetUnits
		End Function

		Private Sub OnSetNvFormatValue(ByVal prop As ObjectPropertyInfo, ByVal obj As Object, ByVal value As Object)

			' A new TypeFormatInfo is built from the format name chosen in the grid. If the block
			' has no changeable-type resource, the value is ignored.
			Dim nvScalar As INetworkVariableChangeableType = CType(DirectCast(obj, Blocks.NetworkVariable).IndexProperty.Resource, INetworkVariableChangeableType)

			If nvScalar IsNot Nothing Then
				Dim formatInfo As New TypeFormatInfo(CStr(value))
				nvScalar.Format = formatInfo
			End If
		End Sub

		''' <summary>
		''' Edits the live value of a network variable input on the device. The input is fetched by
		''' index (False selects inputs) and switched to the resource's format. It is then refreshed
		''' so the editor starts from the device's current value. After OK, the resource is told its
		''' value changed. Any exception is shown to the user instead of propagating.
		''' </summary>
		Private Sub OnSetNviValueAction(ByVal action As ObjectActionInfo, ByVal obj As Object)
			Dim nv As Blocks.NetworkVariable = DirectCast(obj, Blocks.NetworkVariable)
			Dim networkVar As INetworkVariable = DirectCast(Application.DevicePlatform, NeuronChipPlatform).GetNetworkVariable(nv.Index, False)

			If networkVar IsNot Nothing Then
				networkVar.ChangeFormat(DirectCast(nv.IndexProperty.Resource, INetworkVariableChangeableType).Format, False)
				networkVar.Refresh()

				Try
					Using editor As ValueEditor = New ValueEditor
						editor.Text = "Edit Value  [" & obj.Name & "]"
						editor.Application = Application
						editor.Field = networkVar.RootFieldNode
						' The editor's display format is taken from the block's first output port.
						editor.ResourceFormat = nv.OutputPorts(0).Format
						editor.ShowDialog(Application.MainForm)
						If editor.DialogResult = Windows.Forms.DialogResult.OK Then
							DirectCast(nv.IndexProperty.Resource, IValueHolder).NotifyValueChanged()
						End If

					End Using
				Catch ex As Exception
					MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)

				End Try
			End If
		End Sub

		''' <summary>
		''' A constant block without a resource logs an error and shows an empty value; it does not
		''' throw.
		''' </summary>
		Private Function OnGetGlobalConstantValueProperty(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Object
			Dim resource As NeuronChipConstantResource = CType(DirectCast(obj, GlobalConstant).IndexProperty.Resource, NeuronChipConstantResource)

			If resource Is Nothing Then
                ErrorManager.LogMessage("Constant resource is not set.", "Set Constant Error", MessageSeverity.Error)
                Return String.Empty
			End If

			Return resource.ConstantValue.Value
		End Function

		''' <summary>
		''' Writes a constant's value to both the project resource and the device field. The field
		''' is numeric or enumerated according to the block type. The owning entity is refreshed
		''' before the write so that fields saved together with it hold current data. If the device
		''' field cannot be found, nothing is written anywhere.
		''' </summary>
		Private Sub OnSetGlobalConstantValueProperty(ByVal prop As ObjectPropertyInfo, ByVal obj As Object, ByVal value As Object)
			Dim constant As GlobalConstant = DirectCast(obj, GlobalConstant)
			Dim resource As NeuronChipConstantResource = CType(constant.IndexProperty.Resource, NeuronChipConstantResource)
			Dim networkVar As TreeNodeBase = DirectCast(Application.DevicePlatform, NeuronChipPlatform).GetConstantField(constant.Index, TypeOf constant Is GlobalConstantNumeric)

			If networkVar IsNot Nothing Then
				networkVar.OwnerEntity.Refresh()

				' Values chosen from an enumeration arrive as KeyValuePair(Of Integer, String),
				' and only the integer Key is stored. For example, a pair (3, "On") stores 3 on
				' both the resource and the field.
				If TypeOf value Is KeyValuePair(Of Integer, String) Then
					resource.ConstantValue.Value = DirectCast(value, KeyValuePair(Of Integer, String)).Key
					networkVar.Value = DirectCast(value, KeyValuePair(Of Integer, String)).Key
				Else
					resource.ConstantValue.Value = value
					networkVar.Value = value
				End If
				resource.Save()

                ' When the device is online, the whole owning entity is saved. When offline, only
                ' the single field is saved. In both cases the resource is saved first and
                ' listeners are notified last.
                If Application.DevicePlatform.DeviceIsOnline = True Then
                    networkVar.OwnerEntity.Save()
                Else
                    networkVar.Save()

                End If
                resource.NotifyValueChanged

			End If
		End Sub
		''' <summary>
		''' Opens the value editor directly on the resource's ConstantValue. Only after OK is that
		''' value copied to the device field and saved, following the same online and offline split
		''' as the property setter. Exceptions during the save are logged, not shown.
		''' </summary>
		Private Sub OnSetConstantValueAction(ByVal action As ObjectActionInfo, ByVal obj As Object)
			Dim constant As GlobalConstant = DirectCast(obj, GlobalConstant)
			Dim resource As NeuronChipConstantResource = CType(constant.IndexProperty.Resource, NeuronChipConstantResource)
			Dim networkVar As TreeNodeBase = Nothing
			networkVar = DirectCast(Application.DevicePlatform, NeuronChipPlatform).GetConstantField(constant.Index, TypeOf constant Is GlobalConstantNumeric)

			If resource IsNot Nothing Then
				Using editor As ValueEditor = New ValueEditor
					editor.Text = "Edit Value  [" & obj.Name & "]"
					editor.Application = Application
					editor.Field = resource.ConstantValue
                    editor.ResourceFormat = resource.ResourceFormat
					editor.ShowDialog(Application.MainForm)
					Try
						If editor.DialogResult = Windows.Forms.DialogResult.OK Then
							If Application.DevicePlatform.DeviceIsOnline = True Then
								networkVar.OwnerEntity.Refresh()
								networkVar.Value = resource.ConstantValue.Value
								networkVar.OwnerEntity.Save()
							Else
								networkVar.Value = resource.ConstantValue.Value
								networkVar.Save()
							End If
							resource.Save()
							resource.NotifyValueChanged

						End If

					Catch ex As Exception
						ErrorManager.LogError(ex)
					End Try
				End Using
			End If

		End Sub
        ''' <summary>
        ''' Returns -1 when the block has no wireless module resource, otherwise that resource's
        ''' index.
        ''' </summary>
        Private Function OnGetWirelessModule(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Object
            Dim resource As NeuronChipWirelessModuleResource = CType(DirectCast(obj, WirelessModule).IndexProperty.Resource, NeuronChipWirelessModuleResource)

            If resource Is Nothing Then
                Return -1
            Else
                Return resource.Index
            End If
        End Function
        ''' <summary>
        ''' Nothing and negative values are ignored, so the -1 from the getter is never written
        ''' back. When a document is active, the index change is wrapped in a batch update on that
        ''' document.
        ''' </summary>
        Private Sub OnSetWirelessModule(ByVal prop As ObjectPropertyInfo, ByVal obj As Object, ByVal value As Object)
            Dim module_ As WirelessModule = DirectCast(obj, WirelessModule)
            If value IsNot Nothing Then
                If value >= 0 Then

                    If Application.ProjectManager.ActiveDocument IsNot Nothing Then
                        Application.ProjectManager.ActiveDocument.BeginBatchUpdate()
                        module_.Index = value
                        Application.ProjectManager.ActiveDocument.FinishBatchUpdate()
                    Else
                        module_.Index = value
                    End If
                End If

            End If
        End Sub
		''' <summary>
		''' Passes the block's resource to the configuration dialog as
		''' NeuronChipWirelessModuleResource. The query callback below keeps this action away from
		''' blocks without a resource.
		''' </summary>
		Private Sub OnConfigureWirelessModule(ByVal action As ObjectActionInfo, ByVal obj As Object)
			Dim resource As ConfigurableResource = DirectCast(DirectCast(obj, WirelessModule).IndexProperty.Resource, ConfigurableResource)

			Using config As WirelessModuleConfiguration = New WirelessModuleConfiguration
				config.Resource = DirectCast(resource, NeuronChipWirelessModuleResource)
				config.UIPlatform = Me
				config.ShowDialog()
			End Using
		End Sub
        Private Function OnQueryConfigureWirelessModule(ByVal action As ObjectActionInfo, ByVal obj As Object) As Boolean
            Return DirectCast(obj, WirelessModule).IndexProperty.Resource IsNot Nothing
        End Function
        ''' <summary>
        ''' Returns -1 when there is no resource; otherwise the index is read through
        ''' ResourceUsageInfo.
        ''' </summary>
        Private Function OnGetFloatingOutput(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Object
            Dim resource As NeuronChipFloatingOutput = CType(DirectCast(obj, FloatingOutput).IndexProperty.Resource, NeuronChipFloatingOutput)

            If resource Is Nothing Then
                Return -1
            Else
                Return DirectCast(resource, ResourceUsageInfo).Index
            End If
        End Function
        ''' <summary>
        ''' As with the wireless module, only non-null values of zero or more are written. No batch
        ''' update is used here.
        ''' </summary>
        Private Sub OnSetFloatingOutput(ByVal prop As ObjectPropertyInfo, ByVal obj As Object, ByVal value As Object)
            Dim module_ As FloatingOutput = DirectCast(obj, FloatingOutput)
            If value IsNot Nothing Then
                If value >= 0 Then

                    module_.Index = value

                End If

            End If
        End Sub
		''' <summary>
		''' The floating output dialog receives the block's resource as NeuronChipFloatingOutput,
		''' together with this platform.
		''' </summary>
		Private Sub OnConfigureFloatingOutput(ByVal action As ObjectActionInfo, ByVal obj As Object)
			Dim resource As ConfigurableResource = DirectCast(DirectCast(obj, FloatingOutput).IndexProperty.Resource, ConfigurableResource)

			Using config As FloatingHardwareOutputConfiguration = New FloatingHardwareOutputConfiguration
				config.Resource = DirectCast(resource, NeuronChipFloatingOutput)
				config.UIPlatform = Me
				config.ShowDialog()
			End Using
		End Sub
        Private Function OnQueryConfigureFloatingOutput(ByVal action As ObjectActionInfo, ByVal obj As Object) As Boolean
            Return DirectCast(obj, FloatingOutput).IndexProperty.Resource IsNot Nothing
        End Function
		''' <summary>
		''' The timer resource is looked up by type and block index in the project's resource
		''' manager. Nothing is returned when there is no project manager or no resource.
		''' </summary>
		Private Function OnGetTimerIntervalTypeValue(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Object

			If Application.ProjectManager Is Nothing Then
				Return Nothing
			End If

			Dim timerBlock As Blocks.Timer = DirectCast(obj, Blocks.Timer)
			Dim resource As NeuronChipTimerResource = CType(Application.ProjectManager.Project.ResourceManager.GetResourceInfo(GetType(NeuronChipTimerResource), timerBlock.Index), NeuronChipTimerResource)

			If resource Is Nothing Then
				Return Nothing
			End If

			Return resource.IntervalType
		End Function

		''' <summary>
		''' The grid value is converted with CInt and then to TimerIntervalType. The change is
		''' pushed to the device only while it is online; offline, it stays on the resource.
		''' </summary>
		Private Sub OnSetTimerIntervalTypeValue(ByVal prop As ObjectPropertyInfo, ByVal obj As Object, ByVal value As Object)
			Dim timerBlock As Blocks.Timer = DirectCast(obj, Blocks.Timer)
			Dim resource As NeuronChipTimerResource = CType(Application.ProjectManager.Project.ResourceManager.GetResourceInfo(GetType(NeuronChipTimerResource), timerBlock.Index), NeuronChipTimerResource)

			If resource IsNot Nothing Then
				resource.IntervalType = CType(CInt(value), TimerIntervalType)

				If Application.DevicePlatform.DeviceIsOnline = True Then
					resource.ConfigureDeviceAsync(Application.DevicePlatform)
				End If

			End If
		End Sub

        ''' <summary>
        ''' Returns the sensor's PressureIsVisible flag for flow sensors and True for any other
        ''' object.
        ''' </summary>
        Private Function HidePressureFormatAndUnit(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Boolean
            If TypeOf obj Is FlowSensor Then
                Return DirectCast(obj, FlowSensor).PressureIsVisible
            End If
            Return True
        End Function

        ''' <summary>
        ''' The pressure exclusion list contains a single format name. A new list is created on each
        ''' call and replaces the converter's previous one.
        ''' </summary>
        Private Sub SetPressureTypesNotSupported(ByVal converter As VavFormatTypeConverter)
            Dim lst As List(Of String) = New List(Of String)
            lst.Add("SNVT_press_p#US_psi")

            converter.TypesNotSuported = lst
        End Sub
        ''' <summary>
        ''' Adds one pressure format that the converter offers in addition to its normal set.
        ''' </summary>
        Private Sub SetPressureExtraTypeSupported(ByVal converter As VavFormatTypeConverter)
            Dim lst As List(Of String) = New List(Of String)
            lst.Add("UNVT_press_p#US_milli")

            converter.ExtraTypesSuported = lst
        End Sub

        ''' <summary>
        ''' Guards three cases with an empty string: no project manager, no pressure resource, and a
        ''' resource whose Format is not yet set.
        ''' </summary>
        Private Function OnGetPressureFormatValue(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Object
            If Application.ProjectManager Is Nothing Then
                Return String.Empty
            End If

            Dim pressureModule As NeuronChipVavPressureModuleResource = CType(DirectCast(obj, FlowSensor).PressureIndexProperty.Resource, NeuronChipVavPressureModuleResource)

            If pressureModule Is Nothing Then
                Return String.Empty
            End If
            If pressureModule.Format Is Nothing Then
                Return String.Empty

            End If
            Return pressureModule.Format.FormatName
        End Function
        ''' <summary>
        ''' The new format is built in Standard scope with the device's program id, so the device
        ''' must be a LonDevice. SetResourceFormat(False) then applies the format to the pressure
        ''' resource.
        ''' </summary>
        Private Sub OnSetPressureFormatValue(ByVal prop As ObjectPropertyInfo, ByVal obj As Object, ByVal value As Object)
            Dim pressureModule As NeuronChipVavPressureModuleResource = CType(DirectCast(obj, FlowSensor).PressureIndexProperty.Resource, NeuronChipVavPressureModuleResource)

            If pressureModule IsNot Nothing Then
                Dim formatInfo As TypeFormatInfo = New TypeFormatInfo(CStr(value), Drf.FileScope.Standard, DirectCast(Application.DevicePlatform.Device, LonDevice).ProgramId)
                pressureModule.Format = formatInfo
                pressureModule.SetResourceFormat(False)
            End If
        End Sub
        ''' <summary>
        ''' The pressure unit is taken from the same Format object as the pressure format name, with
        ''' the same empty-string guards.
        ''' </summary>
        Private Function OnGetPressureUnitValue(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Object
            If Application.ProjectManager Is Nothing Then
                Return String.Empty
            End If
            Dim resource As NeuronChipVavPressureModuleResource = CType(DirectCast(obj, FlowSensor).PressureIndexProperty.Resource, NeuronChipVavPressureModuleResource)
            If resource Is Nothing Then
                Return String.Empty
            End If
            If resource.Format Is Nothing Then
                Return String.Empty
            End If
            Return resource.Format.ConversionInfo.GetUnits
        End Function

        ''' <summary>
        ''' Returns the sensor's FlowIsVisible flag for flow sensors and True for any other object.
        ''' </summary>
        Private Function HideFlowFormatAndUnit(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Boolean
            If TypeOf obj Is FlowSensor Then
                Return DirectCast(obj, FlowSensor).FlowIsVisible
            End If
            Return True
        End Function
        ''' <summary>
        ''' Flow counterpart of the pressure exclusion list, with one format name.
        ''' </summary>
        Private Sub SetFlowTypesNotSupported(ByVal converter As VavFormatTypeConverter)
            Dim lst As List(Of String) = New List(Of String)
            lst.Add("SNVT_flow#US_liq")

            converter.TypesNotSuported = lst
        End Sub
        ''' <summary>
        ''' Flow counterpart of the pressure extra-type list, with one format name.
        ''' </summary>
        Private Sub SetFlowExtraTypeSupported(ByVal converter As VavFormatTypeConverter)
            Dim lst As List(Of String) = New List(Of String)
            lst.Add("UNVT_flow#SI_m3h")

            converter.ExtraTypesSuported = lst
        End Sub
        ''' <summary>
        ''' Returns an empty string when there is no project manager or no flow resource, otherwise
        ''' the flow format's name.
        ''' </summary>
        Private Function OnGetFlowFormatValue(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Object

            If Application.ProjectManager Is Nothing Then
                Return String.Empty
            End If

            Dim resource As NeuronChipVavFlowSensorResource = CType(DirectCast(obj, FlowSensor).FlowIndexProperty.Resource, NeuronChipVavFlowSensorResource)

            If resource Is Nothing Then
                Return String.Empty
            End If

            Return resource.Format.FormatName
        End Function

        ''' <summary>
        ''' Same construction as the pressure setter, applied to the flow sensor resource.
        ''' </summary>
        Private Sub OnSetFlowFormatValue(ByVal prop As ObjectPropertyInfo, ByVal obj As Object, ByVal value As Object)

            Dim flowModule As NeuronChipVavFlowSensorResource = CType(DirectCast(obj, FlowSensor).FlowIndexProperty.Resource, NeuronChipVavFlowSensorResource)

            If flowModule IsNot Nothing Then
                Dim formatInfo As TypeFormatInfo = New TypeFormatInfo(CStr(value), Drf.FileScope.Standard, DirectCast(Application.DevicePlatform.Device, LonDevice).ProgramId)
                flowModule.Format = formatInfo
                flowModule.SetResourceFormat(False)
            End If

        End Sub
        ''' <summary>
        ''' The flow unit comes from the flow format's ConversionInfo.
        ''' </summary>
        Private Function OnGetFlowUnitValue(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Object
            If Application.ProjectManager Is Nothing Then
                Return String.Empty
            End If
	
            Dim resource As NeuronChipVavFlowSensorResource = CType(DirectCast(obj, FlowSensor).FlowIndexProperty.Resource, NeuronChipVavFlowSensorResource)

            If resource Is Nothing Then
                Return String.Empty
            End If
            Return resource.Format.ConversionInfo.GetUnits
        End Function
		''' <summary>
		''' Opens the hardware input dialog and redraws the view after OK. Whatever the dialog
		''' result, if the first raw byte of SignalInterpretation is then 5, the block's output port
		''' is given an auto-selecting SNVT_temp_p format.
		''' </summary>
		Private Sub OnConfigureInput(ByVal action As ObjectActionInfo, ByVal obj As Object)

			If IsDeviceConnected(True) Then
				Dim Input As HardwareInput = DirectCast(obj, HardwareInput)

				Using config As HardwareInputConfiguration = New HardwareInputConfiguration()
					config.UIPlatform = Me
					config.Resource = DirectCast(DirectCast(Input.IndexProperty.Resource, NeuronChipHardwareInput), NeuronChipHardwareInput)
					config.ShowDialog()
					If (config.DialogResult = Windows.Forms.DialogResult.OK) Then
						Application.ProjectManager.ActiveDocument.View.UpdateView()
					End If
				End Using

				If DirectCast(Input.IndexProperty.Resource, NeuronChipHardwareInput).SignalInterpretation.RawValue(0) = 5 Then
					Dim format As New DrfFormat(New TypeFormatInfo("SNVT_temp_p"))
					format.AutoSelect = True
                    Input.OutOutput.Format=format

                End If
			End If
        End Sub
		''' <summary>
		''' All hardware outputs share the PWM resource at index 0. If it does not exist yet, it is
		''' created and added to the project before the dialog opens. It is attached to the output
		''' so the dialog can edit the PWM period alongside the output.
		''' </summary>
		Private Sub OnConfigureOutput(ByVal action As ObjectActionInfo, ByVal obj As Object)
			If IsDeviceConnected(True) Then
                Dim output As HardwareOutput = DirectCast(obj, HardwareOutput)
                Dim prop1 As ConfigurableResource = DirectCast(output.IndexProperty.Resource, ConfigurableResource)
                Dim prop2 As ConfigurableResource = TryCast(Application.ProjectManager.Project.ResourceManager.GetResourceInfo(GetType(NeuronChipHardwareOutputPwm), 0), ConfigurableResource)
                'add a doublePointer to configuration control to ensure correct resource are passed...
                If prop2 Is Nothing Then
                    prop2 = DirectCast(Application.DevicePlatform.CreateResource(GetType(NeuronChipHardwareOutputPwm), 0), ConfigurableResource)
                    Application.ProjectManager.Project.ResourceManager.AddResourceInfo(prop2)
                End If
                DirectCast(prop1, NeuronChipHardwareOutput).PwmPeriodResource = CType(prop2, NeuronChipHardwareOutputPwm)
				Using config As HardwareOutputConfiguration = New HardwareOutputConfiguration()

                    config.Resource = DirectCast(prop1, NeuronChipHardwareOutput)
					config.UIPlatform = Me
					config.ShowDialog()
					If (config.DialogResult = Windows.Forms.DialogResult.OK) Then
						Application.ProjectManager.ActiveDocument.View.UpdateView()
					End If
				End Using

			End If
		End Sub
		''' <summary>
		''' The dialog also receives the shape itself. It is disposed explicitly after ShowDialog
		''' rather than through Using.
		''' </summary>
		Private Sub OnConfigurePid(ByVal action As ObjectActionInfo, ByVal obj As Object)
			If IsDeviceConnected(True) Then
				Dim pid As DualPid = DirectCast(obj, DualPid)
                Dim config As New PidConfiguration With {.Resource = DirectCast(pid.IndexProperty.Resource, NeuronChipPid), .UIPlatform = Me, .Shape = obj}
                config.ShowDialog()
				config.Dispose()
			End If
		End Sub
		''' <summary>
		''' The smart sensor resource is found by type and block index, and the dialog is disposed
		''' explicitly after it closes.
		''' </summary>
		Private Sub OnConfigureSmartSensorModule(ByVal action As ObjectActionInfo, ByVal obj As Object)
			Dim sensor As SmartSensorModule = DirectCast(obj, SmartSensorModule)
			Dim module_ As ConfigurableResource =
				TryCast(Application.ProjectManager.Project.ResourceManager.GetResourceInfo(GetType(NeuronChipSmartSensorModuleResource), sensor.Index), ConfigurableResource)
			Dim config As New SmartSensorModuleConfiguration With {.Resource = CType(module_, NeuronChipSmartSensorModuleResource),
																	.UIPlatform = Me}
			config.ShowDialog()
			config.Dispose()
		End Sub

		''' <summary>
		''' The damper block's resource is passed to the dialog as NeuronChipVavDamperResource.
		''' </summary>
		Private Sub OnConfigureVavDamper(ByVal action As ObjectActionInfo, ByVal obj As Object)
			Using config As VavDamperConfiguration = New VavDamperConfiguration
				Dim resource As ConfigurableResource = DirectCast(DirectCast(obj, DamperControl).IndexProperty.Resource, ConfigurableResource)
				config.Resource = DirectCast(resource, NeuronChipVavDamperResource)
				config.UIPlatform = Me
				config.ShowDialog()
			End Using
		End Sub

		''' <summary>
		''' A flow sensor block carries two resources, flow and pressure, and both are passed to the
		''' same configuration dialog.
		''' </summary>
		Private Sub OnConfigureVavFlowSensor(ByVal action As ObjectActionInfo, ByVal obj As Object)
			Using config As VavFlowSensorConfiguration = New VavFlowSensorConfiguration
				Dim flowModule As ConfigurableResource = DirectCast(DirectCast(obj, FlowSensor).FlowIndexProperty.Resource, ConfigurableResource)
				Dim pressureModule As ConfigurableResource = DirectCast(DirectCast(obj, FlowSensor).PressureIndexProperty.Resource, ConfigurableResource)
				config.FlowResource = DirectCast(flowModule, NeuronChipVavFlowSensorResource)
				config.PressureResource = DirectCast(pressureModule, NeuronChipVavPressureModuleResource)
				config.UIPlatform = Me
				config.ShowDialog()
			End Using
		End Sub

		''' <summary>
		''' Opens the mode editor for variables and hardware points. The block's runtime type
		''' determines its index, its IModifyValue resource and the concrete Neuron Chip resource
		''' type handed to the editor. After OK, the resource notifies that its value changed.
		''' Errors are shown in a message box.
		''' </summary>
		Private Sub OnSetMode(ByVal action As ObjectActionInfo, ByVal obj As Object)
			Dim index As Integer
			Dim field As IModifyValue = Nothing
			Dim resourceType As Type = Nothing

			Using editor As ModeEditor = New ModeEditor
				Select Case (True)
					Case TypeOf obj Is VariableEnum
						index = DirectCast(obj, VariableEnum).Index
						field = CType(DirectCast(obj, VariableEnum).IndexProperty.Resource, IModifyValue)
						resourceType = GetType(NeuronChipVariableEnum)
					Case TypeOf obj Is VariableNumeric
						index = DirectCast(obj, VariableNumeric).Index
						field = CType(DirectCast(obj, VariableNumeric).IndexProperty.Resource, IModifyValue)
						resourceType = GetType(NeuronChipVariableNumeric)
					Case TypeOf obj Is HardwareInput
						index = DirectCast(obj, HardwareInput).Index
						field = CType(DirectCast(obj, HardwareInput).IndexProperty.Resource, IModifyValue)
						resourceType = GetType(NeuronChipHardwareInput)
					Case TypeOf obj Is HardwareOutput
						index = DirectCast(obj, HardwareOutput).Index
						field = CType(DirectCast(obj, HardwareOutput).IndexProperty.Resource, IModifyValue)
						resourceType = GetType(NeuronChipHardwareOutput)

				End Select

				editor.ResourceName = obj.Name
				editor.ResourceType = resourceType
				' The field is cast back to ResourceUsageInfo only to read its display format.
				' This relies on the resource implementing both IModifyValue and
				' ResourceUsageInfo.
				editor.ResourceFormat = DirectCast(field, ResourceUsageInfo).ResourceFormat
				editor.ResourceIndex = index
				editor.Application = Application
				editor.Field = field

                Try
                    editor.ShowDialog()
                    If editor.DialogResult = Windows.Forms.DialogResult.OK Then
                        field.NotifyValueChanged()
                    End If
                Catch ex As Exception
                    MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
			End Using
		End Sub

		''' <summary>
		''' Sends a Read explicit message with code NmObjectDefault to the device. The four-byte
		''' payload carries the persistent value's index in its first byte followed by three zero
		''' bytes. For example, index 2 gives {2, 0, 0, 0}.
		''' </summary>
		Private Sub OnResetPersistentValue(ByVal action As ObjectActionInfo, ByVal obj As Object)
			Dim persistent As IPersistentValue = DirectCast(obj, IPersistentValue)

			Dim message As New ExplicitMessage(ExplicitMessageType.Read, ExplicitMessageCode.NmObjectDefault)

            ' The index must fit in a byte (0 to 255). Otherwise CByte throws OverflowException
            ' here, before the Try is entered.
            message.Data = {CByte(persistent.PersistentValueIndex), 0, 0, 0}

            Try
                ' Send failures are shown with the exception text on a new line inside the general
                ' error message, rather than propagating.
                DirectCast(Application.DevicePlatform.Device, LonDevice).SendMessage(message)
            Catch ex As Exception
                MessageBox.Show(String.Format(UI_Strings.General_RequestedOperationErrorOccured, Environment.NewLine & ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
		End Sub

		''' <summary>
		''' The reset is offered only for values that persist, and only while a debug session is
		''' active.
		''' </summary>
		Private Function OnQueryResetPersistentValue(ByVal action As ObjectActionInfo, ByVal obj As Object) As Boolean
			Return DirectCast(obj, IPersistentValue).Persist AndAlso Application.DebugActive
		End Function

		''' <summary>
		''' Synchronize Bindings is offered only while the device is online and the platform reports
		''' that the input at this index can do fan-in. Offline, it is always hidden.
		''' </summary>
		Private Function IsRegisterSynchronizeBindings(ByVal action As ObjectActionInfo, ByVal obj As Object) As Boolean
			Dim nvi As NetworkVariableInput = DirectCast(obj, NetworkVariableInput)

			If Application.DevicePlatform.DeviceIsOnline Then
				Return DirectCast(Application.DevicePlatform, NeuronChipPlatform).CanResourceDoFanIn(GetType(NeuronChipNetworkVariableInput), nvi.Index)
			End If

			Return False
		End Function

		''' <summary>
		''' Checks only that a platform and a device object exist, not that the device is online.
		''' When asked, it shows the must-connect message before returning False.
		''' </summary>
		Private Function IsDeviceConnected(ByVal displayMessage As Boolean) As Boolean
			If Application.DevicePlatform Is Nothing OrElse Application.DevicePlatform.Device Is Nothing Then
				If displayMessage Then MessageBox.Show(UI_Strings.General_MustConnectToDevice, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Return False
			End If

			Return True
		End Function

		''' <summary>
		''' Refreshes the project information from the device only when it is online. The dialog is
		''' shown either way, using whatever information the platform already holds.
		''' </summary>
		Public Overrides Sub DisplayDeviceInformation()
			If Application.DevicePlatform.DeviceIsOnline Then
				DirectCast(Application.DevicePlatform, NeuronChipPlatform).ProjectInformation.ReadFromDevice()
			End If

			Using dialog As DeviceInformation = New DeviceInformation()
				dialog.Platform = Me.Application.DevicePlatform
				dialog.ShowDialog()
			End Using
		End Sub

#End Region

#Region "Default Xml Content"

		''' <summary>
		''' Reads the default toolbox XML from a resource embedded in the executing assembly, named
		''' from GplApplication's namespace plus ".NeuronChipDefaultToolbox.xml". If that resource
		''' is absent, GetManifestResourceStream returns Nothing and the StreamReader constructor
		''' throws ArgumentNullException.
		''' </summary>
		Public Overrides Function GetDefaultToolboxXml() As String
			Dim result As String

			Using resourceStream As Stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(GetType(GplApplication).Namespace & ".NeuronChipDefaultToolbox.xml")

				Using reader As StreamReader = New StreamReader(resourceStream)
					result = reader.ReadToEnd
				End Using
			End Using

			Return result
		End Function

#End Region

	End Class

End Namespace
