' Base for BACnet resources that each stand for one BACnet object on the device. Subclasses supply
' the name, type and visibility properties and the object kind, and this class builds the object
' identifier from that kind and the resource index. Name and ObjectName are kept in step in both
' directions, with a flag that stops the two handlers from triggering each other. Gaining the
' first user makes the object visible and pushes configuration; losing the last user hides it.
' Present values are read through IBacnetService. Deleting queues a device-side delete task,
' except for calendar and notification-class resources.
Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Configuration.Bacnet
	<Serializable()> _
	Public MustInherit Class BacnetObjectResource
		Inherits BacnetResource
		Implements IPresentValueHolder
		Implements IPointInfoProvider
		Implements IBacnetObjectResource

#Region "Properties"

#Region "ReadOnly"

		''' <summary>
		''' BACnet Object name
		''' </summary>
		Public MustOverride ReadOnly Property ObjectName() As Braretix.Gpl.Model.Configuration.StringProperty

		Public MustOverride ReadOnly Property [ObjectType]() As Braretix.Gpl.Model.Configuration.ScalarProperty

		Public MustOverride ReadOnly Property Visible() As Braretix.Gpl.Model.Configuration.BooleanProperty

		''' <summary>
		''' All three IBacnetObjectResource members derive from GetObjectIdentifier, so an override
		''' there changes them too.
		''' </summary>
		Private ReadOnly Property IBacnetObjectResource_ObjectType() As Braretix.Network.Data.Bacnet.ObjectType Implements IBacnetObjectResource.ObjectType
			Get
				Return Me.GetObjectIdentifier().ObjectType
			End Get
		End Property

		Private ReadOnly Property IBacnetObjectResource_ObjectInstance() As Integer Implements IBacnetObjectResource.ObjectInstance
			Get
				Return Me.GetObjectIdentifier().InstanceId
			End Get
		End Property

		''' <summary>
		''' Returns a one-element array holding only the identifier's own object type.
		''' </summary>
		Private ReadOnly Property IBacnetObjectResource_ConfigurableObjectTypes() As Braretix.Network.Data.Bacnet.ObjectType() Implements IBacnetObjectResource.ConfigurableObjectTypes
			Get
				Return {Me.GetObjectIdentifier().ObjectType}
			End Get
		End Property

#End Region

#Region "Non Serialized"

		REM Checks if the name of the resource was modified as part of an operation. Allows to prevent a loop.
		<NonSerialized()>
		Private m_ModifyingName As Boolean

		''' <summary>
		''' When False, neither direction of the Name and ObjectName synchronisation runs.
		''' </summary>
		<NonSerialized()>
		Private m_AutomaticRename As Boolean = True

		''' <summary>
		''' Set only in SetObjectData, from the legacy "ForceVisibility" entry when one is present.
		''' </summary>
		<NonSerialized()>
		Private m_DeprecatedVisibility As DeprecatedVisibility

#End Region

#Region "Methods"

		Public MustOverride Function GetObjectType() As BacnetObjectType

#End Region

#End Region

#Region "Constructor"

		Public Sub New(ByVal index As Integer)
			MyBase.New(index)
		End Sub

		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

#End Region

#Region "Serialization"

		<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
		Public ReadOnly Property DeprecatedVisibility As DeprecatedVisibility
			Get
				Return m_DeprecatedVisibility
			End Get
		End Property

		Public Property AutomaticRename As Boolean
			Get
				Return m_AutomaticRename
			End Get
			Set(value As Boolean)
				m_AutomaticRename = value
			End Set
		End Property

		Protected Overrides Sub SetObjectData(info As System.Runtime.Serialization.SerializationInfo)
			MyBase.SetObjectData(info)

			'Forces the visibility to be true or false
			m_DeprecatedVisibility = DeprecatedVisibility.None
			Dim oldShouldBeVisible As Boolean
			' If the legacy entry exists, True is cast to enum value 1 and False to 0; otherwise
			' the value stays None.
			If Braretix.Shared.Serialization.SerializationTools.TryGetElementInSerializationInfo(info, "ForceVisibility", oldShouldBeVisible) Then
				m_DeprecatedVisibility = CType(If(oldShouldBeVisible, 1, 0), DeprecatedVisibility)
			End If
		End Sub

