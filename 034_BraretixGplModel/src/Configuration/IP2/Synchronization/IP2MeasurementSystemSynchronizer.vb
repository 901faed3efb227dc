' Keeps a project's measurement system and the one stored on an online device in step over the
' device's REST service. Synchronize first checks that the device is online and that the device
' value can be read and differs from the project's. Only then does it either POST the project
' value or copy the device value into the project. Values travel as a JSON object with a single
' "$value" string. They are written as "Si" or "Us" and matched case-insensitively when read.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest
Imports Braretix.Network.Data.Rest.Enumerations
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Network.Data.Rest.Services
Imports Newtonsoft.Json.Linq
Imports RestSharp

Namespace Configuration.IP2.Synchronization
	Public Class IP2MeasurementSystemSynchronizer
#Region "Constant(s)"
		''' <summary>
		''' The same resource path serves both the GET and the POST, each at API version 2.
		''' </summary>
		Private Const MeasurementSystemURI As String = "services/platform/miscellaneous/system-units"
#End Region

#Region "Private Member(s)"
		Private _Platform As Platforms.Platform
		Private _Project As Project
#End Region

#Region "Private Propert(ies)"
		Private ReadOnly Property Platform As Platforms.Platform
			Get
				Return _Platform
			End Get
		End Property

		Private ReadOnly Property Project As Project
			Get
				Return _Project
			End Get
		End Property
#End Region

#Region "Constructor(s)"
		Public Sub New(platform As Platforms.Platform,
					   project As Project)
			_Platform = platform
			_Project = project
		End Sub
#End Region

#Region "Public Method(s)"
		''' <summary>
		''' Returns silently when the device is offline, unreadable or already matching. On
		''' FromDevice the device is read a second time to fill the project, and any other direction
		''' value does nothing.
		''' </summary>
		Public Sub Synchronize(direction As IP2MeasurementSystemSynchronizationDirection)
			' Do NOT synchronize if nor necessary.
			If Not ShouldSynchronize Then
				Exit Sub
			End If

			Select Case direction
				Case IP2MeasurementSystemSynchronizationDirection.ToDevice
					WriteMeasurementSystemToDevice(Project.MeasurementSystem)
				Case IP2MeasurementSystemSynchronizationDirection.FromDevice
					Project.MeasurementSystem = ReadMeasurementSystemFromDevice()
			End Select
		End Sub
#End Region

#Region "Private Propert(ies)"
		Private ReadOnly Property CanSynchronize As Boolean
			Get
				Return Platform.DeviceIsOnline
			End Get
		End Property

		Private ReadOnly Property ShouldSynchronize As Boolean
			Get
				Return CanSynchronize AndAlso RequiresSynchronization
			End Get
		End Property

		Private ReadOnly Property RequiresSynchronization As Boolean
			Get
				Dim deviceValue As MeasurementSystem = Nothing
				' Any exception in the read, whether from sending, JSON parsing or an unknown
				' representation, yields False, so a device that can't be read is never written
				' to.
				If Not TryReadMeasurementSystemFromDevice(deviceValue) Then
					Return False
				End If

				Return Not(Project.MeasurementSystem = deviceValue)
			End Get
		End Property
#End Region

#Region "Private Method(s)"
		Private Function TryReadMeasurementSystemFromDevice(ByRef measurementSystem As MeasurementSystem) As Boolean
			Try
				measurementSystem = ReadMeasurementSystemFromDevice()
			Catch ex As Exception
				Return False
			End Try

			Return True
		End Function

		Private Function ReadMeasurementSystemFromDevice() As MeasurementSystem
			Dim requestInfo = CreateMeasurementSystemReadRequest()

			Dim response = Platform.Device.GetService(Of IRestCommunicationService).SendRequest(requestInfo)

			Return GetMeasurementSystemFromReadResonse(response)
		End Function

		Private Function GetMeasurementSystemFromReadResonse(response As IRestResponse) As MeasurementSystem
			' Expects a body such as {"$value": "Si"}; JObject.Parse throws if the content is not
			' a JSON object.
			Dim value As String = JObject.Parse(response.Content).GetValue("$value")

			Return ParseMeasurementSystem(value)
		End Function

		Private Function CreateMeasurementSystemReadRequest() As GenericGetRequest
			Return New GenericGetRequest() With {.ApiVersions = {2UI},
												 .ResourcePath = MeasurementSystemURI}
		End Function

		''' <summary>
		''' Builds a version 2 POST through GenericRequestFactory and sends it; the returned
		''' response is not examined.
		''' </summary>
		Private Sub WriteMeasurementSystemToDevice(measurementSystem As MeasurementSystem)
			' Using GenericRequestFactory because can support multiple versions.
			Dim requestInfo = DirectCast(GenericRequestFactory.CreateRequest(CreateMeasurementSystemWriteRequestCreationInfo(measurementSystem)), GenericJsonBodyPostRequest)

			Platform.Device.GetService(Of IRestCommunicationService).SendRequest(requestInfo)
		End Sub

		''' <summary>
		''' Needs no instance, device or project. For example, Metric gives a POST to the
		''' system-units path at version 2 with body {"$value": "Si"}.
		''' </summary>
		Public Shared Function CreateMeasurementSystemWriteRequestCreationInfo(measurementSystem As MeasurementSystem) As GenericRequestCreationInfo
			Return New GenericRequestCreationInfo(Method.POST,
												  2,
												  MeasurementSystemURI) With {.Body = New SimpleBodyCreationInfo(FormatMeasurementSystemWriteRequestBody(measurementSystem), BodyType.JsonString)}
		End Function

		Private Shared Function FormatMeasurementSystemWriteRequestBody(measurementSystem As MeasurementSystem) As String
			' Doubled braces are literal braces in the interpolated string, so Us becomes
			' {"$value": "Us"}.
			Return $"{{""$value"": ""{FormatMeasurementSystem(measurementSystem)}""}}"
		End Function

		Private Shared Function FormatMeasurementSystem(measurementSystem As MeasurementSystem) As String
			Select Case measurementSystem
				Case MeasurementSystem.Metric
					Return "Si"
				Case MeasurementSystem.Us
					Return "Us"
				Case Else
					Throw New ArgumentException($"Unknown {measurementSystem} measurement system", NameOf(measurementSystem))
			End Select
		End Function

		Private Shared Function ParseMeasurementSystem(text As String) As MeasurementSystem
			' ToUpper makes "si", "Si" and "SI" all map to Metric.
			Select Case text.ToUpper
				Case "US"
					Return MeasurementSystem.Us
				Case "SI"
					Return MeasurementSystem.Metric
				Case Else
					Throw New ArgumentException($"Unknown '{text}' measurement system representation", NameOf(text))
			End Select
		End Function
#End Region
	End Class
End Namespace
