' Extends the BACnet IP timer resource for the IP2 platform and routes the identity-key,
' configuration-id, format-parameter and request members to helpers called on Me. It registers a
' GFX JSON reader next to the writer. Setup calls AssignPersistentResource after the base setup,
' while this class supplies Nothing from CreatePersistentResource and leaves persisted values
' untouched on reset. The runtime object and the binding URI use the same "Write" request name,
' not "WriteBacnet".
Imports System
Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.Common
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Shared.Identity
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Options
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Gpl.Model.Configuration

Namespace Configuration.IP2
	''' <summary>
	''' Unlike the IP2 calendar and schedule resources, this class sets no device package
	''' requirement and no change-detection attribute, and it registers an ObjectJsonReader.
	''' </summary>
	<Serializable()>
	<PlatformInheritedSurrogate()>
	<ResourceBlockInfo(GetType(Shapes.Blocks.IP2.IP2Timer))>
	<PlatformResource(GetType(Platforms.IP2.IP2Platform))>
	<ObjectJsonWriter(GetType(IP2TimerResourceGfxJsonWriter))>
	<ObjectJsonReader(GetType(IP2TimerResourceGfxJsonReader))>
	Public Class IP2TimerResource
		Inherits BacnetIPTimerResource
		Implements IIP2Resource, IObjectPropertyContainerIdentityKeyDriven
		Implements IIP2RuntimeObjectsProvider, IIP2BindingUriProvider

		Public Sub New(index As Integer)
			MyBase.New(index)
		End Sub

		Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		Protected Overrides Sub InternalSetupResource()
			' The base setup runs first, then the persistent resource is assigned. For this class,
			' CreatePersistentResource returns Nothing.
			MyBase.InternalSetupResource()

			AssignPersistentResource()
		End Sub

		Protected Overrides Function CreatePersistentResource() As PersistentValueResource
			Return Nothing
		End Function

		Protected Overrides Sub ResetPersistValue()
			' Do Nothing - Do not reset anything for IP2.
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
		''' Uses the runtime type name, so timers form their own identity family ("IP2TimerResource"
		''' here), and a subclass would get a family of its own. The calendar and schedule resources
		''' instead share BacnetIPObjectResource's name.
		''' </summary>
		Public ReadOnly Property IdentityFamily As String Implements IIdentityKeyDriven.IdentityFamily
			Get
				Return Me.GetType().Name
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
		''' The field is not serialized, but the initializer runs in both constructors, so each
		''' instance, including a deserialized one, gets a handler using the timer analyzer and
		''' bound to Me.
		''' </summary>
		<NonSerialized()>
		Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2TimerGfxConfigurationAnalyzer)(Me)

		Private Function GetKey() As String Implements IIdentityKeyProvider.GetKey
			Return Me.GetResourceIdentityKey()
		End Function

		Private Sub ValidateKey() Implements IIdentityKeyDriven.ValidateKey
			Me.ValidateResourceIdentityKey()
		End Sub

		Private Function GetKeySiblings() As List(Of IIdentityKeyDriven) Implements IIdentityKeyDriven.GetKeySiblings
			Return Me.GetResourceIdentityKeySiblings()
		End Function

		Private Function GetKeyRelatedProperties() As List(Of ObjectProperty) Implements IObjectPropertyContainerIdentityKeyDriven.GetKeyRelatedProperties
			Return Me.GetResourceIdentityKeyRelatedProperties()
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
			' Exposes exactly one Timer runtime object, built from the "Write" request.
			' GetBindingAbsoluteUri uses the same name, so the two must stay in step.
			Return New IP2RuntimeObjectCollection({Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.Timer, "Write")})
		End Function

		Private Function GetBindingAbsoluteUri() As String Implements IIP2BindingUriProvider.GetBindingAbsoluteUri
			Return Me.GetComponentRequestAbsoluteUri("Write")
		End Function
	End Class
End Namespace
