' Models an IO module on the IP2 platform, on top of the BACnet IP IO module resource, and adds
' IP2 configuration handling, Gfx JSON reader and writer types, and device configuration request
' providers. Its format parameters come from GetComponentFormatParameters unchanged, and its
' configuration id comes from GetResourceConfigurationId. IP2BacnetHardwareOutputResource
' refreshes its BACnet hardware IO binding when a single-ownership relation from an instance of
' this class is added.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Namespace Configuration.IP2

    <Serializable>
    <PlatformInheritedSurrogate>
    <IP2DevicePackageRequirement("com.braretix.dcaf.extensioniomodule")>
    <ResourceConfigurationInfo("BacnetIOModule")>
    <PlatformResource(GetType(IP2Platform))>
    <[Shared].ObjectWrite.Json.ObjectJsonWriter(GetType(Synchronization.IP2IOModuleResourceGfxJsonWriter))>
    <[Shared].ObjectRead.Json.ObjectJsonReader(GetType(Synchronization.IP2IOModuleResourceGfxJsonReader))>
    Public Class IP2BacnetIOModuleResource

        Inherits BacnetIPIOModuleResource

        Implements IIP2Resource

        ''' <summary>
        ''' The field initializer runs in both constructors and uses the IO module change analyzer;
        ''' the handler is not serialized, so a deserialized module gets a new one.
        ''' </summary>
        <NonSerialized>
        Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of ChangeDetection.IP2IOModuleGfxConfigurationAnalyzer)(Me)

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Unlike the hardware output resource, this adds no hardware, module, object type or
        ''' binding parameters.
        ''' </summary>
        Private ReadOnly Property IComponentFormatParameterProvider_FormatParameters As Dictionary(Of String, DeviceTemplates.ComponentFormatParameter) Implements DeviceTemplates.IComponentFormatParameterProvider.FormatParameters
            Get
                Return Me.GetComponentFormatParameters()
            End Get
        End Property

        Private ReadOnly Property IGfxConfigurableObject_Id As String Implements IGfxConfigurableObject.Id
            Get
                Return Me.GetResourceConfigurationId()
            End Get
        End Property

        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2ResourceConfigurationDataHandlerProvider.ConfigurationDataHandler
            Get
                Return Me.m_ConfigurationDataHandler
            End Get
        End Property

        ''' <summary>
        ''' This provider and the two below each wrap at most one request: the list is empty when
        ''' the Create method returns Nothing, and the list itself is never Nothing.
        ''' </summary>
        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurationRequestProvider.ProvideWriteRequests
            Dim writeRequests = New List(Of IP2ConfigurationRequest)()

            Dim writeRequest = Me.CreateDeviceConfigurationWriteRequest()
            If writeRequest IsNot Nothing Then
                writeRequests.Add(writeRequest)
            End If

            Return writeRequests
        End Function

        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurationRequestProvider.ProvideReadRequests
            Dim readRequests = New List(Of IP2ConfigurationRequest)()

            Dim readRequest = Me.CreateDeviceConfigurationReadRequest()
            If readRequest IsNot Nothing Then
                readRequests.Add(readRequest)
            End If

            Return readRequests
        End Function

        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2ConfigurationRequestProvider.ProvideDeleteRequests
            Dim deleteRequests = New List(Of IP2ConfigurationRequest)()

            Dim deleteRequest = Me.CreateDeviceConfigurationDeleteRequest()
            If deleteRequest IsNot Nothing Then
                deleteRequests.Add(deleteRequest)
            End If

            Return deleteRequests
        End Function

    End Class

End Namespace
