' Models a SmartVue scene configuration for the IP2 platform, adding register bindings and IP2
' request generation to the inherited scene model. Each entry in RegisterBindings becomes a named
' ControlElementBinding that links another resource's binding URI (element A) to a register path
' under this resource's "Write" REST URI (element B). The binding infos are kept in a dictionary
' keyed by binding name, so the binding manager's setup callback can find them later. Bindings are
' rebuilt as a whole under SyncRoot and are skipped while the object is being deserialized. For
' synchronization the resource writes itself as configuration.json, and also sends its device file
' entries compressed as SmartVueCommon.zip through a "WriteStore" request, with a matching
' "ReadStore" request for reading them back.
Imports System.Net
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Serialization.Json
Imports Braretix.Shared.Tools
Imports Newtonsoft.Json.Linq
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions

Namespace Configuration.IP2
    ''' <summary>
    ''' Only the binding owner GUID is written explicitly in GetObjectData; the other member fields
    ''' are NonSerialized, so both constructors have to rebuild them.
    ''' </summary>
    <Serializable>
    <PlatformInheritedSurrogate>
    <IP2DevicePackageRequirement("com.braretix.dcaf.subnet")>
    <PlatformResource(GetType(IP2Platform))>
    <ObjectJsonWriter(GetType(IP2SmartVueSceneConfigurationResourceGfxJsonWriter))>
    <ObjectJsonReader(GetType(IP2SmartVueSceneConfigurationResourceGfxJsonReader))>
    Public Class IP2SmartVueSceneConfigurationResource
        Inherits IPSmartVueSceneConfigurationResource
        Implements IIP2Resource
        Implements IBindingOwner

#Region "Constants"
        ''' <summary>
        ''' GetBindingName appends register.GetIndex(True) to this prefix, so a register whose
        ''' GetIndex(True) yields 3 gets the binding name BacnetSmartVueRegister3.
        ''' </summary>
        Public Const BacnetSmartVueRegisterBindingNamePrefix As String = "BacnetSmartVueRegister"
        ''' <summary>
        ''' Entry name of the JSON file produced by CreateDeviceFileEntryForResource.
        ''' </summary>
        Private Const ConfigurationFileName As String = "configuration.json"
#End Region

#Region "Member Variables"
        ''' <summary>
        ''' Generated fresh in InitializeBindingManager and replaced in SetObjectData when a
        ''' non-empty stored value is found, which keeps the owner identity across serialization.
        ''' </summary>
        <NonSerialized>
        Private m_BindingOwnerGuid As String
        <NonSerialized>
        Private m_BindingManager As IP2ResourceBindingManager
        <NonSerialized>
        Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler
        ''' <summary>
        ''' Maps each binding name to the info it was built from.
        ''' RegisterBacnetSmartVueRegisterBinding fills it and SetupBacnetSmartVueRegisterBinding
        ''' reads it; RefreshBindings and Delete clear it. A second info for the same register
        ''' overwrites the first, because the name is derived from the register.
        ''' </summary>
        <NonSerialized>
        Private m_BacnetSmartVueRegisterBindingInfos As New Dictionary(Of String, SmartVueBindingInfo)
#End Region

#Region "Properties"
        ''' <summary>
        ''' These overrides add only the ValueRepresentation.Capability attribute; each value comes
        ''' unchanged from the base property.
        ''' </summary>
        <ValueRepresentation(ValueRepresentation.Capability)>
        Public Overrides ReadOnly Property InactivityBacklight As GenericProperty(Of SmartVueBacklightLevel)
            Get
                Return MyBase.InactivityBacklight
            End Get
        End Property

        <ValueRepresentation(ValueRepresentation.Capability)>
        Public Overrides ReadOnly Property ActivityBacklight As GenericProperty(Of SmartVueBacklightLevel)
            Get
                Return MyBase.ActivityBacklight
            End Get
        End Property

        <ValueRepresentation(ValueRepresentation.Capability)>
        Public Overrides ReadOnly Property TimeFormat As GenericProperty(Of SmartVueTimeFormat)
            Get
                Return MyBase.TimeFormat
            End Get
        End Property

        <ValueRepresentation(ValueRepresentation.Capability)>
        Public Overrides ReadOnly Property DateFormat As GenericProperty(Of SmartVueDateFormat)
            Get
                Return MyBase.DateFormat
            End Get
        End Property

        <ValueRepresentation(ValueRepresentation.Capability)>
        Public Overrides ReadOnly Property DateTimeFormat As GenericProperty(Of SmartVueDateTimeFormat)
            Get
                Return MyBase.DateTimeFormat
            End Get
        End Property

        ''' <summary>
        ''' Private explicit interface implementations: format parameters are recomputed on every
        ''' read, and the Id reported for Gfx configuration is the device resource name.
        ''' </summary>
        Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                Return GetComponentFormatParameters()
            End Get
        End Property

        Private ReadOnly Property Id As String Implements IGfxConfigurableObject.Id
            Get
                Return GetDeviceResourceName()
            End Get
        End Property

        Private ReadOnly Property Guid As String Implements IBindingOwner.Guid
            Get
                Return m_BindingOwnerGuid
            End Get
        End Property

        Public ReadOnly Property BindingManager As IP2ResourceBindingManager
            Get
                Return m_BindingManager
            End Get
        End Property

        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
            Get
                Return m_ConfigurationDataHandler
            End Get
        End Property

#End Region

#Region "Construction"
        ''' <summary>
        ''' The data handler and the binding manager both receive Me, so they must be created after
        ''' MyBase.New has run.
        ''' </summary>
        Public Sub New(index As Integer)
            MyBase.New(index)

            m_ConfigurationDataHandler = New IP2SmartVueSceneConfigurationDataHandler(Me)
            InitializeBindingManager()
        End Sub

        ''' <summary>
        ''' Deserialization constructor; it must recreate the NonSerialized handler and manager,
        ''' because serialization does not restore them.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)

            m_ConfigurationDataHandler = New IP2SmartVueSceneConfigurationDataHandler(Me)
            InitializeBindingManager()
        End Sub

        Private Sub InitializeBindingManager()
            m_BindingOwnerGuid = IP2BindingManagementResource.GenerateBindingOwnerGuid()
            m_BindingManager = New IP2ResourceBindingManager(Me)
        End Sub

