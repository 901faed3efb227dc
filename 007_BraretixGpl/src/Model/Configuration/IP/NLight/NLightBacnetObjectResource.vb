Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.NLight
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP.NLight
	''' <summary>
	''' Represents a nLight "bacnet object" resource.
	''' </summary>
	<Serializable()>
	<System.ComponentModel.Description("nLight Bacnet Object")>
	<DefaultResourceMode(ResourceMode.IPNetwork)>
	<ResourceConfigurationInfo("NLightBacnetObject")>
	<ResourceBlockInfo(GetType(Shapes.Blocks.IP.NLight.NLightDevice))>
	<ObjectXmlReader(GetType(NLightBacnetObjectResourceXmlReader))>
	Public MustInherit Class NLightBacnetObjectResource
		Inherits BacnetIPObjectResource
		Implements INLightFeatureResource

		' IMPORTANT:  These values control the min and max values for the
		' trend log index and instance values.  These were selected very
		' deliberately and should not be changed.
		' The index value must follow the formula
		' ( objectInstance * 1000 ) == trendLogIndex.  The instance value
		' needed to to encode the nlight object id into the trend log name
		' in the nlight device.
		Public Const MinTrendLogIndex As Integer = 1000000
		''' <summary>
		''' The range holds trend log indexes for object instances 1000 to 1999, for example
		''' instance 1500 gives 1500000.
		''' </summary>
		Public Const MaxTrendLogIndex As Integer = 1999999

		''' <summary>
		''' Returns the nLight feature that this BACnet object is implementing.
		''' </summary>
		Public MustOverride ReadOnly Property Feature As NLightFeature Implements INLightFeatureResource.Feature

		''' <summary>
		''' The tags are useless in this context
		''' </summary>
		<System.ComponentModel.Browsable(False)>
		Public Overrides ReadOnly Property Tags() As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))
			Get
				Return MyBase.Tags
			End Get
		End Property

		''' <summary>
		''' The BACnet object name is hidden because it is dynamically generated based on the profile name.
		''' </summary>
		<ReadOnlyProperty(True)>
		Public Overrides ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
			Get
				Return Me.Properties.Item(NameOf(BacnetIPObjectResource.ObjectName))
			End Get
		End Property

		''' <summary>
		''' Represents the shortened Bacnet object name.
		''' </summary>
		<System.ComponentModel.DisplayName("Short object name")>
		<ReadOnlyProperty(True)>
		<System.ComponentModel.Category("General")>
		<System.ComponentModel.Browsable(False)>
		<XmlVisible(False)>
		Public ReadOnly Property ShortObjectName As GenericProperty(Of String)
			Get
				Return Me.Properties.Item(NameOf(ShortObjectName))
			End Get
		End Property

		''' <summary>
		''' States whether we are in setup or simplified mode.  This is just a copy of the
		''' setting from the owning resource.
		''' </summary>
		<System.ComponentModel.Category("Configuration")>
		<System.ComponentModel.DefaultValue(NLightResourceConfigurationMode.Simplified)>
		<ReadOnlyProperty(True)>
		Public ReadOnly Property ModeProperty As GenericProperty(Of NLightResourceConfigurationMode) Implements INLightResource.ModeProperty
			Get
				' The key must match the name registered in InitializeProperties, as must
				' "InSyncStatus" below.
				Return Me.Properties.Item("Mode")
			End Get
		End Property

		''' <summary>
		''' The InSyncStatus property.
		''' </summary>
		<System.ComponentModel.Category("Configuration")>
		<System.ComponentModel.DisplayName("Status")>
		<ReadOnlyProperty(True)>
		<BindableProperty(False)>
		<XmlVisible(False)>
		<SerializableProperty(False)>
		<System.ComponentModel.DefaultValue(NLightConfigurationInSyncStatus.InSync)>
		Public ReadOnly Property InSyncStatusProperty As GenericProperty(Of NLightConfigurationInSyncStatus) Implements INLightResource.InSyncStatusProperty
			Get
				Return Me.Properties.Item("InSyncStatus")
			End Get
		End Property

		''' <summary>
		''' Represents the small string identification.
		''' </summary>
		<System.ComponentModel.DisplayName("Feature")>
		<ReadOnlyProperty(True)>
		<System.ComponentModel.Category("nLight Properties")>
		<XmlVisible(False)>
		<SerializableProperty(False)>
		<BindableProperty(False)>
		Public ReadOnly Property FeatureName As CustomGenericProperty(Of String)
			Get
				Return Me.Properties.Item(NameOf(FeatureName))
			End Get
		End Property

		''' <summary>
		''' Summarized identification string for this object.
		''' </summary>
		Public Overrides ReadOnly Property SummarizedObjectIdentification As String
			Get
				' Index is zero-based, so index 0 shows as "NO1".
				Return "NO" & Me.Index + 1
			End Get
		End Property

		''' <summary>
		''' Gets a reference to owning resource.
		''' </summary>
		Public ReadOnly Property OwningResource() As INLightResource
			Get
				Return m_OwningResource
			End Get
		End Property

		''' <summary>
		''' Being NonSerialized, this is Nothing after deserialization until a relation is added
		''' again. Being WithEvents, each assignment moves the ResourcePropertyChanged subscription
		''' to the new owner, and Nothing detaches it.
		''' </summary>
		<NonSerialized()> Private WithEvents m_OwningResource As IPResource

		''' <summary>
		''' Initializes a new instance of the <see cref="NLightBacnetObjectResource"/> class.
		''' </summary>
		''' <param name="index">The index of the resource.</param>
		Public Sub New(ByVal index As Integer)
			MyBase.New(index)
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="NLightBacnetObjectResource"/> class.
		''' </summary>
		''' <param name="info">The serialization information.</param>
		''' <param name="context">The streaming context.</param>
		Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Initializes the properties.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()

			Me.Properties.Add(New GenericProperty(Of String)(Me, NameOf(ShortObjectName)))
			Me.Properties.Add(New GenericProperty(Of NLightResourceConfigurationMode)(Me, "Mode"))
			Me.Properties.Add(New GenericProperty(Of NLightConfigurationInSyncStatus)(Me, "InSyncStatus"))
			Me.Properties.Add(New CustomGenericProperty(Of String)(Me, NameOf(FeatureName), AddressOf Me.GetFeatureAsString))
			Me.Properties.Add(New GenericProperty(Of BacnetIPAlarm)(Me, "Alarm", Nothing))

			Me.Description = String.Empty

			' The short name depends only on the feature. The profile name is added to ObjectName
			' alone, by the profile subclass.
			Me.ShortObjectName.FastSetValue(NLightFeatureHelper.ShortFormatFeature(Feature))

			Me.Save()
		End Sub

		Protected Overrides Sub NotifyRelationAdded(relation As ResourceRelationship)
			MyBase.NotifyRelationAdded(relation)

			' Any relation whose source is an INLightResource becomes the owner, replacing an
			' earlier one. Its mode is copied at once.
			If TypeOf relation.FromResource Is INLightResource Then
				m_OwningResource = DirectCast(relation.FromResource, IPResource)
				Me.RefreshMode()
			End If
		End Sub

		Protected Overrides Sub NotifyRelationRemoved(relation As ResourceRelationship)
			MyBase.NotifyRelationRemoved(relation)

			' Only removing the relation from the current owner clears it. Other relations leave
			' the owner and its event subscription in place.
			If relation.FromResource Is m_OwningResource Then
				m_OwningResource = Nothing
			End If
		End Sub


		Protected Overridable Sub OnOwningResourcePropertyChanged(sender As Object, e As ResourcePropertyChangedEventArgs) Handles m_OwningResource.ResourcePropertyChanged
			' Only mode changes are handled here. Subclasses override this to react to other owner
			' properties and must call the base.
			If e.RootEvent.Property Is Me.OwningResource.ModeProperty AndAlso e.RootEvent.ValueChanged Then
				Me.RefreshMode()
			End If
		End Sub

		''' <summary>
		''' Begins an update.
		''' </summary>
		Public Overrides Sub BeginUpdate()
			MyBase.BeginUpdate()

			' ShortObjectName is writable only between BeginUpdate and EndUpdate.
			Me.ShortObjectName.RemoveAttribute(Of ReadOnlyPropertyAttribute)()
		End Sub

		''' <summary>
		''' Ends an update.
		''' </summary>
		Public Overrides Sub EndUpdate()

			' This is restored before the base EndUpdate runs, so the property is read-only again
			' when the update completes.
			Me.ShortObjectName.AddAttribute(New ReadOnlyPropertyAttribute(True))

			MyBase.EndUpdate()
		End Sub

		Protected Overrides Sub PerformAutomaticNaming()

			' nLight objects don't need auto naming in their BACnet driver
		End Sub

		Private Sub RefreshMode()

			If Me.OwningResource IsNot Nothing Then
				' Mode is only a copy of the owner's. Without an owner it keeps its last value,
				' Simplified by default.
				Me.ModeProperty.FastSetValue(Me.OwningResource.ModeProperty.Value)
				Me.ModeProperty.Save()
			End If
		End Sub

		Public Overrides Function ConfigureDeviceAsync(platform As Platforms.Platform) As ConfigureDeviceTask
			Return Nothing
		End Function

		''' <summary>
		''' Gets a string describing the feature.
		''' </summary>
		Private Function GetFeatureAsString() As String
			Return NLightFeatureHelper.FormatFeature(Me.Feature)
		End Function


		''' <summary>
		''' Set the status of the object
		''' </summary>
		''' <param name="status">The new status</param>
		''' <remarks>This is used to have two states of resource. OutOfSync and InSync.</remarks>
		Public Sub SetInSyncStatus(status As NLightConfigurationInSyncStatus)
			' InSyncStatus is neither XML-visible nor serialized, so it is set here after each
			' read instead of being loaded.
			Me.InSyncStatusProperty.FastSetValue(status)
		End Sub
	End Class
End Namespace
