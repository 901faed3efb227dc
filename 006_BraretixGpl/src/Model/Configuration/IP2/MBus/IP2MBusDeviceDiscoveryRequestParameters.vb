' Implements the IP2 variant of M-Bus discovery. A parameter type is serialized by a writer that
' renames its properties and hides the name. The same writer drops the meter limits outside
' primary mode and expands speed flags into a list of baud rates. A response type and a discovery
' manager complete the set, and the manager talks to the device over its REST service at API
' version 2. The manager turns those parameters into start requests and polls the discover-job
' endpoint once a second until it reports no job id. It also reads or cancels jobs by id, and
' points discovery reuses the device-discovery request narrowed to a single address and speed.
Imports Braretix.Shared.Properties
Imports System.Diagnostics.CodeAnalysis
Imports Braretix.Network.Data
Imports Braretix.Gpl.Network.Data.MBus
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Network.Data.Rest.Services
Imports Braretix.Shared
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Gpl.Model.Platforms
Imports Newtonsoft.Json.Linq

Namespace Model.Configuration.IP2.MBus
''' <summary>
''' Adds no members; the attribute sends its serialization through the writer below instead of the
''' inherited one.
''' </summary>
<ObjectJsonWriterAttribute(GetType(IP2MBusDeviceDiscoveryRequestParametersJsonWriter))>
Public Class IP2MBusDeviceDiscoveryRequestParameters
	Inherits Braretix.Gpl.Model.Configuration.IP.MBus.MBusDeviceDiscoveryRequestParameters
End Class

Public Class IP2MBusDeviceDiscoveryRequestParametersJsonAttributeProvider
	Inherits ComponentJsonAttributeProvider

	Public Overrides Function CanProvide(objectType As Type) As Boolean
		Return GetType(IP2MBusDeviceDiscoveryRequestParameters).IsAssignableFrom(objectType)
	End Function

	''' <summary>
	''' The base definitions are applied first, so the IP2-specific names added here sit on top of
	''' them.
	''' </summary>
	Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
		' Get base attributes definition
		MyBase.GetPropertiesAttributes(container, propertyAttributes)

		' Define specific attributes definition for IP2MBusDeviceDiscoveryRequestParameters
		Dim serializableContainer As IP2MBusDeviceDiscoveryRequestParameters = TryCast(container, IP2MBusDeviceDiscoveryRequestParameters)
		If serializableContainer IsNot Nothing Then
			' Name is hidden, so it never reaches the request body, while the other properties get
			' the device API's hyphenated names.
			propertyAttributes.AddAttribute(serializableContainer.Name, New JsonVisibleAttribute(False))
			propertyAttributes.AddAttribute(serializableContainer.DiscoveryMode, New JsonPropertyNameAttribute("discovery-mode"))
			propertyAttributes.AddAttribute(serializableContainer.MeterLow, New JsonPropertyNameAttribute("low-limit"))
			propertyAttributes.AddAttribute(serializableContainer.MeterHigh, New JsonPropertyNameAttribute("high-limit"))
			propertyAttributes.AddAttribute(serializableContainer.CommunicationSpeeds, New JsonPropertyNameAttribute("baudrate"))
			propertyAttributes.AddAttribute(serializableContainer.ClearCache, New JsonPropertyNameAttribute("clear-transients"))
		End If
	End Sub
End Class