#End Region

#Region "Serialization/Deserialization"
        ''' <summary>
        ''' Bindings are unregistered and their infos dropped before the base deletion, so no
        ''' binding owned by this resource stays registered.
        ''' </summary>
        Public Overrides Sub Delete()
            BindingManager.UnregisterBindings()
            m_BacnetSmartVueRegisterBindingInfos.Clear()

            MyBase.Delete()
        End Sub

        ''' <summary>
        ''' Stored under the field's own name, which is the key SetObjectData reads back.
        ''' </summary>
        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue("m_BindingOwnerGuid", m_BindingOwnerGuid)
        End Sub

        ''' <summary>
        ''' When the stored GUID is missing or empty (the default here is String.Empty), the GUID
        ''' generated during construction is kept.
        ''' </summary>
        Protected Overrides Sub SetObjectData(info As SerializationInfo)
            MyBase.SetObjectData(info)

            Dim bindingOwnerGuid As String = Nothing
            SerializationTools.TryGetElementInSerializationInfo(info, "m_BindingOwnerGuid", bindingOwnerGuid, String.Empty)
            If Not String.IsNullOrEmpty(bindingOwnerGuid) Then
                m_BindingOwnerGuid = bindingOwnerGuid
            End If
        End Sub
#End Region

#Region "Platform Configuration"
        ''' <summary>
        ''' Returns False only when ValidateRequirements throws DeviceRequirementException. If
        ''' DeviceRequirementManager is Nothing, the null-conditional call skips validation and the
        ''' result is True. Other exceptions propagate to the caller.
        ''' </summary>
        Public Overrides Function ShouldConfigureDevice() As Boolean
            Try
                DevicePlatform.DeviceRequirementManager?.ValidateRequirements(Me)
            Catch e As DeviceRequirementException
                Return False
            End Try

            Return True
        End Function

        ''' <summary>
        ''' When the requirements fail, only a debug message is logged and the base configuration
        ''' step is skipped.
        ''' </summary>
        Protected Overrides Sub InternalConfigureDevice(platform As Platform)
            If ShouldConfigureDevice() Then
                MyBase.InternalConfigureDevice(platform)
            Else
                Dim logger = NLog.LogManager.GetLogger("PlatformTraceSource")
                logger.Debug("ComSensor Resources is not written to device.")
            End If
        End Sub
