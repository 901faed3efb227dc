' Models the sunblind output of a light and sunblind module as an IP2 resource and supplies what
' the IP2 configuration pipeline asks of it. Both constructors build a generic configuration data
' handler over the resource, because that field is not serialized. The format parameters add the
' module number and the output number to the common set. The device configuration write, read and
' delete requests draw their URIs from these parameters. When the owning module is related, the
' output refreshes the bindings of its output object resources, and its single runtime object is
' built from the "WriteSunblindOutput" request.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Serialization

Namespace Configuration.IP2
    ''' <summary>
    ''' Sunblind output of a light and sunblind module on an IP2 device, configured through the
    ''' "WriteLightSunblind" and "WriteSunblindOutput" requests.
    ''' </summary>
    <Serializable>
    <PlatformInheritedSurrogate>
    <IP2DevicePackageRequirement("com.braretix.dcaf.bacnet")>
    <IP2DevicePackageRequirement("com.braretix.dcaf.subnet", "2.3")>
    <ResourceBlockInfo(GetType(IP2BacnetSunblindOutput))>
    <PlatformResource(GetType(IP2Platform))>
    <ObjectJsonWriter(GetType(IP2SunblindOutputResourceGfxJsonWriter))>
    <ObjectJsonReader(GetType(IP2SunblindOutputResourceGfxJsonReader))>
    Public Class IP2BacnetSunblindOutputResource
        Inherits BacnetIPSunblindOutputResource
        Implements IIP2Resource
        Implements IIP2RuntimeObjectsProvider

        ''' <summary>
        ''' Handler that analyzes this output's configuration data with
        ''' IP2SunblindOutputGfxConfigurationAnalyzer. It lives only in memory, so each constructor
        ''' rebuilds it.
        ''' </summary>
        <NonSerialized>
        Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler

        Public Sub New(index As Integer)
            MyBase.New(index)
            m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2SunblindOutputGfxConfigurationAnalyzer)(Me)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
            ' NonSerialized fields are not restored by deserialization.
            m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2SunblindOutputGfxConfigurationAnalyzer)(Me)
        End Sub

        ''' <summary>
        ''' Starts from the common component parameters and adds "moduleId" and "outputId".
        ''' Dictionary.Add throws if the common set already holds either key. The regex of each
        ''' parameter describes its value as one or more digits in a named group.
        ''' </summary>
        Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                Dim parameters As Dictionary(Of String, ComponentFormatParameter) = Me.GetComponentFormatParameters()
                parameters.Add("moduleId", New ComponentFormatParameter(CStr(GetModuleNumber()), "(?<moduleId>\d+)"))
                parameters.Add("outputId", New ComponentFormatParameter(GetOutputId(), "(?<outputId>\d+)"))
                Return parameters
            End Get
        End Property

        Private ReadOnly Property IGfxConfigurableObject_Id As String Implements IGfxConfigurableObject.Id
            Get
                Return Me.GetResourceConfigurationId()
            End Get
        End Property

        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
            Get
                Return m_ConfigurationDataHandler
            End Get
        End Property

        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
            ' Each Provide method returns a list holding the one request the extension builds, or
            ' an empty list where it builds none.
            Return ListOf(Me.CreateDeviceConfigurationWriteRequest())
        End Function

        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
            Return ListOf(Me.CreateDeviceConfigurationReadRequest())
        End Function

        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
            Return ListOf(Me.CreateDeviceConfigurationDeleteRequest())
        End Function

        Protected Overrides Sub NotifyRelationAdded(relation As ResourceRelationship)
            MyBase.NotifyRelationAdded(relation)
            ' Its module joins it after its objects: only now can their bindings be set up.
            If TypeOf relation.FromResource Is BacnetIPLightAndSunblindModuleResource Then
                ' Only relations from this output to sunblind output objects are taken, which is
                ' what lets the CType below succeed.
                For Each objectRelation In GetRelationsAsSource(GetType(IP2BacnetSunblindOutputObjectResource))
                    CType(objectRelation.ToResource, IP2BacnetSunblindOutputObjectResource).RefreshBindings()
                Next
            End If
        End Sub

        ''' <summary>
        ''' Output number relative to the owning module's sunblind output offset; without a module
        ''' the offset is 0.
        ''' </summary>
        Public Function GetOutputId() As String
            ' Without a module the null-conditional call yields Nothing, and If turns that into 0.
            ' Example: Index 5 with offset 4 gives 5 + 1 - 4 = "2"; Index 5 with no module gives
            ' "6".
            Dim bacnetOffset As Integer = If(GetModuleResource()?.GetSunblindOutputOffset(), 0)
            Return CStr(Index + 1 - bacnetOffset)
        End Function

        Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
            ' One runtime object of type SunblindOutput, built from the "WriteSunblindOutput"
            ' request.
            Return New IP2RuntimeObjectCollection(New IP2RuntimeObject() {Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.SunblindOutput, "WriteSunblindOutput")})
        End Function
    End Class
End Namespace
