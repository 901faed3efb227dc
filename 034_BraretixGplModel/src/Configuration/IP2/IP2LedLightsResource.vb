' Models the IP2 LED lights resource, which its attributes give a default mode of Off and mark as
' not eligible for change detection. Its only device traffic is a single gfx configuration write;
' the read and delete lists are always empty. Configuration data goes through a generic handler
' parameterized with the LED lights gfx analyzer, and one LedLights runtime object is built from
' the Write request.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2

    ''' <summary>
    ''' A <see cref="IPResource"/> type for LED Lights <see cref="IP2Platform"/>
    ''' </summary>
    <Serializable>
    <PlatformResource(GetType(IP2Platform))>
    <Description("LED Lights")>
    <ResourceConfigurationInfo("LedLights")>
    <ResourceBlockInfo(GetType(IP2LedLights))>
    <DefaultResourceMode(ResourceMode.Off)>
    <ChangeDetectionEligible(False)>
    <ObjectJsonWriter(GetType(IP2LedLightsResourceGfxJsonWriter))>
    Public Class IP2LedLightsResource
        Inherits IPResource
        Implements IIP2Resource
        Implements IIP2RuntimeObjectsProvider

        '======================================================================================================================================================

#Region "Members"

        ''' <summary>
        ''' This field is not serialized. VB runs this initializer in both constructors, the
        ''' deserialization one included, so a loaded instance gets a new handler bound to itself.
        ''' </summary>
        <NonSerialized()>
        Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2LedLightsGfxConfigurationAnalyzer)(Me)

#End Region

#Region "Properties"

        ''' <summary>
        ''' Browsable(False) hides this property from property grids. The value is looked up in the
        ''' property bag by the key ObjectDescription, and the cast throws if that entry holds
        ''' another property type.
        ''' </summary>
        <Browsable(False)>
        Public Overrides ReadOnly Property ObjectDescription As ReflectionMemberProperty(Of String)
            Get
                Return CType(Me.Properties("ObjectDescription"), ReflectionMemberProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' This private interface implementation is reachable only through the interface, and like
        ''' Id below it defers to the shared IP2 resource extensions.
        ''' </summary>
        Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                Return IP2ResourceExtensions.GetComponentFormatParameters(Me)
            End Get
        End Property

        Private ReadOnly Property Id As String Implements IGfxConfigurableObject.Id
            Get
                Return IP2ResourceExtensions.GetResourceConfigurationId(Me)
            End Get
        End Property

        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
            Get
                Return m_ConfigurationDataHandler
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Creates a new <see cref="IP2LedLightsResource"/> instance.
        ''' </summary>
        ''' <param name="index">The <see cref="IP2LedLightsResource"/> index.</param>
        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Custom deserialization constructor
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Methods"

        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
            Dim requests As New List(Of IP2ConfigurationRequest)

            ' The list holds one request, or none when the extension returns Nothing.
            Dim request = IP2ResourceExtensions.CreateDeviceConfigurationWriteRequest(Me)
            If (request IsNot Nothing) Then
                requests.Add(request)
            End If

            Return requests
        End Function

        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
            ' Always returns an empty list, so no reads are issued for this resource; deletes
            ' below behave the same way.
            Return New List(Of IP2ConfigurationRequest)
        End Function

        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
            Return New List(Of IP2ConfigurationRequest)
        End Function

        Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
            ' Builds a single runtime object of type LedLights from this resource's Write request.
            Return New IP2RuntimeObjectCollection({
                IP2ResourceExtensions.CreateRuntimeObjectFromRequest(Me, IP2RuntimeObjectType.LedLights, "Write")
            })
        End Function

#End Region

    End Class
End Namespace
