' Extends the BACnet IP schedule resource for the IP2 platform and routes the identity-key,
' configuration-id, format-parameter and request members to helpers called on Me. Each read of
' XmlConfiguration first tries to fill an empty value with a per-index default from the platform's
' schedule transform service. GetSchedulerDeviceConfiguration converts that XML to device JSON and
' also passes along the IP2 calendar resources held by the resource manager, so schedule output is
' built with the calendars at hand. The runtime object and the binding URI use the same
' "WriteBacnet" request name.
Imports System
Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.Common
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.Vtypes.Complex
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Shared.Identity
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Options
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization

Namespace Configuration.IP2
	<Serializable()>
	<PlatformInheritedSurrogate()>
	<IP2DevicePackageRequirement("com.braretix.dcaf.bacnet")>
	<ResourceBlockInfo(GetType(Shapes.Blocks.IP2.IP2BacnetSchedule))>
	<PlatformResource(GetType(Platforms.IP2.IP2Platform))>
	<ObjectJsonWriter(GetType(IP2ScheduleResourceGfxJsonWriter))>
	<ChangeDetectionEligible(False)>
	Public Class IP2BacnetScheduleResource
		Inherits BacnetIPScheduleResource
		Implements IIP2Resource, IObjectPropertyContainerIdentityKeyDriven
		Implements IIP2RuntimeObjectsProvider, IIP2BindingUriProvider

		Public Sub New(index As Integer)
			MyBase.New(index)
		End Sub

		Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Returns the base value unchanged, so its only effect is the IdentityKeyRelatedProperty
		''' attribute, which counts the object name as part of the identity key.
		''' </summary>
		<IdentityKeyRelatedProperty(True)>
		Public Overrides ReadOnly Property ObjectName() As ReflectionMemberProperty(Of String)
			Get
				Return MyBase.ObjectName
			End Get
		End Property

		''' <summary>
		''' Uses the name of BacnetIPObjectResource rather than this type's name, so schedules and
		''' IP2 calendars fall in one identity family.
		''' </summary>
		Public ReadOnly Property IdentityFamily As String Implements IIdentityKeyDriven.IdentityFamily
			Get
				Return GetType(BacnetIPObjectResource).Name
			End Get
		End Property

		Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
			Get
				Return Me.GetComponentFormatParameters()
			End Get
		End Property

		Private ReadOnly Property Id As String Implements Synchronization.IGfxConfigurableObject.Id
			Get
				Return Me.GetResourceConfigurationId()
			End Get
		End Property

		Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
			Get
				Return m_ConfigurationDataHandler
			End Get
		End Property

		''' <summary>
		''' The field is declared after the property that returns it, which does not matter in VB.
		''' As a field initializer it runs in both constructors, so a deserialized schedule also
		''' gets a fresh handler despite NonSerialized.
		''' </summary>
		<NonSerialized()>
		Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2ScheduleGfxConfigurationAnalyzer)(Me)

		Private Function GetKey() As String Implements IIdentityKeyProvider.GetKey
			Return Me.GetResourceIdentityKey()
		End Function

		Private Sub ValidateKey() Implements IIdentityKeyDriven.ValidateKey
			Me.ValidateResourceIdentityKey()
		End Sub

		Private Function GetKeySiblings() As List(Of IIdentityKeyDriven) Implements IIdentityKeyDriven.GetKeySiblings
			Return Me.GetResourceIdentityKeySiblings()
		End Function

		<System.ComponentModel.Browsable(False)>
		Public Overrides ReadOnly Property Tags As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))
			Get
				Return MyBase.Tags
			End Get
		End Property

		Private Function GetKeyRelatedProperties() As List(Of ObjectProperty) Implements IObjectPropertyContainerIdentityKeyDriven.GetKeyRelatedProperties
			Return Me.GetResourceIdentityKeyRelatedProperties()
		End Function

		''' <summary>
		''' Try to initialize the default schedule xml configuration.
		''' </summary>
		''' <returns>True if succedded to initialize the default configuration, False if failed to load the default configuration.</returns>
		Private Function TryInitialyzeDefaultSchedulerConfiguration(prop As StringProperty) As Boolean
			' Existing text is kept and counts as success. An empty value or a Nothing property
			' continues to the default.
			If Not String.IsNullOrEmpty(prop?.Value) Then
				Return True
			End If

			' Without a platform or a schedule transform service, nothing is written and False is
			' returned, so the configuration stays empty and GetSchedulerDeviceConfiguration
			' yields String.Empty.
			Dim scheduleTransformService = Me.DevicePlatform?.GetService(Of IScheduleXmlDatabaseTransformService)
			If scheduleTransformService Is Nothing Then
				Return False
			End If

			' The default depends on Index and is saved immediately, so the next read returns at
			' the first check. Any failure while loading or saving becomes False.
			Try
				prop.Value = scheduleTransformService.GetDefaultScheduleXml(Index)
				prop.Save()
			Catch ex As Exception
				' Failed to load the schedule, do not initialize with any config
				Return False
			End Try

			Return True
		End Function

		Public Overrides Function GetSchedulerDeviceConfiguration() As String
			' This read goes through the overriding getter, so an empty value gets its default
			' before this check.
			If String.IsNullOrEmpty(Me.XmlConfiguration.Value) Then
				Return String.Empty
			End If

			Dim scheduleTransformService = Me.DevicePlatform?.GetService(Of IScheduleXmlDatabaseTransformService)
			If scheduleTransformService Is Nothing Then
				Return String.Empty
			End If

			Try
				' Along with the XML, the transform receives the IP2BacnetCalendarResource
				' resources from the resource manager, with the True flag passed as is.
				Return scheduleTransformService.TransformScheduleXmlToDeviceJson(Me.XmlConfiguration.Value, Me.ResourceManager.GetResources(GetType(IP2BacnetCalendarResource), True))
			Catch ex As Exception
				' The inner exception is kept. The number shown is Index + 1, so the schedule at
				' Index 2 is reported as schedule 3.
				Throw New InvalidConfigurationException(String.Format("There are some errors in the configuration of the schedule {0} that prevent sending it to the controller.", Me.Index + 1), ex)
			End Try
		End Function

		Public Overrides ReadOnly Property XmlConfiguration As StringProperty
			Get
				Dim xmlConfigurationProperty As StringProperty = MyBase.XmlConfiguration
				' The Boolean result is ignored, and the same base property object is returned
				' either way.
				TryInitialyzeDefaultSchedulerConfiguration(xmlConfigurationProperty)

				Return xmlConfigurationProperty
			End Get
		End Property

		Public Overrides Function GetTrendLogRecords() As List(Of ITrendLogRecord)
			' DirectCast passes Nothing through, ?. then yields Nothing, and If substitutes an
			' empty list, so callers never get Nothing. A trend log resource of another type makes
			' the cast throw.
			Return If(DirectCast(Me.GetTrendLogResource(), BacnetIPObjectResource)?.GetTrendLogRecords(), New List(Of ITrendLogRecord)())
		End Function

		Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
			' The list holds zero or one request and never a Nothing entry. The read and delete
			' members below follow the same pattern.
			Dim writeRequests As New List(Of IP2ConfigurationRequest)()
			Dim configurationRequest = Me.CreateDeviceConfigurationWriteRequest()

			If configurationRequest IsNot Nothing Then
				writeRequests.Add(configurationRequest)
			End If

			Return writeRequests
		End Function

		Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
			Dim writeRequests As New List(Of IP2ConfigurationRequest)()
			Dim configurationRequest = Me.CreateDeviceConfigurationReadRequest()

			If configurationRequest IsNot Nothing Then
				writeRequests.Add(configurationRequest)
			End If

			Return writeRequests
		End Function

		Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
			Dim deleteRequests As New List(Of IP2ConfigurationRequest)()
			Dim configurationRequest = Me.CreateDeviceConfigurationDeleteRequest()

			If (configurationRequest IsNot Nothing) Then
				deleteRequests.Add(configurationRequest)
			End If

			Return deleteRequests
		End Function

		Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
			' Exposes exactly one Schedule runtime object, built from the "WriteBacnet" request.
			' It matches the name in GetBindingAbsoluteUri, so the two must change together.
			Return New IP2RuntimeObjectCollection({Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.Schedule, "WriteBacnet")})
		End Function

		Private Function GetBindingAbsoluteUri() As String Implements IIP2BindingUriProvider.GetBindingAbsoluteUri
			Return Me.GetComponentRequestAbsoluteUri("WriteBacnet")
		End Function
	End Class
End Namespace