#End Region

#Region "Resource"

		'Resource Configuration Property setup
		Public Overrides Sub CopyTo(ByVal resource As ConfigurableResource)
			MyBase.CopyTo(resource)
		End Sub

		Protected Overrides Sub WriteDataPropertyToStream(ByVal stream As System.IO.MemoryStream, ByVal prop As Braretix.Gpl.Model.Configuration.ResourceProperty)
			REM When in inactive state, we want this to be a hidden object (virtual resource with index of -1)
			If prop Is Me.ObjectType Then
				' An index of -1 marks an inactive, virtual resource, so the object type is
				' written as Hidden. The value is saved before the base class streams it.
				If (Me.Index = -1) Then
					prop.Value = BacnetObjectType.Hidden
				Else
					prop.Value = Me.GetObjectType()
				End If
				prop.Save()
			End If
			MyBase.WriteDataPropertyToStream(stream, prop)
		End Sub

#End Region

		''' <summary>
		''' Binary maps to BinaryValue, MultiState to MultiStateValue, and every other kind to
		''' AnalogValue. The instance is Index + 1, so a multi-state resource at index 0 becomes
		''' MultiStateValue instance 1.
		''' </summary>
		Public Overridable Function GetObjectIdentifier() As Braretix.Network.Data.Bacnet.ObjectIdentifier Implements IBacnetObjectResource.GetObjectIdentifier
			Dim result As Network.Data.Bacnet.ObjectIdentifier
			Select Case Me.GetObjectType
				Case BacnetObjectType.Binary
					result = New Network.Data.Bacnet.ObjectIdentifier(Network.Data.Bacnet.ObjectType.BinaryValue, Me.Index + 1)
				Case BacnetObjectType.MultiState
					result = New Network.Data.Bacnet.ObjectIdentifier(Network.Data.Bacnet.ObjectType.MultiStateValue, Me.Index + 1)
				Case Else
					result = New Network.Data.Bacnet.ObjectIdentifier(Network.Data.Bacnet.ObjectType.AnalogValue, Me.Index + 1)
			End Select
			Return result
		End Function

		Public Overridable Function HasPriorityTable() As Boolean
			Return False
		End Function

		''' <summary>
		''' After a successful write, the device object list is rebuilt through the shared
		''' BacnetResource helper.
		''' </summary>
		Protected Overrides Sub OnSuccessfulConfigurationWrite(platform As Platforms.Platform)
			Me.RefreshDeviceObjectListUponConfigurationWrite(platform)
		End Sub

		Protected Overrides Sub OnFirstUserAdded(user As ResourceUserInfo)
			MyBase.OnFirstUserAdded(user)

			Me.Visible.Value = True
			Me.Visible.Save()

			' Configures the device asynchronously only when a project and platform exist and no
			' platform change is under way; otherwise it only saves locally.
			If Me.Project IsNot Nothing AndAlso Me.DevicePlatform IsNot Nothing AndAlso Not Me.Project.ChangingDevicePlatform Then
				Me.ConfigureDeviceAsync(Me.DevicePlatform)
			Else
				Me.Save()
			End If

		End Sub

		Protected Overrides Sub OnLastUserRemoved(user As ResourceUserInfo)
			MyBase.OnLastUserRemoved(user)

			Me.Visible.Value = False
			' Losing the last user hides the object and saves it, but starts no device
			' configuration here.
			Me.Save()
		End Sub

		Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
			MyBase.OnResourcePropertyChanged(e)

			' m_ModifyingName stops a loop: setting Name raises OnPropertyChanged, which would
			' otherwise write ObjectName back. Both directions are skipped during an intermediate
			' renumbering step.
			If Not m_ModifyingName AndAlso m_AutomaticRename AndAlso e.Property Is Me.ObjectName AndAlso Me.ResourceRenumberStatus <> ResourceRenumberStatus.IntermediateStep Then
				m_ModifyingName = True
				Me.Name = Me.ObjectName.Value
				m_ModifyingName = False
			End If
		End Sub

		Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
			MyBase.OnPropertyChanged(e)

			If Not m_ModifyingName AndAlso m_AutomaticRename AndAlso e.PropertyName = "Name" AndAlso Me.ResourceRenumberStatus <> ResourceRenumberStatus.IntermediateStep Then
				m_ModifyingName = True
				' Saves and reconfigures the device only when the assignment actually changed
				' ObjectName.
				Me.ObjectName.Value = Me.Name
				If Me.ObjectName.HasChanged() Then
					Me.ObjectName.Save()
					If Me.DevicePlatform IsNot Nothing Then
						Me.ConfigureDeviceAsync(Me.DevicePlatform)
					End If
				End If
				m_ModifyingName = False
			End If
		End Sub

		REM Virtual Default read for PresentValue
		Protected Overridable Function IPresentValueHolder_GetValue() As Object
			' The default reads PresentValue from the device as a Single; subclasses can override
			' this to read another type.
			Return Me.DevicePlatform.Device.GetService(Of Network.Data.Bacnet.Services.IBacnetService).ReadObjectProperty(Me.GetObjectIdentifier, Network.Data.Bacnet.PropertyIdentifier.PresentValue, GetType(Single))
		End Function

		REM Implements PresentValueHolder Methods
		Private Function GetValue() As Object Implements IPresentValueHolder.GetValue
			Return Me.IPresentValueHolder_GetValue()
		End Function

		REM Get the sting representation of the formatted value
		Private Function GetFormattedValue() As String Implements IPresentValueHolder.GetFormattedValue
			' The object result is converted to Single. Without a ResourceFormat, the raw number
			' is converted to text unformatted.
			Dim rawValue As Single = Me.IPresentValueHolder_GetValue()
			Dim formattedText As String
			If Me.ResourceFormat IsNot Nothing Then
				formattedText = Me.ResourceFormat.GetFormattedText(rawValue, Me.Project)
			Else
				formattedText = rawValue
			End If

			Return formattedText
		End Function

		REM Virtual Default read for Format
		Protected Overridable Function IPresentValueHolder_GetFormat() As Shapes.Blocks.PortFormat
			Return Me.ResourceFormat
		End Function

		REM Retrieve Present Value Format
		Private Function GetFormat() As Shapes.Blocks.PortFormat Implements IPresentValueHolder.GetFormat
			Return Me.IPresentValueHolder_GetFormat()
		End Function

		REM Get point information
		Public Function GetPointInformation() As PointInfo Implements IPointInfoProvider.GetPointInformation
			Dim objId = Me.GetObjectIdentifier()
			' Spaces are removed from the display name before it is passed as the point type
			' label.
			Return New PointInfo(ResourceManager.GetResourceDisplayName(Me.GetType()).Replace(" ", ""), Me.Name, objId.ObjectType, Me.Index, objId.InstanceId)
		End Function

		Public Overrides Sub Delete()

#Region "Delete Device Object"

			'Delete device resource
			If Not TypeOf Me Is BacnetCalendarResource AndAlso Not TypeOf Me Is BacnetNotificationClassResource Then
				' Calendar and notification-class resources skip the device-side delete; the local
				' delete still runs.
				Me.DeleteDeviceResourceAsync(Me.DevicePlatform)
			End If

#End Region

			MyBase.Delete()
		End Sub

		Public Overrides Function DeleteDeviceResourceAsync(platform As Platforms.Platform) As DeleteResourceTask
			' Returns Nothing when the type is unsupported or the index is negative or past the
			' device maximum.
			If IsResourceSupportedInDevice(Me) Then
				Return Me.AddDeleteObjectResourceTask(platform, Me)
			End If
			Return Nothing
		End Function
	End Class

End Namespace