#End Region
#Region "Bindings"
        Private Function GetRegisterFromBindingInfo(bindingInfo As SmartVueBindingInfo) As SmartVueRegister
            Return bindingInfo.Register.Value
        End Function

        ''' <summary>
        ''' TryCast yields Nothing when the resolved resource does not implement
        ''' IIP2BindingUriProvider; the registration code treats that as "skip this info".
        ''' </summary>
        Private Function GetBindingUriProviderFromBindingInfo(bindingInfo As SmartVueBindingInfo) As IIP2BindingUriProvider
            Return TryCast(bindingInfo.GetResourceFromObjectIdentifier(ResourceManager), IIP2BindingUriProvider)
        End Function

        Private Function GetWritePriortyFromBindingInfo(bindingInfo As SmartVueBindingInfo) As Integer
            Return bindingInfo.WritePriority.Value
        End Function

        ''' <summary>
        ''' During deserialization nothing is touched and False is returned, so callers can retry
        ''' once the object is complete.
        ''' </summary>
        Public Function TryRefreshBindings() As Boolean
            If InDeserializationProcess Then
                Return False
            End If

            RefreshBindings()

            Return True
        End Function

        ''' <summary>
        ''' Unregistering, clearing and re-adding happen inside one SyncLock, so a concurrent
        ''' refresh cannot see the dictionary half rebuilt or register duplicates.
        ''' </summary>
        Private Sub RefreshBindings()
            SyncLock SyncRoot
                m_BindingManager.UnregisterBindings()
                m_BacnetSmartVueRegisterBindingInfos.Clear()
                For Each bindingInfo In RegisterBindings
                    RegisterBacnetSmartVueRegisterBinding(bindingInfo)
                Next
            End SyncLock
        End Sub

        Private Sub RefreshBinding(name As String)
            BindingManager.SetupBinding(name)
        End Sub

        ''' <summary>
        ''' Same deserialization guard as TryRefreshBindings, for a single named binding.
        ''' </summary>
        Private Function TryRefreshBinding(name As String) As Boolean
            If InDeserializationProcess Then
                Return False
            End If

            RefreshBinding(name)

            Return True
        End Function

#Region "Bacnet SmartVueRegister"
        ''' <summary>
        ''' Infos with no register, or whose resource is not a URI provider, are skipped silently.
        ''' The dictionary entry has to exist before RegisterBinding, because the setup callback
        ''' looks it up by name, and TryRefreshBinding then runs SetupBinding right away.
        ''' </summary>
        Private Sub RegisterBacnetSmartVueRegisterBinding(bindingInfo As SmartVueBindingInfo)
            Dim register = GetRegisterFromBindingInfo(bindingInfo)
            Dim uriProvider = GetBindingUriProviderFromBindingInfo(bindingInfo)

            If register Is Nothing OrElse uriProvider Is Nothing Then
                Return
            End If

            Dim name = GetBindingName(register)
            m_BacnetSmartVueRegisterBindingInfos(name) = bindingInfo

            BindingManager.RegisterBinding(name, GetType(ControlElementBinding), AddressOf SetupBacnetSmartVueRegisterBinding)
            TryRefreshBinding(name)
        End Sub

        ''' <summary>
        ''' Precondition: binding.Name.Value must be a key added by
        ''' RegisterBacnetSmartVueRegisterBinding, otherwise the dictionary indexer throws
        ''' KeyNotFoundException.
        ''' </summary>
        Private Sub SetupBacnetSmartVueRegisterBinding(binding As ControlElementBinding)
            Dim bindingInfo = m_BacnetSmartVueRegisterBindingInfos(binding.Name.Value)
            Dim register = GetRegisterFromBindingInfo(bindingInfo)
            Dim uriProvider = GetBindingUriProviderFromBindingInfo(bindingInfo)
            Dim priority = GetWritePriortyFromBindingInfo(bindingInfo)

            ' The initial sync copies from the register (B) to the resource (A). Afterwards both
            ' directions sync on change, and only the B-to-A direction carries the info's write
            ' priority.
            binding.InitDirection.Value = BindingSynchronizationDirection.FromBToA
            binding.ElementA.Value = GetResourceBindingPath(uriProvider)
            binding.ElementB.Value = GetSmartVueRegisterBindingPath(register)
            binding.SyncAToB.Value = GetBacnetToSmartVueRegisterSynchronization()
            binding.SyncBToA.Value = GetSmartVueRegisterToBacnetSynchronization(priority)
        End Sub

        Private Function GetResourceBindingPath(resource As IIP2BindingUriProvider) As String
            Return resource.GetBindingAbsoluteUri()
        End Function

        ''' <summary>
        ''' Builds the "Write" component URI with this resource's format parameters filled in, makes
        ''' it absolute, trims trailing slashes and appends the group and the 1-based index. For
        ''' example, the second entry of StandardRegisters gives
        ''' "&lt;write-uri&gt;/local-registers/2".
        ''' </summary>
        Private Function GetSmartVueRegisterBindingPath(register As SmartVueRegister) As String
            Dim writeSensorRequest = DeviceRestComponent.GetComponentRequestFromObject(DevicePlatform, Me, "Write")
            Dim absoluteUri = DeviceRestComponent.MakeAbsoluteUri(DeviceRestComponent.FormatParameters(writeSensorRequest.Uri, FormatParameters))

            Dim group = GetSmartVueRegisterGroup(register)
            Dim index = GetSmartVueRegisterIndex(register)

            Return String.Format("{0}/{1}/{2}", absoluteUri.TrimEnd("/"c), group, index)
        End Function

        ''' <summary>
        ''' Maps each section to its REST group name (StandardRegisters to local-registers,
        ''' SharedRegisters to global-registers); any other section throws ArgumentException.
        ''' </summary>
        Private Function GetSmartVueRegisterGroup(register As SmartVueRegister) As String
            Select Case register.Section
                Case SmartVueRegisterSection.DefaultRegisters
                    Return "default-registers"
                Case SmartVueRegisterSection.StandardRegisters
                    Return "local-registers"
                Case SmartVueRegisterSection.SharedRegisters
                    Return "global-registers"
                Case SmartVueRegisterSection.ConstantRegisters
                    Return "constant-registers"
                Case Else
                    Throw New ArgumentException(String.Format("Invalid {0} '{1}': Unsupported section '{2}'", "register", If(register?.Name, String.Empty), If(register?.Section.ToString(), String.Empty)))
            End Select
        End Function

        ''' <summary>
        ''' The index is the register's position in the scene manager's list for its section, plus
        ''' one. A register not found in that list gives IndexOf -1, so the index becomes 0. The
        ''' DirectCast throws InvalidCastException if SceneManager is not a SmartVueSceneManager.
        ''' </summary>
        Private Function GetSmartVueRegisterIndex(register As SmartVueRegister) As Integer
            Select Case register.Section
                Case SmartVueRegisterSection.DefaultRegisters
                    Return DirectCast(SceneManager, SmartVueSceneManager).DefaultRegisters.IndexOf(register) + 1
                Case SmartVueRegisterSection.StandardRegisters
                    Return DirectCast(SceneManager, SmartVueSceneManager).StandardRegisters.IndexOf(register) + 1
                Case SmartVueRegisterSection.SharedRegisters
                    Return DirectCast(SceneManager, SmartVueSceneManager).SharedRegisters.IndexOf(register) + 1
                Case SmartVueRegisterSection.ConstantRegisters
                    Return DirectCast(SceneManager, SmartVueSceneManager).ConstantRegisters.IndexOf(register) + 1
                Case Else
                    Throw New ArgumentException(String.Format("Invalid {0} '{1}': Unsupported section '{2}'", "register", If(register?.Name, String.Empty), If(register?.Section.ToString(), String.Empty)))
            End Select
        End Function

        ''' <summary>
        ''' A-to-B direction: value sync on every change, with no write priority set.
        ''' </summary>
        Private Function GetBacnetToSmartVueRegisterSynchronization() As ControlElementSynchronization
            Dim trigger As New BindingSynchronizationOnChangeTrigger()
            Dim synchronization As New ControlElementSynchronization()

            synchronization.Options.Value.SyncValue.Value = True
            synchronization.Triggers.Value.Add(trigger)

            Return synchronization
        End Function

        ''' <summary>
        ''' B-to-A direction: same on-change value sync, plus the write priority taken from the
        ''' binding info.
        ''' </summary>
        Private Function GetSmartVueRegisterToBacnetSynchronization(writePriority As Integer) As ControlElementSynchronization
            Dim trigger As New BindingSynchronizationOnChangeTrigger()
            Dim synchronization As New ControlElementSynchronization()

            synchronization.Options.Value.SyncValue.Value = True
            synchronization.Options.Value.WritePriority.Value = writePriority
            synchronization.Triggers.Value.Add(trigger)

            Return synchronization
        End Function

        ''' <summary>
        ''' Shared because the name depends only on the register, which is why the same register
        ''' always maps to the same dictionary key.
        ''' </summary>
        Private Shared Function GetBindingName(register As SmartVueRegister) As String
            Return String.Format("{0}{1}", BacnetSmartVueRegisterBindingNamePrefix, register.GetIndex(True))
        End Function

#End Region
#End Region

#Region "Gfx Device File Gfx"
        ''' <summary>
        ''' The JSON bytes from GetConfigurationFileData are copied into an in-memory stream that
        ''' becomes the entry named configuration.json.
        ''' </summary>
        Protected Overrides Function CreateDeviceFileEntryForResource() As IDeviceFileEntry
            Dim stream As New IO.MemoryStream()
            Dim data = GetConfigurationFileData()
            stream.Write(data, 0, data.Length)

            Return New DeviceFileEntry(ConfigurationFileName, stream, False, Me)
        End Function

#End Region

#Region "IP2 Synchronization"

        ''' <summary>
        ''' Compresses every entry from BuildDeviceFileEntries into one archive and sends it as
        ''' SmartVueCommon.zip through the "WriteStore" component request.
        ''' </summary>
        Private Function CreateDeviceConfigurationStoreWriteRequest() As IP2ConfigurationRequest

            Dim compressedRequestData = IPDeviceFileEntryWriter.CompressEntries(BuildDeviceFileEntries())
            Return CreateDeviceConfigurationWriteFileRequest("SmartVueCommon.zip", compressedRequestData, "WriteStore")

        End Function

        ''' <summary>
        ''' The configuration write comes first, then the store write; a request that comes back as
        ''' Nothing is left out, so the list holds zero to two requests.
        ''' </summary>
        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
            Dim requests As New List(Of IP2ConfigurationRequest)

            Dim request = CreateDeviceConfigurationWriteRequest()
            If request IsNot Nothing Then
                requests.Add(request)
            End If

            request = CreateDeviceConfigurationStoreWriteRequest()
            If request IsNot Nothing Then
                requests.Add(request)
            End If

            Return requests
        End Function

        ''' <summary>
        ''' Mirrors ProvideWriteRequests: the configuration read first, then the store read, leaving
        ''' out any Nothing.
        ''' </summary>
        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
            Dim requests As New List(Of IP2ConfigurationRequest)

            Dim request = CreateDeviceConfigurationReadRequest()
            If request IsNot Nothing Then
                requests.Add(request)
            End If

            request = CreateDeviceConfigurationStoreReadRequest()
            If request IsNot Nothing Then
                requests.Add(request)
            End If

            Return requests
        End Function

        ''' <summary>
        ''' Returns Nothing when the platform defines no "ReadStore" request for this resource. A
        ''' 404 is added to the supported status codes so a missing store counts as an accepted
        ''' answer, and the body is cleared because the read sends no data.
        ''' </summary>
        Private Function CreateDeviceConfigurationStoreReadRequest() As IP2ConfigurationRequest
            Dim requestInfo = DeviceRestComponent.GetComponentRequestFromObject(DevicePlatform, Me, "ReadStore")
            If requestInfo Is Nothing Then
                Return Nothing
            End If

            Dim creationInfo = requestInfo.GetCreationInfo(Me)
            creationInfo.SupportedHttpStatusCodes.Add(HttpStatusCode.NotFound)
            creationInfo.Body = Nothing

            Dim context As New IP2ResourceConfigurationContext(Me)

            Return New IP2ConfigurationRequest(creationInfo, context)
        End Function

        ''' <summary>
        ''' Only the configuration delete is produced; no separate store delete request is created.
        ''' </summary>
        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
            Dim requests As New List(Of IP2ConfigurationRequest)

            Dim request = CreateDeviceConfigurationDeleteRequest()
            If request IsNot Nothing Then
                requests.Add(request)
            End If

            Return requests
        End Function

        ''' <summary>
        ''' Starts from the platform's default writer resolver but registers the File JSON writer
        ''' for this exact type, so the file content comes from that writer rather than the Gfx
        ''' writer named in the class attribute. UTF8.GetBytes adds no byte order mark.
        ''' </summary>
        Private Function GetConfigurationFileData() As Byte()
            Dim writerResolver = DirectCast(DevicePlatform, IP2Platform).CreateConfigurationDefaultWriterResolver()
            writerResolver.RegisterObjectWriter(Me.GetType(), GetType(IP2SmartVueSceneConfigurationResourceFileJsonWriter))

            Dim json = ObjectJsonHelper.WriteToJson(Me, writerResolver)
            Return Text.Encoding.UTF8.GetBytes(json)
        End Function

#End Region

    End Class
End Namespace
