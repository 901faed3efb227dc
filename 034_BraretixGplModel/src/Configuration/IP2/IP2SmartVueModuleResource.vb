' Links a SmartVue module resource on the IP2 platform to BACnet resources. For each of its
' register bindings it builds a control-element binding between a BACnet resource and a SmartVue
' register. It also supplies the device configuration write, read and delete requests and one
' runtime object. The binding flow goes like this: RefreshBindings clears the binding manager and
' the name-to-info dictionary, then registers each entry of the base class's RegisterBindings.
' Each registration stores its info under a binding name and gives the manager a setup callback,
' which later reads that entry back to fill the binding's endpoints and synchronizations. Both
' constructors must create the binding manager and owner guid before any binding method runs.
Option Explicit On
Option Infer Off

Imports Braretix.Gpl.Model.Communication
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP.Resource
Imports Braretix.Gpl.Model.Configuration.IP.Serialization
Imports Braretix.Gpl.Model.Configuration.IP.Resource.Deserialization
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Resource
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Serialization
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.DocumentDataModel
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Serialization

Namespace Configuration.IP2
    ''' <summary>
    ''' Adds IP2 binding ownership, configuration-data handling and runtime-object support to the
    ''' base SmartVue module resource; the attributes tie it to the IP2 platform, the SmartVue block
    ''' and its own JSON reader and writer.
    ''' </summary>
    <Serializable>
    <PlatformInheritedSurrogate()>
    <IP2DevicePackageRequirement("com.braretix.dcaf.subnet")>
    <ResourceBlockInfo(GetType(IP2SmartVueModule))>
    <PlatformResource(GetType(IP2Platform))>
    <ObjectJsonWriter(GetType(IP2SmartVueModuleResourceGfxJsonWriter))>
    <ObjectJsonReader(GetType(IP2SmartVueModuleResourceGfxJsonReader))>
    Public Class IP2SmartVueModuleResource
        Inherits IPSmartVueModuleResource
        Implements IIP2Resource
        Implements IIP2RuntimeObjectsProvider
        Implements IBindingOwner
        Implements IComponentFormatParameterProvider

#Region "Structured definitions"

        ''' <summary>
        ''' Every new instance gets a fresh binding owner guid and its own binding manager.
        ''' </summary>
        Public Sub New(index As Integer)
            MyBase.New(index)

            Call InitializeBindingManager()
        End Sub

        ''' <summary>
        ''' Serialization constructor.
        ''' </summary>
        ''' <param name="info">Serialized data to retrieve.</param>
        ''' <param name="context">Context of the serialization/deserialization.</param>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            ' The guid generated here stays in place unless SetObjectData later finds a non-empty
            ' stored value to replace it.
            MyBase.New(info, context)

            Call InitializeBindingManager()
        End Sub

        ''' <exclude />
        Protected Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            Call MyBase.GetObjectData(info, context)

            ' The field is NonSerialized, so the guid is persisted by hand under the field's name,
            ' the same key SetObjectData reads.
            Call info.AddValue(NameOf(m_BindingOwnerGuid), m_BindingOwnerGuid)
        End Sub

        Protected Overrides Sub SetObjectData(info As System.Runtime.Serialization.SerializationInfo)
            Call MyBase.SetObjectData(info)

            Dim bindingOwnerGuid As String = Nothing
            ' The default is empty, so a missing or empty stored guid leaves the guid from the
            ' constructor unchanged.
            Call SerializationTools.TryGetElementInSerializationInfo(info, NameOf(m_BindingOwnerGuid), bindingOwnerGuid, String.Empty)
            If Not String.IsNullOrEmpty(bindingOwnerGuid) Then
                m_BindingOwnerGuid = bindingOwnerGuid
            End If
        End Sub

