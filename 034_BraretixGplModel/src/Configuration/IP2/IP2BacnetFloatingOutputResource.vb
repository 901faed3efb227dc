' Models an IP2-platform floating output resource on top of the BACnet/IP floating output
' resource, supplying what the IP2 resource, runtime object and binding URI interfaces ask for.
' Write, read and delete request lists, the runtime object and the binding URI all come from
' extension helpers on the resource. The runtime object and the binding URI both point at the same
' "Write" component request. Template formatting gets a floatingId and a moduleId. The floating id
' and the hardware index helpers share one numbering, where the module number times 100 is added
' to a two-digit position within the module.
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.ObjectRead.Json


Imports Braretix.Gpl.Model.Shapes.Blocks.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2

Namespace Configuration.IP2

    <Serializable()>
    <PlatformInheritedSurrogate()>
    <IP2DevicePackageRequirement("com.braretix.dcaf.extensioniomodule")>
    <ResourceBlockInfo(GetType(IP2BacnetFloatingOutput))>
    <PlatformResource(GetType(IP2Platform))>
    <ObjectJsonWriter(GetType(IP2FloatingOutputResourceGfxJsonWriter))>
    <ObjectJsonReader(GetType(IP2FloatingOutputResourceGfxJsonReader))>
    Public Class IP2BacnetFloatingOutputResource
        Inherits IP.BacnetIPFloatingOutputResource
        Implements IIP2Resource
        Implements IIP2RuntimeObjectsProvider
        Implements IIP2BindingUriProvider

        ''' <summary>
        ''' Kept out of serialized data. In VB the field initializer runs in whichever constructor
        ''' is used, including the deserialization one, so each instance still gets a fresh handler
        ''' tied to itself.
        ''' </summary>
        <NonSerialized>
        Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of ChangeDetection.IP2FloatingOutputGfxConfigurationAnalyzer)(Me)

        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
            Get
                Return Me.m_ConfigurationDataHandler
            End Get
        End Property

        Private ReadOnly Property FormatParameters As Dictionary(Of String, DeviceTemplates.ComponentFormatParameter) Implements DeviceTemplates.IComponentFormatParameterProvider.FormatParameters
            Get
                Dim dictionary = Me.GetComponentFormatParameters()

                ' Dictionary.Add throws if the key is already present, so
                ' GetComponentFormatParameters must not already supply floatingId or moduleId.
                ' floatingId pairs its value with a regex pattern so that the value can be read
                ' back out of formatted text.
                dictionary.Add("floatingId", New DeviceTemplates.ComponentFormatParameter(Me.GetFormatParameterFloatingId(), Me.GetPatternFormatParameterFloatingId))

                dictionary.Add("moduleId", New DeviceTemplates.ComponentFormatParameter(CStr(GetParentModuleNumber())))

                Return dictionary
            End Get
        End Property

        Private ReadOnly Property Id As String Implements Synchronization.IGfxConfigurableObject.Id
            Get
                Return GetResourceConfigurationId()
            End Get
        End Property

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Each Provide method returns zero or one request. When the helper returns Nothing, the
        ''' list is left empty rather than holding a null entry.
        ''' </summary>
        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
            Dim list As New List(Of IP2ConfigurationRequest)
            Dim req = Me.CreateDeviceConfigurationWriteRequest()
            If req IsNot Nothing Then list.Add(req)
            Return list
        End Function

        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
            Dim list As New List(Of IP2ConfigurationRequest)
            Dim req = Me.CreateDeviceConfigurationReadRequest()
            If req IsNot Nothing Then list.Add(req)
            Return list
        End Function

        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
            Dim list As New List(Of IP2ConfigurationRequest)()
            Dim req = Me.CreateDeviceConfigurationDeleteRequest()
            If req IsNot Nothing Then list.Add(req)
            Return list
        End Function

        ''' <summary>
        ''' Uses the index argument, not this resource's own Index. For example, index 104 gives
        ''' (104 + 1) Mod 100 = 5, and index 99 gives 0.
        ''' </summary>
        Public Function GetHardwareOutputResourceHardwareId(index As Integer) As Integer
            Return (index + 1) Mod 100
        End Function

        Public Function GetHardwareOutputResourceIndex(hardwareId As Integer) As Integer
            Return GetHardwareOutputResourceIndex(GetParentModuleNumber(), hardwareId)
        End Function

        ''' <summary>
        ''' Reverses the hardware id formula. Module 1 with hardware id 5 gives 1 * 100 + 5 - 1 =
        ''' 104, and index 104 maps back to hardware id 5.
        ''' </summary>
        Public Function GetHardwareOutputResourceIndex(moduleNumber As Integer, hardwareId As Integer) As Integer
            Return ((moduleNumber * 100) + hardwareId) - 1
        End Function

        Public Function GetFloatingId() As String
            ' Applies the same formula as GetHardwareOutputResourceHardwareId to this resource's
            ' own Index and returns the result as text.
            Return CStr((MyBase.Index + 1) Mod 100)
        End Function

        Private Function GetFormatParameterFloatingId() As String
            Return GetFloatingId()
        End Function

        Private Function GetPatternFormatParameterFloatingId() As String
            ' The named group floatingId captures one or more digits, which matches the digit-only
            ' strings that GetFloatingId produces.
            Return "(?<floatingId>\d+)"
        End Function

        Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
            ' Returns a single FloatingOutput runtime object built from the "Write" request, the
            ' same request that GetBindingAbsoluteUri resolves.
            Return New IP2RuntimeObjectCollection(
                New IP2RuntimeObject() {
                    Me.CreateRuntimeObjectFromRequest(
                        IP2RuntimeObjectType.FloatingOutput,
                        "Write")})
        End Function

        Private Function GetBindingAbsoluteUri() As String Implements IIP2BindingUriProvider.GetBindingAbsoluteUri
            Return GetComponentRequestAbsoluteUri("Write")
        End Function

    End Class

End Namespace
