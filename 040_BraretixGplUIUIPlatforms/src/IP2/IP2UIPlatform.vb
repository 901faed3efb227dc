' Adapts the shared IP UI platform to IP2 devices by supplying IP2 versions of the object tree
' displayer, resource configuration manager, control-variable viewer, toolbox and device
' information dialog. On each project change it gets the project's global change-detection manager
' and binds a status control to the "Extra1" status bar panel. When there is no project, it
' removes and disposes that control. Several overrides redirect base actions to IP2 behaviour.
' Persistent value resets go through the device's REST service. Internal variable writes decode a
' byte payload into a control-variable resource update.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Platforms.IP2.Rest
Imports Braretix.Scheduler
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Shared.Configuration

Namespace IP2

	<SupportsDevicePlatformType(GetType(IP2Platform))>
	Public Class IP2UIPlatform
		Inherits IPUIPlatform

		Sub New( application As GplApplication )
			MyBase.New( application )

		End Sub

		''' <summary>
		''' The base handling runs first. Change detection then follows the new project, and the
		''' null-conditional access passes Nothing when there is no new project, which removes the
		''' status control.
		''' </summary>
		Protected Overrides Sub OnProjectChanged(sender As Object, e As ProjectChangedEventArgs)
			MyBase.OnProjectChanged(sender, e)
			SetupChangeDetection(e.NewProject?.Project)
		End Sub

		Private Sub SetupChangeDetection(project As Model.Project)
			If project IsNot Nothing Then
				' The manager is shared for the project, so the same instance drives both the
				' optional auto-check and the status control.
				Dim projectManager = IP2ChangeDetectionManager.GetOrCreateGlobalInstance(project)

				Dim config = ConfigurationTools.GetSection(Of ChangeDetectionConfigurationSection)()
				If config.AutoCheckAtProjectLoad Then
					' Detection is requested at load only when the configuration asks for it and
					' the device is online; otherwise the control is still shown.
					If project.DevicePlatform.DeviceIsOnline Then
						projectManager.RequestDetection()
					End If
				End If

				AddChangeDetectionToStatusBar( projectManager )

			Else
				RemoveChangeDetectionFromToStatusBar()
			End If
		End Sub

		Private Sub AddChangeDetectionToStatusBar( manager As IP2ChangeDetectionManager )
			' Any existing control in the panel is disposed first, so a new project never leaves
			' an older control bound to the same panel.
			RemoveChangeDetectionFromToStatusBar()

			Dim control = New ChangeDetectionStatus()
			control.Application = Application
			control.ChangeDetectionManager = manager
			' RemoveChangeDetectionFromToStatusBar finds this control again through the panel's
			' Control property.
			control.Panel = Application.StatusBar.Panels( "Extra1" )
			control.Panel.Visible = True
		End Sub

		Private Sub RemoveChangeDetectionFromToStatusBar()

			' TryCast yields Nothing when the panel holds no control or a control of another type,
			' and in that case nothing is removed.
			Dim control = TryCast(
				Application.StatusBar.Panels( "Extra1" ).Control,
				ChangeDetectionStatus
			)
			If control IsNot Nothing Then
				control.Visible = False
				control.Panel.Visible = False
				' The panel is hidden and its reference cleared before Dispose, leaving the panel
				' unbound.
				control.Panel = Nothing

				control.Dispose()

			End If
		End Sub

		Protected Overrides Function CreateObjectTreeDisplayer() As CommonObjectTreeDisplayer
			Return New IP2ObjectTreeDisplayer
		End Function

		Protected Overrides Sub CreateObjectActions()


			MyBase.CreateObjectActions()

			Dim definitions = IP2InternalSensorsManager.GetSupportedDefintitions(
				TryCast(Me.Application.DevicePlatform, IP2Platform)
			)

			' The Configure... action is registered only when more than one sensor definition is
			' supported. A Nothing list makes the comparison Nothing, which If treats as False.
			If definitions?.Count > 1 Then
				'Second menu allows to configure object 
				Dim categoryConfig As New ShapeActionInfo( "Configure...", Nothing, AddressOf Me.OnConfigureResource, String.Empty, 500 )
				Me.RegisterObjectAction( Me.ResolveSurrogateType(Of IP2InternalSensors)(), categoryConfig )
			End If

		End Sub


		Public Overrides Sub DisplayDeviceInformation()


			' The CType throws if the current platform is not an IP2Platform, and the Using block
			' disposes the modal dialog once it closes.
			Using dialog As New IP2DeviceInformation()
				dialog.Platform = CType( Application.DevicePlatform, IP2Platform )
				dialog.ShowDialog()
			End Using

		End Sub

		Protected Overrides Function CreateResourceConfigurationManager() As IPResourceConfigurationManager
			Return New IP2ResourceConfigurationManager( Me.Application )
		End Function


		Public Overrides Function GetDefaultToolboxXml() As String

			' The resource name is GplApplication's namespace plus ".IP2DefaultToolbox.xml". If no
			' such resource is embedded, the stream is Nothing and the StreamReader constructor
			' throws.
			Using stream As IO.Stream = Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream( GetType( GplApplication ).Namespace & ".IP2DefaultToolbox.xml" )
				Using reader As New IO.StreamReader( stream )
					Return reader.ReadToEnd()
				End Using
			End Using
		End Function

		Protected Overrides Sub RegisterSpecificResourceViewers()
			MyBase.RegisterSpecificResourceViewers()

		End Sub

		Protected Overrides Sub RegisterInternalVariablesViewer()
			Dim internalVariablesViewer As New BacnetIPDynamicResourceViewer()
			internalVariablesViewer.SetViewerName( "Control Variables" )
			internalVariablesViewer.SupportedResourceTypes.Add( GetType( IP2ControlNumericVariableResource ) )
			' The context item pairs a query handler with the action handler for setting a control
			' variable's value.
			internalVariablesViewer.AddContextMenuItem( "SetValue",
																	   "Set Value...",
																	   1, True, True,
																	   AddressOf OnInternalVariableSetValueOnViewer,
																	   AddressOf OnQueryInternalVariableSetValueOnViewer )

			internalVariablesViewer.ColumnsCreationMode = DynamicResourceViewGridColumnsCreationMode.Custom
			internalVariablesViewer.RefreshHandler = New IP2DynamicResourceViewGridControlVariableRefreshHandler()

			' This resource with index -1 is built only to obtain its Persist property for the
			' Persist column.
			Dim ir = New IP2ControlNumericVariableResource( -1 )
			internalVariablesViewer.AddResourceViewGridColumnForProperties( New ObjectProperty() { ir.Persist } )
			internalVariablesViewer.AddNetworkAccessColumn( "Value", "Value" )

			internalVariablesViewer.ResourceGridColumns.Add( New FormatGridColumn( "Format",
																			internalVariablesViewer ) )
			RegisterResourceViewer( internalVariablesViewer )
		End Sub

		Protected Overrides Function FirmwareUpgradePath() As String
			Return "#/settings/packages"
		End Function

		Protected Overrides Sub RegisterInternalVariableLinkToMenuTool()
			MyBase.RegisterLinkToMenuTool(
				"InternalVariable",
				"Control Variable",
				True,
				5,
				LinkToMenuDisplayMode.FirstLevelOnly,
				Shape.GetBlockImage( "VariableNumeric" ),
				AddressOf Me.OnLinkToInternalVariable
			)


		End Sub

		Public Overrides Sub BuildScheduleOrCalendar(resource As AdvancedConfigurableResource)

			' The builder receives all schedule and calendar resources, including the flag passed
			' as True, before one of them is configured, and Clear runs afterwards.
			Dim builder As New ScheduleCalendarObjectsManager( Me.Application.DevicePlatform.Device )

			builder.SetScheduleCalendarResource( Me.Application.ProjectManager.Project.ResourceManager.GetResources( Me.ResolveSurrogateType(Of IP2BacnetScheduleResource)(), True ) )
			builder.SetScheduleCalendarResource( Me.Application.ProjectManager.Project.ResourceManager.GetResources( Me.ResolveSurrogateType(Of IP2BacnetCalendarResource)(), True ) )

			' Any resource that is not a BacnetIPScheduleResource is configured as a calendar;
			' both branches use resource.Index.
			If TypeOf (resource) Is BacnetIPScheduleResource Then
				builder.ConfigureSchedule( resource.Index )
			Else
				builder.ConfigureCalendar( resource.Index )
			End If

			builder.Clear()

		End Sub


		Protected Overrides Function OnQueryResetPersistentValue( action As ObjectActionInfo, obj As Object ) As Boolean

			' Timers and control numeric variables never offer the reset action, and all other
			' objects use the base rule.
			If TypeOf obj Is IP2Timer OrElse TypeOf obj Is IP2ControlNumericVariable Then Return False

			Return MyBase.OnQueryResetPersistentValue( action, obj )
		End Function

		Protected Overrides Sub OnResetPersistentValue( action As ObjectActionInfo, obj As Object )
			Dim persistentValue = CType( obj, IPersistentValue )

			' The device must be an INetworkObject exposing RestGfxService. The reset is sent with
			' first argument 1 and the object's persistent value index.
			Dim restService = CType( Me.Application.DevicePlatform.Device, INetworkObject ).GetService( Of RestGfxService )()
			restService.ResetPersistentValue(1, persistentValue.PersistentValueIndex )
		End Sub

		Protected Overrides Sub WriteInternalVariable( data As Byte() )
			' The index is a little-endian Int32 at offset 1 and the value a little-endian Single
			' at offset 7, so data needs at least 11 bytes. For example, bytes 1 to 4 of 05 00 00
			' 00 give index 5.
			Dim index = Braretix.[Shared].Tools.BinaryConverter.ToInt32( data, 1, Braretix.[Shared].Tools.Endianness.Little )
			Dim value = Braretix.[Shared].Tools.BinaryConverter.ToSingle( data, 7, Braretix.[Shared].Tools.Endianness.Little )

			' CType throws if the lookup returns another type, and a Nothing result fails at
			' SetPresentValue.
			Dim resourceInfo = CType( Me.Application.ProjectManager.Project.ResourceManager.GetResourceInfo( GetType( IP2ControlNumericVariableResource ), index, True ), IP2ControlNumericVariableResource )
			resourceInfo.SetPresentValue( value )


		End Sub

		Protected Overrides Function IsRightResourceType( index As ModuleObjectCommandGroup, obj As Object ) As Boolean

			' Only DiagnosticModule maps to the IP2 multi-sensor resource, and every other group
			' keeps the base mapping.
			Select Case index
				Case ModuleObjectCommandGroup.DiagnosticModule
					Return Me.IsRightResourceType(Of IP2MultiSensorResource)(obj)

				Case Else
					Return MyBase.IsRightResourceType( index, obj )
			End Select
		End Function

		Protected Overrides Function GetGroupBlockType( index As ModuleObjectCommandGroup ) As Type

			' This mirrors IsRightResourceType: DiagnosticModule uses the IP2MultiSensor block,
			' and other groups use the base type.
			Select Case index
				Case ModuleObjectCommandGroup.DiagnosticModule
					Return GetType(IP2MultiSensor)

				Case Else
					Return MyBase.GetGroupBlockType( index )
			End Select

		End Function

	End Class
End Namespace
