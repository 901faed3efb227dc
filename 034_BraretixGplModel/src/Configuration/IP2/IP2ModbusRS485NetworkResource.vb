' An IP2 Modbus RS485 network resource built on the generic IP network resource. It adds identity
' keys based on its object name, a configuration data handler typed by the RS485 network analyzer,
' and REST configuration requests. IP2ModbusDeviceResource finds this resource through
' GetAttachedNetwork and records its identity key to detect changes. Each of the read, write and
' delete providers returns at most one request.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.Import
Imports Braretix.Gpl.Model.Configuration.Import.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.Import
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.IP2.Resource
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Identity

Namespace Configuration.IP2
    ''' <summary>
    ''' Represents a <see cref="IPModbusRS485NetworkResource"/> for the IP2 platform
    ''' </summary>
    <Serializable>
    <PlatformInheritedSurrogate()>
    <IP2DevicePackageRequirement("com.braretix.dcaf.modbus")>
    <ResourceBlockInfo(GetType(IP2ModbusDevice))>
    <PlatformResource(GetType(IP2Platform))>
    <ObjectJsonWriter(GetType(IP2ModbusRS485NetworkResourceGfxJsonWriter))>
    <ObjectJsonReader(GetType(IP2ModbusRS485NetworkResourceGfxJsonReader))>
    <ObjectImportHandlerProvider("ProvideImportHandler")>
    Public Class IP2ModbusRS485NetworkResource
        Inherits IPModbusRS485NetworkResource
        Implements IIP2Resource
        Implements IObjectPropertyContainerIdentityKeyDriven
        Implements IIdentityKeyAware


#Region " Private Members "
        ''' <summary>
        ''' Not serialized, so both constructors create it.
        ''' </summary>
        <NonSerialized>
        Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler
#End Region

#Region " Initialization "

        Public Sub New(index As Integer)
            MyBase.New(index)

            ' The generic handler is typed by the analyzer class, which it uses to analyze this
            ' network's configuration data.
            m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2ModbusRS485NetworkGfxConfigurationAnalyzer)(Me)
        End Sub


        ''' <summary>
        ''' This constructor is required for deserialization when implementing <see cref="ISerializable" />
        ''' </summary>
        ''' <param name="info">The serialization info</param>
        ''' <param name="context">The streaming context</param>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)

            m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2ModbusRS485NetworkGfxConfigurationAnalyzer)(Me)
        End Sub

#End Region

#Region " Shared Properties "

        ''' <summary>
        ''' Overridden only to attach IdentityKeyRelatedProperty, so the name feeds the key that
        ''' device resources record for their attached network.
        ''' </summary>
        <IdentityKeyRelatedProperty(True)>
        Public Overrides ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                Return MyBase.ObjectName
            End Get
        End Property

#End Region


#Region " Identity "
        ''' <summary>
        ''' The runtime type name, so a subclass gets its own identity family.
        ''' </summary>
        Public ReadOnly Property IdentityFamily As String Implements IIdentityKeyDriven.IdentityFamily
            Get
                Return Me.GetType().Name
            End Get
        End Property

        Private ReadOnly Property IComponentFormatParameterProvider_FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                Return Me.GetComponentFormatParameters()
            End Get
        End Property

        Private ReadOnly Property IGfxConfigurableObject_Id As String Implements IGfxConfigurableObject.Id
            Get
                Return Me.GetResourceConfigurationId()
            End Get
        End Property

        ''' <summary>
        ''' Reads through the GetKey implementation, so Key and GetKey always agree.
        ''' </summary>
        Private ReadOnly Property IIdentityKeyAware_Key As String Implements IIdentityKeyAware.Key
            Get
                Return IObjectPropertyContainerIdentityKeyDriven_GetKey()
            End Get
        End Property

        ''' <summary>
        ''' GetAttachedNetwork in the device resource reads this same key to set and compare its
        ''' baseline.
        ''' </summary>
        Private Function IObjectPropertyContainerIdentityKeyDriven_GetKey() As String Implements IIdentityKeyProvider.GetKey
            Return Me.GetResourceIdentityKey()
        End Function

        Private Sub IIdentityKeyDriven_ValidateKey() Implements IIdentityKeyDriven.ValidateKey
            Me.ValidateResourceIdentityKey()
        End Sub

        Private Function IIdentityKeyDriven_GetKeySiblings() As List(Of IIdentityKeyDriven) Implements IIdentityKeyDriven.GetKeySiblings
            Return Me.GetResourceIdentityKeySiblings()
        End Function

        Private Function IObjectPropertyContainerIdentityKeyDriven_GetKeyRelatedProperties() As List(Of ObjectProperty) Implements IObjectPropertyContainerIdentityKeyDriven.GetKeyRelatedProperties
            Return Me.GetResourceIdentityKeyRelatedProperties()
        End Function

        Private Sub IIdentityKeyAware_SetKey(key As String) Implements IIdentityKeyAware.SetKey
            Me.SetResourceIdentityKey(key)
        End Sub

#End Region

#Region " Block Integration "

        ''' <summary>
        ''' Returns the handler created in the constructors.
        ''' </summary>
        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2ConfigurableResource.ConfigurationDataHandler
            Get
                Return m_ConfigurationDataHandler
            End Get
        End Property

        ''' <summary>
        ''' Never returns Nothing. The list is empty when no write request can be built.
        ''' </summary>
        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurableResource.ProvideWriteRequests
            Dim res As New List(Of IP2ConfigurationRequest)
            Dim request = Me.CreateDeviceConfigurationWriteRequest()

            If request IsNot Nothing Then
                res.Add(request)
            End If

            Return res
        End Function

        ''' <summary>
        ''' Only the device configuration read is added, with no points metadata read. The list
        ''' holds zero or one request.
        ''' </summary>
        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurableResource.ProvideReadRequests
            Dim res As New List(Of IP2ConfigurationRequest)
            Dim request = Me.CreateDeviceConfigurationReadRequest()

            If request IsNot Nothing Then
                res.Add(request)
            End If

            Return res
        End Function

        ''' <summary>
        ''' Empty when no delete request can be built, otherwise a single request.
        ''' </summary>
        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurableResource.ProvideDeleteRequests
            Dim res As New List(Of IP2ConfigurationRequest)
            Dim request = Me.CreateDeviceConfigurationDeleteRequest()
            If request IsNot Nothing Then
                res.Add(request)
            End If

            Return res
        End Function
#End Region

#Region " Import Integration "

        ''' <summary>
        ''' Named by the ObjectImportHandlerProvider attribute on the class. Each call returns a new
        ''' handler for the given project.
        ''' </summary>
        Private Shared Function ProvideImportHandler(project As Project) As ImportHandler
            Return New IP2ModbusRS485NetworkImportHandler(project)
        End Function

#End Region

    End Class
End Namespace