<ObjectAttributeProvider(GetType(IP2MBusDeviceDiscoveryRequestParametersJsonAttributeProvider))>
Public Class IP2MBusDeviceDiscoveryRequestParametersJsonWriter
	Inherits ComponentJsonWriter

	Public Overloads Property ObjectToWrite() As IP2MBusDeviceDiscoveryRequestParameters
		Get
			Return DirectCast(MyBase.ObjectToWrite, IP2MBusDeviceDiscoveryRequestParameters)
		End Get
		Set(value As IP2MBusDeviceDiscoveryRequestParameters)
			MyBase.ObjectToWrite = value
		End Set
	End Property

	Public Overrides Function CanWrite(objectType As Type) As Boolean
		Return GetType(IP2MBusDeviceDiscoveryRequestParameters).IsAssignableFrom(objectType)
	End Function

	''' <summary>
	''' A property the base rejects stays rejected. MeterLow and MeterHigh are written only in
	''' primary mode: in any other mode the body carries no "low-limit" or "high-limit". Every other
	''' property follows the base decision.
	''' </summary>
	Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
		If Not MyBase.ShouldWriteProperty(prop) Then
			Return False
		Else
			Select Case True
				Case prop Is ObjectToWrite.MeterLow
					Return ObjectToWrite.DiscoveryMode.Value = Braretix.Gpl.Model.Configuration.IP.MBus.MBusDiscoveryMode.Primary
				Case prop Is ObjectToWrite.MeterHigh
					Return ObjectToWrite.DiscoveryMode.Value = Braretix.Gpl.Model.Configuration.IP.MBus.MBusDiscoveryMode.Primary
				Case Else
					Return True
			End Select
		End If
	End Function

	''' <summary>
	''' CommunicationSpeeds is a flag set, but the device expects a JSON array of numbers, so it is
	''' written by hand; all other properties use the base writer.
	''' </summary>
	Protected Overrides Sub WritePropertyToJObject(ByVal prop As ObjectProperty, node As JContainer)
		Select Case True
			Case prop Is ObjectToWrite.CommunicationSpeeds
				' The property is created at the JSON name resolved from the attributes, so it
				' lands under "baudrate".
				Dim jProp As JProperty = DirectCast(Json.JsonTools.CreatePropertyFromPath(node, MyBase.AttributeResolver.GetJsonPropertyName(prop)), JProperty)

				Dim arr As JArray = new JArray()

				' Each flag is tested separately and appended in ascending order. A value with
				' Speed2400 and Speed9600 set becomes [2400, 9600], and a value with no flags
				' becomes an empty array.
				if (prop.value And Braretix.Gpl.Model.Configuration.IP.MBus.MBusSerialSpeedFlags.Speed300) then arr.Add(300) 
				if (prop.value And Braretix.Gpl.Model.Configuration.IP.MBus.MBusSerialSpeedFlags.Speed600) then arr.add(600) 
				if (prop.value And Braretix.Gpl.Model.Configuration.IP.MBus.MBusSerialSpeedFlags.Speed1200) then arr.add(1200)
				if (prop.value And Braretix.Gpl.Model.Configuration.IP.MBus.MBusSerialSpeedFlags.Speed2400) then arr.add(2400)
				if (prop.value And Braretix.Gpl.Model.Configuration.IP.MBus.MBusSerialSpeedFlags.Speed4800) then arr.add(4800)
				if (prop.value And Braretix.Gpl.Model.Configuration.IP.MBus.MBusSerialSpeedFlags.Speed9600) then arr.add(9600)
				if (prop.value And Braretix.Gpl.Model.Configuration.IP.MBus.MBusSerialSpeedFlags.Speed19200) then arr.add(19200)
				if (prop.value And Braretix.Gpl.Model.Configuration.IP.MBus.MBusSerialSpeedFlags.Speed38400) then arr.add(38400)
				jProp.Value = arr
			case else
				MyBase.WritePropertyToJObject(prop, node)
		End Select
	End Sub
End Class

''' <summary>
''' Adds no members; the attribute routes reading through IP2MBusDeviceDiscoveryResponseJsonReader,
''' which maps the job id.
''' </summary>
<ObjectJsonReaderAttribute(GetType(IP2MBusDeviceDiscoveryResponseJsonReader))>
Public Class IP2MBusDeviceDiscoveryResponse
	Inherits Braretix.Gpl.Model.Configuration.IP.MBus.MBusDeviceDiscoveryResponse
End Class

<PlatformInheritedSurrogate>
Public Class IP2MBusDiscoveryManager
	Inherits Braretix.Gpl.Model.Configuration.IP.MBus.MBusDiscoveryManager

	''' <summary>
	''' Both discovery endpoints are relative paths sent with API version 2. Points discovery also
	''' goes through these two paths.
	''' </summary>
	Private ReadOnly Property GetDevicesDiscoveryJobIdRestPath As String = "services/mbus/module/discover-job"
	Private ReadOnly Property StartDevicesDiscoveryRestPath As String = "services/mbus/module/discover"

	''' <summary>
	''' {0} is replaced with the job id through String.Format.
	''' </summary>
	Private ReadOnly Property JobStateRestPath As String = "services/jobs/jobs/{0}"
	Private ReadOnly Property StopJobRestPath As String = "services/jobs/jobs/{0}/cancel"

	Public Overrides ReadOnly Property MBusDeviceInfoType As Type
		Get
			Return GetType(IP2MBusDeviceInfo)
		End Get
	End Property

	Public Overrides ReadOnly Property MBusPointInfoType As Type
		Get
			Return GetType(IP2MBusPointInfo)
		End Get
	End Property

	Public Sub New(device As IDevice)
		MyBase.New(device)
	End Sub

	Public Overrides Function CreateDevicesDiscoveryParameters() As Braretix.Gpl.Model.Configuration.IP.MBus.MBusDeviceDiscoveryRequestParameters
		Return new IP2MBusDeviceDiscoveryRequestParameters()
	End Function

	''' <summary>
	''' The body is produced by the JSON writer bound to the parameters' type. For IP2 parameters
	''' that is the writer above, with its renamed fields and speed array.
	''' </summary>
	Protected Overrides Function CreateStartDevicesDiscoveryRequest(startParameters As Braretix.Gpl.Model.Configuration.IP.MBus.MBusDeviceDiscoveryRequestParameters) As Object
		Dim request As New GenericJsonBodyPostRequest With {
			.ApiVersions = {2},
			.ResourcePath = StartDevicesDiscoveryRestPath,
			.BodyJson = ObjectJsonHelper.WriteToJson(startParameters)
			}

		Return request
	End Function

	''' <summary>
	''' Reading goes through the IP2 response type, so the "job" field fills JobId.
	''' </summary>
	Protected Overrides Function GetStartDiscoveryResponse(response As RestSharp.IRestResponse) As Braretix.Gpl.Model.Configuration.IP.MBus.MBusDeviceDiscoveryResponse
		Dim config As New IP2MBusDeviceDiscoveryResponse
		ObjectJsonHelper.ReadFromJson(config, response.Content)

		Return config
	End Function

	''' <summary>
	''' Discovery counts as ready when the discover-job endpoint returns no job id. A failed
	''' request, unparsable content or a missing "$value" token leaves jobId as Nothing, so those
	''' cases also return True.
	''' </summary>
	Private Function IsDevicesDiscoveryReady() As Boolean
		Dim jobId As String = Nothing

		Try
			Dim jobIdResponse = Me.Device.GetService(Of IRestCommunicationService)().SendGetRequest(Of List(Of String))(GetDevicesDiscoveryJobIdRestPath, 2)

			jobId = JObject.Parse(jobIdResponse.Content).SelectToken("$value", True).ToString()
		Catch ex As Exception
			Logger.Debug("IsDevicesDiscoveryReady Exception.", ex)
		End Try

		Return String.IsNullOrEmpty(jobId)
	End Function

	''' <summary>
	''' Checks once, then loops until ready, reporting InProgress at 0 percent on each round. The
	''' percentage stays at 0 because the poll only learns whether a job exists, not how far it has
	''' got.
	''' </summary>
	Protected Overrides Sub WaitForDevicesDiscoveryToBeReady(cancellationToken As System.Threading.CancellationToken)
		Logger.Trace($"WaitForDevicesDiscoveryToBeReady (start).")

		Try
			Dim isDone = Me.IsDevicesDiscoveryReady()
			' Cancellation is checked right after each poll, so a cancel raised during a request
			' still stops the wait before another round.
			cancellationToken.ThrowIfCancellationRequested()

			While Not isDone
				Logger.Trace($"WaitForDevicesDiscoveryToBeReady (waiting).")
				Me.OnDiscoveryStateChanged(New Braretix.Gpl.Model.Configuration.IP.MBus.MBusDiscoveryStateChangedEventArgs With {
					.Percentage = 0,
					.State = Braretix.Gpl.Model.Configuration.IP.MBus.MBusDiscoverState.InProgress
					})

				' The delay takes the token, so a cancel during the one-second pause ends the wait
				' at once with an exception; the Finally still logs the end.
				System.Threading.Tasks.Task.Delay(1000, cancellationToken).GetAwaiter().GetResult()

				isDone = Me.IsDevicesDiscoveryReady()
				cancellationToken.ThrowIfCancellationRequested()
			End While
		Finally
			Logger.Trace($"WaitForDevicesDiscoveryToBeReady (done).")
		End Try
	End Sub

	''' <summary>
	''' The cast requires device info created as MBusDeviceInfoType, that is IP2MBusDeviceInfo.
	''' </summary>
	Public Overrides Function IsDeviceDiscovered(deviceInfo As MBusDeviceInfo) As Boolean
		Return DirectCast(deviceInfo, IP2MBusDeviceInfo).DiscoveryStatus = IP2RemoteDiscoveryStatus.Discovered
	End Function

	Public Overrides Function CreateDevicePointsDiscoveryParameters() As Braretix.Gpl.Model.Configuration.IP.MBus.MBusDevicePointsDiscoveryRequestParameters
		Return new IP2MBusDevicePointsDiscoveryRequestParameters()
	End Function

	''' <summary>
	''' Builds a primary-mode device-discovery request whose low and high limits both equal the
	''' device's primary address. For address 5 the body carries "low-limit": 5 and "high-limit": 5,
	''' so only that meter is scanned.
	''' </summary>
	Protected Overrides Function CreateStartPointsDiscoveryRequest(startParameters As Braretix.Gpl.Model.Configuration.IP.MBus.MBusDevicePointsDiscoveryRequestParameters, deviceInfo As Braretix.Gpl.Network.Data.MBus.MBusDeviceInfo) As Object
		Dim discoveryParams = CreateDevicesDiscoveryParameters()
		discoveryParams.DiscoveryMode.FastSetValue(Braretix.Gpl.Model.Configuration.IP.MBus.MBusDiscoveryMode.Primary)
		discoveryParams.MeterLow.FastSetValue(deviceInfo.PrimaryAddress)
		discoveryParams.MeterHigh.FastSetValue(deviceInfo.PrimaryAddress)

		' The device's single speed becomes a one-flag set, so the writer emits a one-element
		' "baudrate" array such as [2400]. A speed not listed here leaves CommunicationSpeeds at
		' its default value.
		Select Case deviceInfo.CommunicationSpeed
			Case Gpl.Model.Configuration.IP.MBus.MBusSerialSpeed.Speed300
				discoveryParams.CommunicationSpeeds.FastSetValue(Gpl.Model.Configuration.IP.MBus.MBusSerialSpeedFlags.Speed300)

			Case Gpl.Model.Configuration.IP.MBus.MBusSerialSpeed.Speed600
				discoveryParams.CommunicationSpeeds.FastSetValue(Gpl.Model.Configuration.IP.MBus.MBusSerialSpeedFlags.Speed600)

			Case Gpl.Model.Configuration.IP.MBus.MBusSerialSpeed.Speed1200
				discoveryParams.CommunicationSpeeds.FastSetValue(Gpl.Model.Configuration.IP.MBus.MBusSerialSpeedFlags.Speed1200)

			Case Gpl.Model.Configuration.IP.MBus.MBusSerialSpeed.Speed2400
				discoveryParams.CommunicationSpeeds.FastSetValue(Gpl.Model.Configuration.IP.MBus.MBusSerialSpeedFlags.Speed2400)

			Case Gpl.Model.Configuration.IP.MBus.MBusSerialSpeed.Speed4800
				discoveryParams.CommunicationSpeeds.FastSetValue(Gpl.Model.Configuration.IP.MBus.MBusSerialSpeedFlags.Speed4800)

			Case Gpl.Model.Configuration.IP.MBus.MBusSerialSpeed.Speed9600
				discoveryParams.CommunicationSpeeds.FastSetValue(Gpl.Model.Configuration.IP.MBus.MBusSerialSpeedFlags.Speed9600)

			Case Gpl.Model.Configuration.IP.MBus.MBusSerialSpeed.Speed19200
				discoveryParams.CommunicationSpeeds.FastSetValue(Gpl.Model.Configuration.IP.MBus.MBusSerialSpeedFlags.Speed19200)

			Case Gpl.Model.Configuration.IP.MBus.MBusSerialSpeed.Speed38400
				discoveryParams.CommunicationSpeeds.FastSetValue(Gpl.Model.Configuration.IP.MBus.MBusSerialSpeedFlags.Speed38400)

		End Select

		' "clear-transients" is sent as false for this per-device scan.
		discoveryParams.ClearCache.FastSetValue(False)

		Return Me.CreateStartDevicesDiscoveryRequest(discoveryParams)
	End Function

	''' <summary>
	''' Polls the same discover-job endpoint as device discovery and applies the same rule: no job
	''' id, or any failure, counts as ready. deviceInfo is used only in the log message.
	''' </summary>
	Private Function IsPointsDiscoveryReady(deviceInfo As MBusDeviceInfo) As Boolean
		Dim jobId As String = Nothing

		Try
			Dim jobIdResponse = Me.Device.GetService(Of IRestCommunicationService)().SendGetRequest(Of List(Of String))(GetDevicesDiscoveryJobIdRestPath, 2)

			jobId = JObject.Parse(jobIdResponse.Content).SelectToken("$value", True).ToString()
		Catch ex As Exception
			Logger.Debug($"IsPointsDiscoveryReady {deviceInfo.UniqueId} Exception.", ex)
		End Try

		Return String.IsNullOrEmpty(jobId)
	End Function

	''' <summary>
	''' Same polling loop as WaitForDevicesDiscoveryToBeReady, with the device's UniqueId added to
	''' each trace line.
	''' </summary>
	Protected Overrides Sub WaitForPointsDiscoveryToBeReady(deviceInfo As Braretix.Gpl.Network.Data.MBus.MBusDeviceInfo, cancellationToken As System.Threading.CancellationToken)
		Logger.Trace($"WaitForPointsDiscoveryToBeReady {deviceInfo.UniqueId} (start).")

		Try
			Dim isDone = Me.IsPointsDiscoveryReady(deviceInfo)
			cancellationToken.ThrowIfCancellationRequested()

			While Not isDone
				Logger.Trace($"WaitForPointsDiscoveryToBeReady {deviceInfo.UniqueId} (waiting).")
				Me.OnDiscoveryStateChanged(New Braretix.Gpl.Model.Configuration.IP.MBus.MBusDiscoveryStateChangedEventArgs With {
					.Percentage = 0,
					.State = Braretix.Gpl.Model.Configuration.IP.MBus.MBusDiscoverState.InProgress
					})

				System.Threading.Tasks.Task.Delay(1000, cancellationToken).GetAwaiter().GetResult()

				isDone = Me.IsPointsDiscoveryReady(deviceInfo)
				cancellationToken.ThrowIfCancellationRequested()
			End While
		Finally
			Logger.Trace($"WaitForPointsDiscoveryToBeReady {deviceInfo.UniqueId} (done).")
		End Try
	End Sub

	Public Overrides Function IsPointDiscovered(pointInfo As MBusPointInfo) As Boolean
		Return DirectCast(pointInfo, IP2MBusPointInfo).DiscoveryStatus = IP2RemoteDiscoveryStatus.Discovered
	End Function

	''' <summary>
	''' Cancelling is a POST with no body to the job's cancel path; the response is not examined.
	''' </summary>
	Protected Overrides Sub StopJob(jobId As String)
		Dim request As New GenericPostRequest With {
			.ApiVersions = {2},
			.ResourcePath = String.Format(StopJobRestPath, jobId)
			}

		Me.Device.GetService(Of IRestCommunicationService)().SendRequest(request)
	End Sub

	''' <summary>
	''' The job state is read from the job's JSON into an IP2JobState. If the request or parsing
	''' throws, the state is forced to progress 100 and status Failed. Callers therefore always get
	''' a finished, failed job instead of an exception.
	''' </summary>
	Protected Overrides Function GetJobState(jobId As String) As Braretix.Gpl.Model.Configuration.IP.BacnetIPJobState
		Dim jobState As New IP2JobState

		Try
			Dim jobStatusResponse = Me.Device.GetService(Of IRestCommunicationService).SendGetRequest(Of List(Of String))(String.Format(JobStateRestPath, jobId), 2)

			ObjectJsonHelper.ReadFromJson(jobState, jobStatusResponse.Content)

			Logger.Debug($"GetJobState ID={jobId}: {jobState}")
		Catch ex As Exception
			DirectCast(jobState, Braretix.Gpl.Model.Configuration.IP.BacnetIPJobState).Progress.Value = 100
			jobState.Status.Value = IP2JobStatus.Failed

			Logger.Debug($"GetJobState ID={jobId} Exception.", ex)
		End Try

		Return jobState
	End Function
End Class
End Namespace