#End Region

        ''' <summary>
        ''' A binding name is this prefix followed by register.GetIndex(True); if that returns 3,
        ''' the name is "BacnetSmartVueRegister3".
        ''' </summary>
        Public Const BacnetSmartVueRegisterBindingNamePrefix As String = "BacnetSmartVueRegister"

        ''' <summary>
        ''' This value is kept across serialization only through GetObjectData and SetObjectData,
        ''' not by the field serializer.
        ''' </summary>
        <NonSerialized>
        Private m_BindingOwnerGuid As String

        <NonSerialized>
        Private m_BindingManager As IP2ResourceBindingManager
        <NonSerialized>
        Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2SmartVueModuleGfxConfigurationAnalyzer)(Me)

        <NonSerialized>
        Private m_BacnetSmartVueRegisterBindingInfos As New Dictionary(Of String, SmartVueBindingInfo)

        Private ReadOnly Property BindingOwnerGuid As String Implements IBindingOwner.Guid
            Get
                Return m_BindingOwnerGuid
            End Get
        End Property

        Private Sub InitializeBindingManager()
            m_BindingOwnerGuid = IP2BindingManagementResource.GenerateBindingOwnerGuid()

            Me.m_BindingManager = New IP2ResourceBindingManager(Me)
        End Sub

        Private Function GetRegisterFromBindingInfo(bindingInfo As SmartVueBindingInfo) As Common.SmartVueRegister
            Return bindingInfo.Register.Value
        End Function

        Private Function GetBindingUriProviderFromBindingInfo(bindingInfo As SmartVueBindingInfo) As IIP2BindingUriProvider
            ' Returns Nothing when the identified resource cannot be found or does not provide
            ' binding URIs, and registration then skips the binding.
            Return TryCast(bindingInfo.GetResourceFromObjectIdentifier(Me.ResourceManager), IIP2BindingUriProvider)
        End Function

        Private Function GetWritePriortyFromBindingInfo(bindingInfo As SmartVueBindingInfo) As Integer
            Return bindingInfo.WritePriority.Value
        End Function

