' Represents the SmartSense simple configuration as an IP2 platform resource: it builds the REST
' requests that write, read and delete its device configuration, and it tracks whether its
' compiled form has changed since the last save. A write sends the basic configuration plus two
' image files ("menu-logo" and "rolling-image"); a read fetches the basic configuration plus both
' images, and a delete removes only the basic configuration. HasChanged, Save and Cancel share a
' snapshot of revision and CRC. ComputeCompilationResultCrc caches its CRC under a lock and reuses
' it while the configuration revision stays the same.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.[Default]
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.Synchronization.SmartSense.IP2
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2.SmartSense
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.[Shared].ObjectWrite.Json
Imports Braretix.[Shared].Properties
Imports System.ComponentModel
Imports System.Net
Imports System.Runtime.Serialization

Namespace Configuration.IP2.SmartSense.Default
	<Serializable>
	<PlatformInheritedSurrogate> _
	<PlatformResourceAttribute(GetType(IP2Platform))> _
	<SmartSenseDefaultConfigurationResource(True)> _
	<ResourceConfigurationInfo("SmartSenseSimpleConfiguration")> _
	<ResourceBlockInfo(GetType(IP2SmartSenseModule))> _
	<ObjectJsonWriter(GetType(IP2SmartSenseSimpleConfigurationResourceGfxJsonWriter))> _
	Public Class IP2SmartSenseSimpleConfigurationResource
		Inherits Braretix.Gpl.Model.Configuration.IP.SmartSense.[Default].SmartSenseSimpleConfigurationResource

		Implements IIP2Resource

		#Region "Properties"

		Public ReadOnly Property FormatParameters() As Dictionary(Of String, ComponentFormatParameter) Implements IIP2Resource.FormatParameters
			Get
				Return Me.GetComponentFormatParameters()
			End Get
		End Property

		Public ReadOnly Property Id() As String Implements IGfxConfigurableObject.Id
			Get
				Return Me.GetResourceConfigurationId()
			End Get
		End Property

		''' <summary>
		''' Not serialized, so both constructors create a fresh handler bound to this instance; a
		''' deserialized object would otherwise have none.
		''' </summary>
		<NonSerialized>
		Private m_ConfigurationDataHandler As IP2SmartSenseSimpleConfigurationDataHandler
		''' <summary>
		''' Exposed as the base handler type that the interface requires, though the stored instance
		''' is the SmartSense-specific handler.
		''' </summary>
		Public ReadOnly Property ConfigurationDataHandler() As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
			Get
				Return Me.m_ConfigurationDataHandler
			End Get
		End Property


		#End Region

		#Region "Public Methods"

		Public Overrides ReadOnly Property IsDeviceConfigurable() As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' These timeout overrides only return the base value; they exist to attach the enum value
		''' representation to each property.
		''' </summary>
		<ValueRepresentation(Braretix.[Shared].Properties.ValueRepresentation.[Enum])>
		Public Overrides ReadOnly Property RollingTimeout As GenericProperty(Of Integer)
			Get
				Return MyBase.RollingTimeout
			End Get
		End Property

		<ValueRepresentation(Braretix.[Shared].Properties.ValueRepresentation.[Enum])>
		Public Overrides ReadOnly Property EditionTimeout As GenericProperty(Of Integer)
			Get
				Return MyBase.EditionTimeout
			End Get
		End Property

		<ValueRepresentation(Braretix.[Shared].Properties.ValueRepresentation.[Enum])>
		Public Overrides ReadOnly Property SessionTimeout As GenericProperty(Of Integer)
			Get
				Return MyBase.SessionTimeout
			End Get
		End Property

		<ValueRepresentation(Braretix.[Shared].Properties.ValueRepresentation.[Enum])>
		Public Overrides ReadOnly Property ScreenTimeout As GenericProperty(Of Integer)
			Get
				Return MyBase.ScreenTimeout
			End Get
		End Property

		<ValueRepresentation(Braretix.[Shared].Properties.ValueRepresentation.[Enum])>
		Public Overrides ReadOnly Property BLETimeout As GenericProperty(Of Integer)
			Get
				Return MyBase.BLETimeout
			End Get
		End Property

		<ValueRepresentation(Braretix.[Shared].Properties.ValueRepresentation.[Enum])>
		Public Overrides ReadOnly Property TemperatureSetpointLimitMode As GenericProperty(Of SmartSenseLimitMode)
			Get
				Return MyBase.TemperatureSetpointLimitMode
			End Get
		End Property

		''' <summary>
		''' Overridden only to make ShowWeather browsable; the value comes unchanged from the base
		''' class.
		''' </summary>
		<Browsable(True)>
		Public Overrides ReadOnly Property ShowWeather As GenericProperty(Of Boolean)
			Get
				Return MyBase.ShowWeather
			End Get
		End Property


		#End Region

		#Region "Ctor"

		Public Sub New(index As Integer)
			MyBase.New(index)
			Me.m_ConfigurationDataHandler = New IP2SmartSenseSimpleConfigurationDataHandler(Me)
		End Sub

		Protected Sub New( _
			info As SerializationInfo, _
			context As StreamingContext _
		)
			MyBase.New(info, context)
			Me.m_ConfigurationDataHandler = New IP2SmartSenseSimpleConfigurationDataHandler(Me)
		End Sub

		#End Region

		#Region "Configuration handling"

		''' <summary>
		''' Requests are returned in a fixed order: basic configuration, then menu logo, then custom
		''' image; any creator that returns Nothing is simply skipped.
		''' </summary>
		Public Overloads Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
			Dim createdRequests = New List(Of IP2ConfigurationRequest)

			Dim basicWriteRequest = Me.CreateDeviceConfigurationWriteRequest()
			If basicWriteRequest IsNot Nothing Then
				createdRequests.Add(basicWriteRequest)
			End If

			basicWriteRequest = Me.CreateDeviceConfigurationStoreImageWriteRequest( _
				"WriteStoreMenuLogo", "menu-logo", Me.ShowLogo, Me.Logo)
			If basicWriteRequest IsNot Nothing Then
				createdRequests.Add(basicWriteRequest)
			End If

			basicWriteRequest = Me.CreateDeviceConfigurationStoreImageWriteRequest( _
				"WriteStoreCustomImage", "rolling-image", Me.ShowCustomImage, Me.CustomImage)
			If basicWriteRequest IsNot Nothing Then
				createdRequests.Add(basicWriteRequest)
			End If

			Return createdRequests
		End Function

		Private Function CreateDeviceConfigurationStoreImageWriteRequest( _
			requestName As String, filename As String, enabledProperty As GenericProperty(Of Boolean), _
			imageProperty As GenericProperty(Of SmartSenseEntityCustomImageHolder) _
		) As IP2ConfigurationRequest
			Dim fileContent As SmartSenseCustomImage = Nothing
			' A disabled image or a holder that yields no image falls back to the default logo, so
			' a file is always sent. For example, with ShowCustomImage false the "rolling-image"
			' file receives the default logo bytes.
			If enabledProperty.Value Then
				fileContent = imageProperty.Value.GetCustomImage()
			End If

			If fileContent Is Nothing Then
				fileContent = Me.GetOrCreateDefaultLogo()
			End If
			Dim fileContentBuffer = fileContent.GetBytes()
			Return Me.CreateDeviceConfigurationWriteFileRequest(filename, fileContentBuffer, requestName)
		End Function


		Public Overloads Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
			Dim createdRequests = New List(Of IP2ConfigurationRequest)

			Dim basicReadRequest = Me.CreateDeviceConfigurationReadRequest()
			If basicReadRequest IsNot Nothing Then
				createdRequests.Add(basicReadRequest)
			End If

			basicReadRequest = Me.CreateDeviceConfigurationStoreImageReadRequest("ReadStoreMenuLogo")
			If basicReadRequest IsNot Nothing Then
				createdRequests.Add(basicReadRequest)
			End If

			basicReadRequest = Me.CreateDeviceConfigurationStoreImageReadRequest("ReadStoreCustomImage")
			If basicReadRequest IsNot Nothing Then
				createdRequests.Add(basicReadRequest)
			End If

			Return createdRequests
		End Function

		Private Function CreateDeviceConfigurationStoreImageReadRequest(requestName As String) As IP2ConfigurationRequest
			' Nothing here means no request is defined for this platform and name;
			' ProvideReadRequests then leaves it out.
			Dim imageRequestInfo = DeviceRestComponent.GetComponentRequestFromObject(Me.DevicePlatform, Me, requestName)
			If imageRequestInfo Is Nothing Then
				Return Nothing
			End If

			Dim requestCreationInfo = imageRequestInfo.GetCreationInfo(Me)
			requestCreationInfo.SupportedHttpStatusCodes.Add(HttpStatusCode.NotFound) ' Resource might not be available in the device (no image)
			' A read sends no payload, so any body from the creation info is cleared.
			requestCreationInfo.Body = Nothing
			Dim requestContext = New IP2ResourceConfigurationContext(Me)

			Return New IP2ConfigurationRequest(requestCreationInfo, requestContext)
		End Function

		''' <summary>
		''' Only the basic configuration delete request is built; the stored image files get no
		''' delete request of their own.
		''' </summary>
		Public Overloads Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
			Dim createdRequests = New List(Of IP2ConfigurationRequest)

			Dim basicDeleteRequest = Me.CreateDeviceConfigurationDeleteRequest()
			If basicDeleteRequest IsNot Nothing Then
				createdRequests.Add(basicDeleteRequest)
			End If

			Return createdRequests
		End Function

		#End Region

		#Region "Compilation and synchronization"

		''' <summary>
		''' Cache for ComputeCompilationResultCrc: the revision it was computed at and its result.
		''' None of these fields is serialized, and the lock is re-created because VB field
		''' initializers also run in the deserialization constructor.
		''' </summary>
		<NonSerialized>
		Private m_CurrentConfigurationRevision As UInteger?
		<NonSerialized>
		Private m_CurrentCompilationDataCrc As UInteger
		<NonSerialized>
		Private m_CompilationLock As Object = New Object()

		''' <summary>
		''' Snapshot taken at Save or Cancel, which HasChanged compares against.
		''' </summary>
		<NonSerialized>
		Private m_OldConfigurationRevision As UInteger?
		<NonSerialized>
		Private m_OldCompilationDataCrc As UInteger?

		Public Overrides Function HasChanged() As Boolean
			If MyBase.HasChanged Then
				Return True
			End If

			' Both sides are nullable, so if either is Nothing the comparison yields Nothing,
			' which If treats as false; a missing revision therefore always falls through to the
			' CRC check.
			If Me.m_OldConfigurationRevision = Me.ConfigurationRevison?.Current Then
				Return False
			End If

			' A differing CRC means the compiled output really changed. An equal CRC, or a Nothing
			' snapshot, makes the comparison not true, and execution continues below.
			If Me.m_OldCompilationDataCrc <> Me.ComputeCompilationResultCrc() Then
				Return True
			End If

			' The revision moved but the output did not, so the snapshot revision advances and
			' later calls can take the fast path above.
			Me.m_OldConfigurationRevision = Me.ConfigurationRevison?.Current
			Return False
		End Function

		Public Overrides Sub Save()
			MyBase.Save()
			' New objects and objects being deserialized keep no snapshot, so HasChanged still
			' relies on the base result and the CRC check for them.
			If Me.InDeserializationProcess OrElse Me.IsNew Then Return

			Me.m_OldConfigurationRevision = Me.ConfigurationRevison?.Current
			Me.m_OldCompilationDataCrc = Me.ComputeCompilationResultCrc()
		End Sub

		''' <summary>
		''' Overridden with an empty body so the base relation saving does not run for this
		''' resource.
		''' </summary>
		Public Overrides Sub SaveRelations()
			' nothing to save
		End Sub

		''' <summary>
		''' After the base restores the values, the snapshot is retaken so the restored state counts
		''' as unchanged.
		''' </summary>
		Public Overrides Sub Cancel()
			MyBase.Cancel()
			Me.m_OldConfigurationRevision = Me.ConfigurationRevison?.Current
			Me.m_OldCompilationDataCrc = Me.ComputeCompilationResultCrc()
		End Sub

		Public Overrides Function ComputeCompilationResultCrc() As UInteger
			SyncLock (Me.m_CompilationLock)
				Dim currentRevision = Me.ConfigurationRevison?.Current
				' With a null revision this comparison is never true, so the CRC is recomputed on
				' every call.
				If Me.m_CurrentConfigurationRevision = currentRevision Then
					Return Me.m_CurrentCompilationDataCrc
				End If

				' The lock makes the CRC value and its revision update as a pair, so another
				' thread cannot read one without the other.
				Me.m_CurrentCompilationDataCrc = MyBase.ComputeCompilationResultCrc()
				Me.m_CurrentConfigurationRevision = currentRevision
				Return Me.m_CurrentCompilationDataCrc
			End SyncLock
		End Function


		#End Region
	End Class
End Namespace
