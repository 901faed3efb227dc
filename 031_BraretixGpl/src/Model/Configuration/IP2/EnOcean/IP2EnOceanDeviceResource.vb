' Configures an IP2 EnOcean device on its controller. The three Provide methods take the device
' configuration write, read and delete requests built by extension methods on this resource, and
' return each in a list of at most one request. The CreatePoint override makes the points that the
' base EnOcean resource creates into IP2EnOceanPoint objects. The configuration data handler is
' given this instance and uses IP2EnOceanDeviceGfxConfigurationAnalyzer for it. The format
' parameters and the configuration id also come from extension methods.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Configuration.IP2.EnOcean.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP.EnOcean
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization.EnOcean
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json

Namespace Model.Configuration.IP2.EnOcean
''' <summary>
''' EnOcean device (IP2): configured on the controller through its "Read"/"Write" requests; its
''' points are IP2EnOceanPoint.
''' </summary>
<Serializable>
<PlatformInheritedSurrogate()>
<ResourceBlockInfo(GetType(Shapes.Blocks.IP2.EnOcean.IP2EnOceanDevice))>
<PlatformResource(GetType(IP2Platform))>
<ObjectJsonWriter(GetType(IP2EnOceanDeviceResourceGfxJsonWriter))>
<ObjectJsonReader(GetType(IP2EnOceanDeviceResourceGfxJsonReader))>
Public Class IP2EnOceanDeviceResource
    Inherits EnOceanDeviceResource
    Implements IIP2Resource

    ''' <summary>
    ''' Kept out of serialization; the field initializer runs in both constructors.
    ''' </summary>
    <NonSerialized>
    Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2EnOceanDeviceGfxConfigurationAnalyzer)(Me)

    Public Sub New(index As Integer)
        MyBase.New(index)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Private members that implement an interface can be reached only through that interface, so a
    ''' caller has to use the resource as IComponentFormatParameterProvider or
    ''' IGfxConfigurableObject.
    ''' </summary>
    Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
        Get
            Return Me.GetComponentFormatParameters()
        End Get
    End Property

    Private ReadOnly Property Id As String Implements IGfxConfigurableObject.Id
        Get
            Return Me.GetResourceConfigurationId()
        End Get
    End Property

    Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
        Get
            Return m_ConfigurationDataHandler
        End Get
    End Property

    ''' <summary>
    ''' The base resource creates its points through this override, so each point it builds from an
    ''' input info is an IP2EnOceanPoint.
    ''' </summary>
    Protected Overrides Function CreatePoint(inputInfo As EnOceanDeviceInputInfo) As EnOceanPoint
        Return New IP2EnOceanPoint(inputInfo)
    End Function

    ''' <summary>
    ''' If the write request can't be built, the result is an empty list, so a caller that loops
    ''' over it sends nothing for this device.
    ''' </summary>
    Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
        Return ToList(Me.CreateDeviceConfigurationWriteRequest())
    End Function

    Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
        Return ToList(Me.CreateDeviceConfigurationReadRequest())
    End Function

    Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
        Return ToList(Me.CreateDeviceConfigurationDeleteRequest())
    End Function

    ''' <summary>
    ''' A request that can't be created (Nothing) leaves the list empty.
    ''' </summary>
    Private Shared Function ToList(request As IP2ConfigurationRequest) As List(Of IP2ConfigurationRequest)
        ' Each call builds a new list, so a caller that adds to it changes no other call's result.
        Dim requests As New List(Of IP2ConfigurationRequest)
        If request IsNot Nothing Then
            requests.Add(request)
        End If
        Return requests
    End Function
End Class
End Namespace