#Region "Registers binding"

        Public ReadOnly Property BindingManager As IP2ResourceBindingManager
            Get
                Return Me.m_BindingManager
            End Get
        End Property

        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
            Get
                Return Me.m_ConfigurationDataHandler
            End Get
        End Property

        Public Overrides Sub Delete()
            ' Bindings are unregistered and their infos dropped before the base deletion runs.
            Call Me.BindingManager.UnregisterBindings()
            Call Me.m_BacnetSmartVueRegisterBindingInfos.Clear()

            MyBase.Delete()
        End Sub

        Public Function TryRefreshBindings() As Boolean
            ' While deserializing, nothing is touched and False tells the caller no refresh
            ' happened.
            If Me.InDeserializationProcess Then
                Return False
            End If

            Call Me.RefreshBindings()

            Return True
        End Function

        Private Sub RefreshBindings()
            ' The lock keeps the clear-then-register sequence atomic, so concurrent refreshes
            ' cannot interleave and leave a partial set.
            SyncLock Me.SyncRoot
                Call Me.m_BindingManager.UnregisterBindings()
                Call Me.m_BacnetSmartVueRegisterBindingInfos.Clear()

                ' An entry whose register or URI provider resolves to Nothing is silently skipped.
                For Each bindingInfo As SmartVueBindingInfo In MyBase.RegisterBindings
                    Call Me.RegisterBacnetSmartVueRegisterBinding(bindingInfo)
                Next
            End SyncLock
        End Sub

        Private Sub RefreshBinding(name As String)
            Call Me.BindingManager.SetupBinding(name)
        End Sub

        ''' <summary>
        ''' Try to refresh the binding, if not in the deserialization process.
        ''' </summary>
        Private Function TryRefreshBinding(name As String) As Boolean
            If Me.InDeserializationProcess Then
                Return False
            End If

            Call Me.RefreshBinding(name)

            Return True
        End Function

        Private Sub RegisterBacnetSmartVueRegisterBinding(bindingInfo As SmartVueBindingInfo)
            Dim register As Common.SmartVueRegister = Me.GetRegisterFromBindingInfo(bindingInfo)
            Dim uriProvider As IIP2BindingUriProvider = Me.GetBindingUriProviderFromBindingInfo(bindingInfo)

            If register Is Nothing OrElse uriProvider Is Nothing Then
                Exit Sub
            End If

            Dim bindingName As String = GetBindingName(register)
            ' Assigning through the indexer overwrites an existing entry, so if two infos produce
            ' the same name, the last one wins.
            Me.m_BacnetSmartVueRegisterBindingInfos(bindingName) = bindingInfo

            ' The setup lambda is deferred; it runs whenever the manager sets the binding up, such
            ' as through SetupBinding below.
            Me.BindingManager.RegisterBinding(bindingName, GetType(ControlElementBinding),
                                           Sub(binding As Binding)
                                               Me.SetupBacnetSmartVueRegisterBinding(DirectCast(binding, Braretix.Gpl.Model.Configuration.IP2.ControlElementBinding))
                                           End Sub)
            ' During deserialization the binding stays registered but is not yet set up.
            Call Me.TryRefreshBinding(bindingName)
        End Sub

        Private Sub SetupBacnetSmartVueRegisterBinding(binding As ControlElementBinding)
            ' The dictionary indexer throws KeyNotFoundException if the name was never registered
            ' here.
            Dim bindingInfo As SmartVueBindingInfo = Me.m_BacnetSmartVueRegisterBindingInfos(binding.Name.Value)
            Dim register As Common.SmartVueRegister = GetRegisterFromBindingInfo(bindingInfo)
            Dim uriProvider As IIP2BindingUriProvider = GetBindingUriProviderFromBindingInfo(bindingInfo)
            Dim writePriority As Integer = GetWritePriortyFromBindingInfo(bindingInfo)
            ' A is the BACnet resource and B is the SmartVue register. Initialization flows from
            ' register to resource, then each direction gets its own synchronization.
            binding.InitDirection.Value = BindingSynchronizationDirection.FromBToA
            binding.ElementA.Value = GetResourceBindingPath(uriProvider)
            binding.ElementB.Value = GetSmartVueRegisterBindingPath(register)
            binding.SyncAToB.Value = GetBacnetToSmartVueRegisterSynchronization()
            binding.SyncBToA.Value = GetSmartVueRegisterToBacnetSynchronization(writePriority)
        End Sub

        Private Function GetResourceBindingPath(resource As IIP2BindingUriProvider) As String
            Return resource.GetBindingAbsoluteUri()
        End Function

        Private Function GetSmartVueRegisterBindingPath(register As Common.SmartVueRegister) As String
            ' The base URI comes from the module's "Write" component request, with its parameters
            ' substituted from FormatParameters, and is then made absolute.
            Dim baseUri As String = DeviceRestComponent.MakeAbsoluteUri(DeviceRestComponent.FormatParameters(DeviceRestComponent.GetComponentRequestFromObject(Me.DevicePlatform, Me, "Write").Uri, FormatParameters))
            Dim group As String = GetSmartVueRegisterGroup()
            Dim index As Integer = GetSmartVueRegisterIndex(register)

            ' A trailing slash is trimmed to avoid a double slash; for the second register the
            ' result is the base URI followed by "/registers/2".
            Return $"{baseUri.TrimEnd("/"c)}/{group}/{index}"
        End Function

        Private Function GetSmartVueRegisterGroup() As String
            Return "registers"
        End Function

        Private Function GetSmartVueRegisterIndex(register As Common.SmartVueRegister) As Integer
            ' The index is one-based within the register's own section. The third default register
            ' yields 3, while a register missing from its list gives IndexOf -1 and so yields 0.
            Select Case register.Section
                Case Common.SmartVueRegisterSection.DefaultRegisters
                    Return Me.Config.SceneManager.DefaultRegisters.IndexOf(register) + 1
                Case Common.SmartVueRegisterSection.StandardRegisters
                    Return Me.Config.SceneManager.StandardRegisters.IndexOf(register) + 1
                Case Common.SmartVueRegisterSection.SharedRegisters
                    Return Me.Config.SceneManager.SharedRegisters.IndexOf(register) + 1
                Case Common.SmartVueRegisterSection.ConstantRegisters
                    Return Me.Config.SceneManager.ConstantRegisters.IndexOf(register) + 1
                Case Else
                    ' Any section outside the four listed ones throws instead of producing a path.
                    Throw New ArgumentException($"Invalid {NameOf(register)} '{If(register?.Name, String.Empty)}': Unsupported section '{If(register?.Section.ToString(), String.Empty)}'")
            End Select
        End Function

        Private Function GetBacnetToSmartVueRegisterSynchronization() As ControlElementSynchronization
            ' The BACnet-to-register direction syncs the value on change and sets no write
            ' priority.
            Dim posAndNegValuesByThresholdTrigger As New BindingSynchronizationOnChangeTrigger()
            Dim synchronization As New ControlElementSynchronization()
            synchronization.Options.Value.SyncValue.Value = True
            synchronization.Triggers.Value.Add(posAndNegValuesByThresholdTrigger)

            Return synchronization
        End Function

        Private Function GetSmartVueRegisterToBacnetSynchronization(writePriority As Integer) As ControlElementSynchronization
            Dim posAndNegValuesByThresholdTrigger As New BindingSynchronizationOnChangeTrigger()
            Dim synchronization As New ControlElementSynchronization()
            synchronization.Options.Value.SyncValue.Value = True
            ' Write priority is applied only when register values are written to the BACnet side.
            synchronization.Options.Value.WritePriority.Value = writePriority
            synchronization.Triggers.Value.Add(posAndNegValuesByThresholdTrigger)

            Return synchronization
        End Function

        Private Shared Function GetBindingName(register As Common.SmartVueRegister) As String
            Return $"{BacnetSmartVueRegisterBindingNamePrefix}{register.GetIndex(True)}"
        End Function

#End Region

#Region "IIP2Resource"

        Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                ' The parameters are recomputed on every access instead of being cached.
                Return Me.GetComponentFormatParameters()
            End Get
        End Property

        Private ReadOnly Property IGfxConfigurableObject_Id As String Implements IGfxConfigurableObject.Id
            Get
                Return Me.GetResourceConfigurationId()
            End Get
        End Property

        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
            Dim requests As New List(Of IP2ConfigurationRequest)

            ' If no write request is created, an empty list is returned rather than Nothing; the
            ' read and delete providers below follow the same rule.
            Dim writeRequest As IP2ConfigurationRequest = Me.CreateDeviceConfigurationWriteRequest()
            If writeRequest IsNot Nothing Then
                requests.Add(writeRequest)
            End If

            Return requests
        End Function

        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
            Dim requests As New List(Of IP2ConfigurationRequest)

            Dim readRequest As IP2ConfigurationRequest = Me.CreateDeviceConfigurationReadRequest()
            If readRequest IsNot Nothing Then
                requests.Add(readRequest)
            End If

            Return requests
        End Function

        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
            Dim requests As New List(Of IP2ConfigurationRequest)

            Dim deleteRequest As IP2ConfigurationRequest = Me.CreateDeviceConfigurationDeleteRequest()
            If deleteRequest IsNot Nothing Then
                requests.Add(deleteRequest)
            End If

            Return requests
        End Function

        Private Function IIP2RuntimeObjectsProvider_ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
            ' There is exactly one runtime object, of SmartVue type, and it is derived from the
            ' same "Write" request that the register binding paths use.
            Return New IP2RuntimeObjectCollection(New IP2RuntimeObject() {
                Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.SmartVue, "Write")
            })
        End Function

#End Region

    End Class

End Namespace
