' Models the IP2 multi sensor module, which extends the IP module with a motion input. A shadowing
' shared property and an override of GetSupportedInputTypes expose the four IP2 input types. Setup
' adds the motion input after the base has created its own inputs. Both constructors build a
' generic configuration data handler, and the module number in the format parameters is Index + 1.
' The IP2 pipeline gets the write, read and delete requests from this module, plus one MultiSensor
' runtime object built from the "Write" request.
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

Namespace Configuration.IP2
    ''' <summary>
    ''' Multi sensor module of an IP2 device, configured through its "Write" request. Its inputs
    ''' are <see cref="IP2MultiSensorBacnetObjectResource"/>s; unlike the IP module it also has the
    ''' motion input.
    ''' </summary>
    <Serializable>
    <PlatformInheritedSurrogate>
    <IP2DevicePackageRequirement("com.braretix.dcaf.subnet")>
    <ResourceBlockInfo(GetType(IP2MultiSensor))>
    <PlatformResource(GetType(IP2Platform))>
    <ObjectJsonWriter(GetType(IP2MultiSensorResourceGfxJsonWriter))>
    <ObjectJsonReader(GetType(IP2MultiSensorResourceGfxJsonReader))>
    Public Class IP2MultiSensorResource
        Inherits IPMultiSensorResource
        Implements IIP2Resource
        Implements IIP2RuntimeObjectsProvider

        ''' <summary>
        ''' Four input types in a fixed array, handed out as a read-only collection. Every call
        ''' returns the same instance.
        ''' </summary>
        Private Shared ReadOnly _SupportedInputTypes As IReadOnlyCollection(Of IPMultiSensorInputType) = New IPMultiSensorInputType() {
            IPMultiSensorInputType.SensorTemperature,
            IPMultiSensorInputType.SensorIlluminance,
            IPMultiSensorInputType.RemoteTemperature,
            IPMultiSensorInputType.SensorMotion
        }

        ''' <summary>
        ''' Handler built by each constructor with IP2MultiSensorGfxConfigurationAnalyzer. It is not
        ''' serialized, so the deserializing constructor makes it again.
        ''' </summary>
        <NonSerialized>
        Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler

        ''' <summary>
        ''' Input types of the IP2 module: the IP ones and the motion input.
        ''' </summary>
        Public Shared Shadows ReadOnly Property SupportedInputTypes As IReadOnlyCollection(Of IPMultiSensorInputType)
            Get
                Return _SupportedInputTypes
            End Get
        End Property

        Public Sub New(index As Integer)
            MyBase.New(index)
            m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2MultiSensorGfxConfigurationAnalyzer)(Me)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
            ' NonSerialized fields are not restored by deserialization.
            m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2MultiSensorGfxConfigurationAnalyzer)(Me)
        End Sub

        Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                Dim parameters As Dictionary(Of String, ComponentFormatParameter) = Me.GetComponentFormatParameters()
                ' The module number is one-based: Index 0 gives "1" and Index 3 gives "4". The
                ' regex describes it as one or more digits.
                parameters.Add("moduleId", New ComponentFormatParameter(CStr(Index + 1), "(?<moduleId>\d+)"))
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

        Protected Overrides Sub InternalSetupResource()
            ' The base setup runs first, so the motion input is added to the inputs the base has
            ' already created.
            MyBase.InternalSetupResource()
            ' The base creates the IP inputs; the motion input is the IP2 one.
            Me.GetInputResource(IPMultiSensorInputType.SensorMotion, True)
        End Sub

        ''' <summary>
        ''' Overrides the instance method so that code holding the module as its base type still
        ''' gets the IP2 set. The Shared Shadows property alone is bound by the type named at the
        ''' call site.
        ''' </summary>
        Public Overrides Function GetSupportedInputTypes() As IReadOnlyCollection(Of IPMultiSensorInputType)
            Return SupportedInputTypes
        End Function

        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
            ' Each request method returns the one request built for this module, or an empty list
            ' if the extension returns Nothing.
            Return ListOf(Me.CreateDeviceConfigurationWriteRequest())
        End Function

        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
            Return ListOf(Me.CreateDeviceConfigurationReadRequest())
        End Function

        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
            Return ListOf(Me.CreateDeviceConfigurationDeleteRequest())
        End Function

        Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
            ' A single runtime object of type MultiSensor, built from the module's "Write"
            ' request.
            Return New IP2RuntimeObjectCollection(New IP2RuntimeObject() {Me.CreateRuntimeObjectFromRequest(IP2RuntimeObjectType.MultiSensor, "Write")})
        End Function
    End Class
End Namespace
