' Models the BACnet object of a sunblind output on an IP2 device. The bindings, binding manager,
' configuration data handler and owner GUID all sit in one IP2ObjectAndReliabilityBindings helper,
' which both constructors create. Setup refreshes the two bindings, Delete unregisters them before
' the base deletion, and serialization writes the owner GUID and reads it back. FormatParameters
' supplies the module, output and binding ids for the device requests. The runtime object is built
' from the component request named "WriteSunblindOutputObject", the same name given to the helper.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Serialization

Namespace Configuration.IP2
    ''' <summary>
    ''' BACnet object of a sunblind output on an IP2 device. It is bound to its sunblind output
    ''' object on the device by two bindings: the object itself and its reliability.
    ''' </summary>
    <Serializable>
    <PlatformInheritedSurrogate>
    <IP2DevicePackageRequirement("com.braretix.dcaf.bacnet")>
    <IP2DevicePackageRequirement("com.braretix.dcaf.subnet", "2.3")>
    <PlatformResource(GetType(IP2Platform))>
    <ObjectJsonWriter(GetType(IP2SunblindOutputObjectResourceGfxJsonWriter))>
    <ObjectJsonReader(GetType(IP2SunblindOutputObjectResourceGfxJsonReader))>
    Public Class IP2BacnetSunblindOutputObjectResource
        Inherits BacnetIPSunblindOutputObjectResource
        Implements IIP2Resource
        Implements IBindingOwner
        Implements IIP2RuntimeObjectsProvider

        ''' <summary>
        ''' Keys used to register, set up and look up the two bindings (the GFX writer reads them
        ''' under these names).
        ''' </summary>
        Public Const BacnetSunblindOutputObjectBindingName As String = "BacnetSunblindOutputObject"
        ''' <summary>
        ''' Both names go to the helper and are used as keys in FormatParameters. Renaming one
        ''' changes the key under which its binding is found.
        ''' </summary>
        Public Const BacnetSunblindOutputObjectReliabilityBindingName As String = "BacnetSunblindOutputObjectReliability"

        ''' <summary>
        ''' Every member that uses the bindings dereferences this field, so both constructors must
        ''' call InitializeBindings.
        ''' </summary>
        <NonSerialized>
        Private m_Bindings As IP2ObjectAndReliabilityBindings

        Public Sub New(index As Integer)
            MyBase.New(index)
            InitializeBindings()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
            ' NonSerialized fields are not restored by deserialization.
            InitializeBindings()
        End Sub

        Private Sub InitializeBindings()
            ' The lambda delays the FormatParameters lookup until it is asked for, so the values
            ' reflect the current module, output and binding ids rather than those at construction
            ' time.
            m_Bindings = New IP2ObjectAndReliabilityBindings(Me, New IP2ResourceGenericConfigurationDataHandler(Of IP2SunblindOutputObjectGfxConfigurationAnalyzer)(Me),
                                                             Function() FormatParameters, BacnetSunblindOutputObjectBindingName, BacnetSunblindOutputObjectReliabilityBindingName, "WriteSunblindOutputObject")
        End Sub

        Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                ' Dictionary.Add throws on a duplicate key, so the base set must not already
                ' contain any of the four keys added below.
                Dim parameters As Dictionary(Of String, ComponentFormatParameter) = Me.GetComponentFormatParameters()
                ' Each value comes with a pattern whose named group has the same name as the key.
                ' For example, module number 3 gives "3", which (?<moduleId>\d+) matches.
                parameters.Add("moduleId", New ComponentFormatParameter(CStr(GetModuleNumber()), "(?<moduleId>\d+)"))
                ' If the output resource is missing or is not an IP2BacnetSunblindOutputResource,
                ' the null-conditional operator gives Nothing as the value.
                parameters.Add("outputId", New ComponentFormatParameter(TryCast(GetOutputResource(), IP2BacnetSunblindOutputResource)?.GetOutputId(), "(?<outputId>\d+)"))
                ' The binding ids have no pattern. A binding not found by its name gives Nothing.
                parameters.Add("bacnetSunblindOutputObjectBindingId", New ComponentFormatParameter(BindingManager.GetBinding(BacnetSunblindOutputObjectBindingName)?.Id.Value))
                parameters.Add("bacnetSunblindOutputObjectReliabilityBindingId", New ComponentFormatParameter(BindingManager.GetBinding(BacnetSunblindOutputObjectReliabilityBindingName)?.Id.Value))
                Return parameters
            End Get
        End Property

        Private ReadOnly Property IGfxConfigurableObject_Id As String Implements IGfxConfigurableObject.Id
            Get
                Return Me.GetResourceConfigurationId()
            End Get
        End Property

        Private ReadOnly Property IBindingOwner_Guid As String Implements IBindingOwner.Guid
            Get
                ' The same GUID is written by GetObjectData and read back by SetObjectData.
                Return m_Bindings.OwnerGuid
            End Get
        End Property

        Public ReadOnly Property BindingManager As IP2ResourceBindingManager
            Get
                Return m_Bindings.BindingManager
            End Get
        End Property

        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
            Get
                Return m_Bindings.ConfigurationDataHandler
            End Get
        End Property

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()
            ' The bindings are refreshed after the base setup has run.
            RefreshBindings()
        End Sub

        ''' <summary>
        ''' Sets up both bindings again, once its output has a module (which supplies their URI parameters).
        ''' </summary>
        Friend Sub RefreshBindings()
            ' The helper receives whether deserialization is in progress and whether a module
            ' resource exists, and decides from these what to set up.
            m_Bindings.Refresh(InDeserializationProcess, GetModuleResource() IsNot Nothing)
        End Sub

        Public Overrides Sub Delete()
            ' The bindings are unregistered first, while the resource has not yet gone through the
            ' base deletion.
            BindingManager.UnregisterBindings()
            MyBase.Delete()
        End Sub

        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
            m_Bindings.AddOwnerGuid(info)
        End Sub

        Protected Overrides Sub SetObjectData(info As SerializationInfo)
            MyBase.SetObjectData(info)
            m_Bindings.ReadOwnerGuid(info)
        End Sub

        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
            ' The extension method builds the request with this resource's format parameters, and
            ' ListOf wraps it in a list.
            Return ListOf(Me.CreateDeviceConfigurationWriteRequest())
        End Function

        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
            Return ListOf(Me.CreateDeviceConfigurationReadRequest())
        End Function

        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
            Return ListOf(Me.CreateDeviceConfigurationDeleteRequest())
        End Function


        Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
            ' A single runtime object of type SunblindOutputObject, created from the
            ' "WriteSunblindOutputObject" request that was also given to the bindings helper.
            Return New IP2RuntimeObjectCollection(New IP2RuntimeObject() {Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.SunblindOutputObject, "WriteSunblindOutputObject")})
        End Function
    End Class
End Namespace
