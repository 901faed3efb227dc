' Models a SmartSense module on the IP2 platform. It extends the shared SmartSense module with a
' configuration data handler, a binding manager and the lists of requests that write, read and
' delete its device configuration. Those members are held in non-serialized fields, so both
' constructors, including the deserialization one, rebuild them. FormatParameters adds the id of
' the BacnetSmartSenseModule binding to the component's own format parameters. Input resources
' created by the module are set to force device configuration, and its single runtime object is
' built from its Write request.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Extensions
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2.SmartSense
Imports Braretix.Shared.ObjectWrite.Json
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Json
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection.SmartSense
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.SmartSense

    ''' <summary>
    ''' This class represents the Smart Sense module resource.
    ''' </summary>
    <Serializable()>
    <PlatformInheritedSurrogate()>
    <IP2DevicePackageRequirement("com.braretix.dcaf.subnet", "2.3")>
    <PlatformResource(GetType(IP2Platform))>
    <ResourceBlockInfo(GetType(IP2SmartSenseModule))>
    <ObjectJsonWriter(GetType(IP2SmartSenseModuleResourceGfxJsonWriter))>
    Public Class IP2SmartSenseModuleResource
        Inherits SmartSenseModuleResource
        Implements IIP2Resource
        Implements IIP2RuntimeObjectsProvider
        Implements IBindingOwner

        ''' <summary>
        ''' Name of the binding whose Id is exposed as the bindingId format parameter.
        ''' </summary>
        Public Const BacnetSmartSenseModuleBindingName As String = "BacnetSmartSenseModule"

        ''' <summary>
        ''' NonSerialized, so a fresh owner GUID is generated on each construction, including after
        ''' deserialization, instead of the saved one being kept.
        ''' </summary>
        <NonSerialized>
        Private m_BindingOwnerGuid As String

        ''' <summary>
        ''' Not serialized; it is recreated by InitializeBindingManager in every constructor.
        ''' </summary>
        <NonSerialized>
        Private m_BindingManager As IP2ResourceBindingManager

        ''' <summary>
        ''' Not serialized; each constructor assigns a new generic handler, otherwise
        ''' ConfigurationDataHandler would return Nothing after deserialization.
        ''' </summary>
        <NonSerialized>
        Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler

        ''' <summary>
        ''' Gets the format parameters of this component.
        ''' </summary>
        ''' <returns>The format parameters of this component.</returns>
        Public Overloads ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IIP2Resource.FormatParameters
            Get
                ' Starts from the generic component parameters, which this getter extends with the
                ' binding id.
                Dim parameters = Me.GetComponentFormatParameters()

                ' When no BacnetSmartSenseModule binding is registered, the null-conditional gives
                ' Nothing, and bindingId is still added with a Nothing value rather than left out.
                ' Dictionary.Add throws if the base set already contains a bindingId key.
                parameters.Add("bindingId", New ComponentFormatParameter(Me.BindingManager.GetBinding(BacnetSmartSenseModuleBindingName)?.Id.Value))

                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Gets the configuration data handler.
        ''' </summary>
        ''' <returns>The configuration data handler used to get the configuration data from a resource.</returns>
        Public Overloads ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler _
                Implements IIP2Resource.ConfigurationDataHandler
            Get
                Return m_ConfigurationDataHandler
            End Get
        End Property

        ''' <inheritdoc/>
        <ValueRepresentationAttribute(ValueRepresentation.AsString)>
        Public Overrides ReadOnly Property ModelType As GenericProperty(Of SmartSenseModelType)
            Get
                Return MyBase.ModelType
            End Get
        End Property

#Region "IBindingOwner"

        Public Overloads ReadOnly Property Id As String Implements IGfxConfigurableObject.Id
            Get
                ' The id is computed from the resource's configuration, not kept in a field.
                Return Me.GetResourceConfigurationId()
            End Get
        End Property

        Public ReadOnly Property Guid As String Implements IBindingOwner.Guid
            Get
                Return m_BindingOwnerGuid
            End Get
        End Property

        Public ReadOnly Property BindingManager As IP2ResourceBindingManager
            Get
                Return m_BindingManager
            End Get
        End Property

        ''' <summary>
        ''' Must run in every constructor, because FormatParameters and Delete use BindingManager
        ''' without a null check.
        ''' </summary>
        Private Sub InitializeBindingManager()
            ' Define the BindingManager
            m_BindingOwnerGuid = IP2BindingManagementResource.GenerateBindingOwnerGuid()
            m_BindingManager = New IP2ResourceBindingManager(Me)
        End Sub

