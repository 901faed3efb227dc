' Models an EnOcean point and the device-learning exchange with an IP2 controller's REST services.
' The point and learn-info classes override inherited properties only to attach attributes, and
' return the base values unchanged. Each model class names its JSON reader, and each reader names
' an attribute provider that hides or renames properties; this chain is how ObjectJsonHelper maps
' response JSON onto the model. IP2EnOceanDeviceLearnManager replaces the inherited manager's
' steps with API version 2 calls: a POST starts learning and returns a job id, that id is then
' polled or cancelled, and the learned device is read into DeviceId, EquipmentProfile and RSSI.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.IP2ConfigurationSynchronizationArea
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization.EnOcean
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Model.Configuration.IP2.EnOcean

''' <summary>
''' Represent an EnOcean point used for communicaton with a controller.
''' </summary>
''' <remarks></remarks>
<Serializable> _
<DefaultName("EnOcean Point")> _
<PlatformInheritedSurrogateAttribute()> _
<ObjectJsonWriter(GetType(IP2EnOceanPointJsonWriter))> _
<ObjectJsonReader(GetType(IP2EnOceanPointJsonReader))> _
Public Class IP2EnOceanPoint
    Inherits GPL.Model.Configuration.IP.EnOcean.EnOceanPoint

#Region "Contructors"

    ''' <summary>
    ''' EnOceanPoint Ctor only to be used for deserialization
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal deviceInputInfo As Common.EnOceanDeviceInputInfo)
        ' All state setup is left to the base point constructor, because this class adds no fields
        ' of its own.
        MyBase.new(deviceInputInfo)
    End Sub

    ''' <summary>
    ''' EnOceanPoint Ctor Used for serialization
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Restores the inherited state from the serialization stream; the class has no fields of
        ' its own, so nothing else needs restoring.
        MyBase.new(info, context)
    End Sub

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Offset (scaling, zero-offset) used for scaling point value.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <ValueRepresentationAttribute(ValueRepresentation.Text)> _
    Public Overrides ReadOnly Property Offset As Network.Data.PropertyWithUnits(Of Single)
        Get
            ' Offset, Range and Options are overridden only so the text value-representation
            ' attribute applies to them. Each getter returns the inherited property object
            ' unchanged, so reads and writes still reach the base.
            Return MyBase.Offset
        End Get
    End Property


    ''' <summary>
    ''' The range of the sensor
    ''' </summary>
    <ValueRepresentationAttribute(ValueRepresentation.Text)>
    Public Overrides ReadOnly Property Range As GenericProperty(Of Integer)
        Get
            Return MyBase.Range
        End Get
    End Property

    ''' <summary>
    ''' Option Mask that identifies readable, writable, etc.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <ValueRepresentationAttribute(ValueRepresentation.Text)> _
    Public Overrides ReadOnly Property Options As GenericProperty(Of Integer)
        Get
            Return MyBase.Options
        End Get
    End Property

    ''' <summary>
    ''' Reference to the BACnet Resource used to configure reading the point
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property ResourceReference As GenericProperty(Of IP.BacnetIPResourceReference)
        Get
            ' Returns the same base value, but Browsable(False) keeps the resource reference out
            ' of property grids. The point's JSON provider also hides it from JSON.
            Return MyBase.ResourceReference
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Holds one learned device as returned by the learned-device service. ReadLearnedDevice fills it
''' through the reader named here and then validates it.
''' </summary>
<ObjectJsonReader(GetType(IP2EnOceanDeviceLearnInfoJsonReader))> _
Public Class IP2EnOceanDeviceLearnInfo
    Inherits GPL.Model.Configuration.IP.EnOcean.EnOceanDeviceLearnInfo

#Region "Constructors"

    ''' <summary>
    ''' This constructor is mainly used for deserialization
    ''' </summary>
    Public Sub New()
        'Nothing to do
    End Sub

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' The empty string is the declared default. ReadLearnedDevice calls ResetToDefault on this
    ''' property when validation rejects the device type read from JSON.
    ''' </summary>
    <System.ComponentModel.DefaultValue("")>
    Public Overrides ReadOnly Property DeviceType As GenericProperty(Of String)
        Get
            Return MyBase.DeviceType
        End Get
    End Property

#End Region

End Class

Public Class IP2EnOceanDeviceLearnInfoJsonAttributeProvider
    Inherits ComponentJsonAttributeProvider

#Region "Public Methods"

    Public Overrides Function CanProvide(ByVal objectType As System.Type) As Boolean
        ' IsAssignableFrom makes the provider apply to IP2EnOceanDeviceLearnInfo and to any
        ' subclass of it.
        Return GetType(IP2EnOceanDeviceLearnInfo).IsAssignableFrom(objectType)
    End Function

#End Region