#End Region

        ''' <summary>
        ''' Creates a new instance of this class.
        ''' </summary>
        ''' <param name="index">The index of this resource.</param>
        Public Sub New(index As Integer)
            MyBase.New(index)
            ' The handler is typed on the module analyzer, which decides how Gfx configuration
            ' differences are detected for this resource.
            Me.m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2SmartSenseModuleGfxConfigurationAnalyzer)(Me)
            InitializeBindingManager()
        End Sub

        ''' <summary>
        ''' Creates a new instance of this resource and initializes it with the specified serialization information and streaming context.
        ''' </summary>
        ''' <param name="info">The serialization information.</param>
        ''' <param name="context">The streaming context.</param>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            ' Repeats the index constructor's setup because deserialization restores neither the
            ' handler nor the binding fields.
            Me.m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2SmartSenseModuleGfxConfigurationAnalyzer)(Me)
            InitializeBindingManager()
        End Sub

        ''' <inheritdoc/>
        Public Overrides Sub Delete()
            'Unregister the bindings because in Gpl, this action is not traversed during the 2-step-delete cleanup actions
            BindingManager.UnregisterBindings()
            'Activate the cleanup for Gpl
            MyBase.Delete()
        End Sub

        ''' <inheritdoc/>
        Public Overrides Sub SaveRelations()
            ' No specific relation to save
        End Sub

        ''' <inheritdoc/>
        Protected Overrides Function CreateInputResource(type As SmartSenseInputType) As SmartSenseObjectResource
            Dim resource As SmartSenseObjectResource = MyBase.CreateInputResource(type)
            ' Every input created through this module gets ForceDeviceConfiguration set before it
            ' is returned to the base class.
            resource.ForceDeviceConfiguration = True

            Return resource
        End Function

#Region "IIP2RequestedResource"

        ''' <summary>
        ''' Each Provide method returns a list with at most one request, and an empty list, never
        ''' Nothing, when the create call yields Nothing.
        ''' </summary>
        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
            Dim requests = New List(Of IP2ConfigurationRequest)

            Dim writeResourceConfigurationCreateRequest = Me.CreateDeviceConfigurationWriteRequest()
            If writeResourceConfigurationCreateRequest IsNot Nothing Then
                requests.Add(writeResourceConfigurationCreateRequest)
            End If

            Return requests
        End Function

        ''' <summary>
        ''' Same single-request pattern, using the device configuration read request.
        ''' </summary>
        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
            Dim requests = New List(Of IP2ConfigurationRequest)

            Dim readResourceConfigurationCreateRequest = Me.CreateDeviceConfigurationReadRequest()
            If readResourceConfigurationCreateRequest IsNot Nothing Then
                requests.Add(readResourceConfigurationCreateRequest)
            End If

            Return requests
        End Function

        ''' <summary>
        ''' Same single-request pattern, using the device configuration delete request.
        ''' </summary>
        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
            Dim requests = New List(Of IP2ConfigurationRequest)

            Dim deleteResourceConfigurationCreateRequest = Me.CreateDeviceConfigurationDeleteRequest()
            If deleteResourceConfigurationCreateRequest IsNot Nothing Then
                requests.Add(deleteResourceConfigurationCreateRequest)
            End If

            Return requests
        End Function

#End Region

#Region "IIP2RuntimeObjectsProvider"

        ''' <summary>
        ''' Private, so it is reached only through IIP2RuntimeObjectsProvider; the collection holds
        ''' exactly one SmartSense runtime object, derived from the resource's Write request.
        ''' </summary>
        Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
            Return New IP2RuntimeObjectCollection _
            (
                {Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.SmartSense, "Write")}
            )
        End Function

#End Region
    End Class

End Namespace