#Region "Overrides Methods"

    Public Overrides Sub GetPropertiesAttributes(ByVal container As IObjectPropertyContainer, ByVal propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
        MyBase.GetPropertiesAttributes(container, propertyAttributes)

        ' Any other container keeps only the attributes added by the base provider.
        Dim learnInfo As IP2EnOceanDeviceLearnInfo = TryCast(container, IP2EnOceanDeviceLearnInfo)
        If learnInfo IsNot Nothing Then
            ' Name and DeviceProfileName are excluded from JSON. The remaining three are bound to
            ' the hyphenated lowercase keys of the learned-device response; for example, a
            ' device-id key fills DeviceId.
            propertyAttributes.AddAttribute(learnInfo.Name, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(learnInfo.DeviceProfileName, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(learnInfo.DeviceId, New JsonPropertyNameAttribute("device-id"))
            propertyAttributes.AddAttribute(learnInfo.DeviceType, New JsonPropertyNameAttribute("device-type"))
            propertyAttributes.AddAttribute(learnInfo.RSSI, New JsonPropertyNameAttribute("rssi"))
        End If

    End Sub

#End Region
End Class

''' <summary>
''' Adds no logic of its own. The attribute links it to the provider above, so the learn-info JSON
''' keys resolve to model properties.
''' </summary>
<ObjectAttributeProvider(GetType(IP2EnOceanDeviceLearnInfoJsonAttributeProvider))> _
Public Class IP2EnOceanDeviceLearnInfoJsonReader
    Inherits ComponentJsonReader

#Region "Constructors"

    Public Sub New()
        'Nothing to do
    End Sub

#End Region

End Class

Public Class IP2EnOceanStartDeviceLearnResponseJsonAttributeProvider
    Inherits ComponentJsonAttributeProvider

#Region "Public Methods"

    Public Overrides Function CanProvide(ByVal objectType As System.Type) As Boolean
        Return GetType(IP2EnOceanStartDeviceLearnResponse).IsAssignableFrom(objectType)
    End Function

#End Region

#Region "Overrides Methods"

    Public Overrides Sub GetPropertiesAttributes(ByVal container As IObjectPropertyContainer, ByVal propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
        MyBase.GetPropertiesAttributes(container, propertyAttributes)

        Dim startLearnResponse As IP2EnOceanStartDeviceLearnResponse = TryCast(container, IP2EnOceanStartDeviceLearnResponse)
        If startLearnResponse IsNot Nothing Then
            ' The job id travels under the key job. StartLearnDevice returns this value, which is
            ' later used for polling and cancelling.
            propertyAttributes.AddAttribute(startLearnResponse.JobId, New JsonPropertyNameAttribute("job"))
        End If

    End Sub

#End Region
End Class

<ObjectAttributeProvider(GetType(IP2EnOceanStartDeviceLearnResponseJsonAttributeProvider))> _
Public Class IP2EnOceanStartDeviceLearnResponseJsonReader
    Inherits ComponentJsonReader

#Region "Constructors"

    Public Sub New()
        'Nothing to do
    End Sub

#End Region
#Region "Public Properties"

    ''' <summary>
    ''' Typed view of the base ObjectToRead. The getter's CType throws InvalidCastException if a
    ''' different type was stored.
    ''' </summary>
    Public Shadows Property ObjectToRead As IP2EnOceanStartDeviceLearnResponse
        Get
            Return CType(MyBase.ObjectToRead, IP2EnOceanStartDeviceLearnResponse)
        End Get
        Set(value As IP2EnOceanStartDeviceLearnResponse)
            MyBase.ObjectToRead = value
        End Set
    End Property

#End Region
#Region "Overrides Methods Methods"

    Public Overrides Function CanRead(ByVal objectType As System.Type) As Boolean
        Return GetType(IP2EnOceanStartDeviceLearnResponse).IsAssignableFrom(objectType)
    End Function

#End Region
End Class

''' <summary>
''' An empty subclass whose attribute makes ObjectJsonHelper use the start-response reader, and
''' through that reader the job key mapping.
''' </summary>
<ObjectJsonReader(GetType(IP2EnOceanStartDeviceLearnResponseJsonReader))> _
Public Class IP2EnOceanStartDeviceLearnResponse
    Inherits GPL.Model.Configuration.IP.EnOcean.EnOceanStartDeviceLearnResponse

#Region "Constructors"

    Public Sub New()
        'Nothing to do
    End Sub

#End Region

End Class

Public Class IP2EnOceanDeviceLearnManager
    Inherits GPL.Model.Configuration.IP.EnOcean.EnOceanDeviceLearnManager

#Region "Fields"

    ''' <summary>
    ''' Paths are relative to the device's REST service. The {0} placeholders take the job id
    ''' through String.Format, so job 17 is cancelled at services/jobs/jobs/17/cancel.
    ''' </summary>
    Private _StartLearnRestPath As String = "services/enocean/learn-device"
    Private Const LearnedDevicesRestPath = "services/enocean/learned-device"
    Private Const JobStateRestPath = "services/jobs/jobs/{0}"
    Private _StopJobRestPath As String = "services/jobs/jobs/{0}/cancel"

#End Region

#Region "Properties"

    Private ReadOnly Property StartLearnRestPath As String
        Get
            Return _StartLearnRestPath
        End Get
    End Property

    Private ReadOnly Property StopJobRestPath As String
        Get
            Return _StopJobRestPath
        End Get
    End Property

    Private Property Logger As NLog.Logger = NLog.LogManager.GetLogger("IP2EnOceanDeviceLearnManager")

#End Region

#Region " Constructor "

    Public Sub New(ByVal device As Network.Data.IDevice, ByVal learnParameters As IP.EnOcean.EnOceanDeviceStartLearnRequestParameters)
        ' Passes Nothing as the synchronization object and leaves its handling to the base
        ' manager.
        Me.New(device, Nothing, learnParameters)
    End Sub

    Public Sub New(ByVal device As Network.Data.IDevice, ByVal synchronizationObject As System.ComponentModel.ISynchronizeInvoke, ByVal learnParameters As IP.EnOcean.EnOceanDeviceStartLearnRequestParameters)
        MyBase.New(device, synchronizationObject, learnParameters)
    End Sub

#End Region

#Region "Overrided Methods"

    ''' <inheritdoc/>
    Protected Overrides Function StartLearnDevice() As String
        Dim request As New Network.Data.Rest.Requests.GenericPostRequest
        ' The request accepts only API version 2. No body is set, so the POST itself is what
        ' starts learning.
        request.ApiVersions = {2}
        request.ResourcePath = StartLearnRestPath

        Dim startLearnType As New IP2EnOceanStartDeviceLearnResponse
        Dim restResponse = Device.GetService(Of Network.Data.Rest.Services.IRestCommunicationService).SendRequest(request)

        ' The raw response content is parsed into the start response, whose provider maps the job
        ' key to JobId.
        ObjectJsonHelper.ReadFromJson(startLearnType, restResponse.Content)

        Return startLearnType.JobId.Value
    End Function

    Protected Overrides Sub ReadLearnedDevice()

        Try
            Dim learnedDevices As New IP2EnOceanDeviceLearnInfo

            ' Sends a GET at API version 2. Only the raw Content is used afterwards, so the
            ' List(Of String) type argument does not shape the result.
            Dim restResponse As RestSharp.IRestResponse(Of List(Of String)) = Device.GetService(Of Network.Data.Rest.Services.IRestCommunicationService).SendGetRequest(Of List(Of String))(LearnedDevicesRestPath, 2)
            ObjectJsonHelper.ReadFromJson(learnedDevices, restResponse.Content)

            Try
                ' If validation fails with ArgumentException, the device type is reset to its
                ' default and validation runs once more. A second failure, or any other exception,
                ' drops to the outer catch.
                learnedDevices.ValidateProperties()
            Catch ex As ArgumentException
                ' Invalid Device Type
                learnedDevices.DeviceType.ResetToDefault()
                learnedDevices.ValidateProperties()
            End Try

            ' This point is reached only after validation succeeds. A failed read therefore leaves
            ' DeviceId, EquipmentProfile and RSSI unchanged and reports through ErrorMessage
            ' instead.
            DeviceId = learnedDevices.DeviceId.Value
            EquipmentProfile = learnedDevices.GetDeviceType()
            RSSI = learnedDevices.RSSI.Value

        Catch ex As Exception
            ' Most likely a time out occured.
            ErrorMessage = ex.Message
            ' The exception is logged and not rethrown, so callers learn of the failure only
            ' through ErrorMessage.
            Logger.Debug("ReadLearnedDevice", ex)
        End Try

    End Sub

    ''' <inheritdoc/>
    Protected Overrides Sub StopJob(ByVal jobId As String)
        Dim request As New Network.Data.Rest.Requests.GenericPostRequest
        request.ApiVersions = {2}
        request.ResourcePath = String.Format(StopJobRestPath, jobId)

        ' The response is not inspected, and nothing here catches exceptions, so a failed send
        ' reaches the caller.
        Dim restResponse = Device.GetService(Of Network.Data.Rest.Services.IRestCommunicationService).SendRequest(request)

    End Sub

    Protected Overrides Function GetJobState(ByVal jobId As String) As IP.BacnetIPJobState
        'get job progress for add
        Dim state As New IP2JobState()

        Try
            ' Polls the job at API version 2 and parses the response content into an IP2JobState.
            Dim restResponse As RestSharp.IRestResponse(Of List(Of String)) = Device.GetService(Of Network.Data.Rest.Services.IRestCommunicationService).SendGetRequest(Of List(Of String))(String.Format(JobStateRestPath, jobId), 2)
            ObjectJsonHelper.ReadFromJson(state, restResponse.Content)

            Logger.Debug($"GetJobState ID={jobId}: {state.ToString}")
        Catch ex As Exception
            '' Simulate the job finished to exit device learning
            state.Progress.Value = 100
            ' Any failure, whether in sending, parsing or logging, is reported as a job at 100
            ' percent and Completed. The caller therefore cannot tell a failed poll from a
            ' finished job.
            state.Status.Value = IP2JobStatus.Completed
            Logger.Debug($"GetJobState ID={jobId} Exception.", ex)
        End Try

        Return state
    End Function

#End Region

End Class

End Namespace
