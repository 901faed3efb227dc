' Represents an M-Bus device and its points as read from an IP2 device's REST service.
' ReadFromDevice asks for the device JSON by secondary address first and, after a 404, by the
' URL-encoded key. It fills this object's properties through its JSON reader and then passes the
' same parsed JSON to the point collection. The collection selects the "points" token, and its
' reader replaces the current items with one IP2MBusPointInfo per child property. Failures are
' logged at debug level and rethrown with messages that name this device and the source device.
Imports Braretix.Gpl.Model.Platforms
Imports System.Net
Imports Braretix.Network.Data.Rest
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Network.Data.MBus
	<PlatformInheritedSurrogate()>
	<ObjectJsonReader(GetType(IP2MBusDeviceInfoJsonReader))>
	Public Class IP2MBusDeviceInfo
		Inherits MBusDeviceInfo

#Region " Constants "

		''' <summary>
		''' The placeholder receives either the secondary address or the URL-encoded key.
		''' </summary>
		Private Const DiscoverDeviceInfoRestPath As String = "services/mbus/module/devices/{0}"

#End Region

#Region " Fields "

		Private m_MediumAsString As String = String.Empty

#End Region

#Region " Properties "

		Public Property Key As String = String.Empty

		''' <summary>
		''' The secondary address serves as the unique id and as the first lookup value in the REST
		''' path.
		''' </summary>
		Public Overrides ReadOnly Property UniqueId As System.UInt64
			Get
				Return MyBase.SecondaryAddress
			End Get
		End Property

		''' <summary>
		''' Returns the base class text until SetMediumAsString has stored a non-empty name.
		''' </summary>
		Public Overrides ReadOnly Property MediumAsString As String
			Get
				If String.IsNullOrEmpty(m_MediumAsString) Then
					Return MyBase.MediumAsString
				Else
					Return m_MediumAsString
				End If
			End Get
		End Property

		Public Property DiscoveryStatus As Braretix.Gpl.Model.Configuration.IP2.IP2RemoteDiscoveryStatus = Model.Configuration.IP2.IP2RemoteDiscoveryStatus.Unknown

#End Region

#Region " Methods "

		Protected Overrides Function CreateMBusPointInfoCollection() As MBusPointInfoCollection
			Return New IP2MBusPointInfoCollection()
		End Function

		Private Function GetEncodedKey() As String
			Return Uri.EscapeDataString(Key)
		End Function

		Public Sub SetMediumAsString(mediumAsString As String)
			' The name is matched case-insensitively against the medium type names of the IP
			' device resource, so "water" and "Water" find the same entry.
			Dim mediumIndex As PropertyEnumMember = MBusDeviceResource.GetMediumTypes().FirstOrDefault(Function(x) String.Equals(x.Name, mediumAsString, StringComparison.InvariantCultureIgnoreCase))

			' When no name matches, mediumIndex is Nothing and reading NumericValue throws. A
			' value outside the Byte range also throws. In both cases the catch stores &HF, and
			' the raw text is still kept.
			Try
				MyBase.Medium = CByte(mediumIndex.NumericValue)
			Catch ex As Exception
				MyBase.Medium = &HF
			End Try

			m_MediumAsString = mediumAsString
		End Sub

		Public Overrides Sub ReadFromDevice(device As Braretix.Network.Data.IDevice)
			Dim deviceDataJToken As JContainer = Nothing

			Try
				Dim rest = device.GetService(Of Braretix.Network.Data.Rest.Services.IRestCommunicationService)()
				Dim response As RestSharp.IRestResponse = Nothing

				' Only a 404 becomes Nothing here, so the key lookup can follow. Any other failure
				' goes straight to the outer handlers.
				Try
					response = rest.SendGetRequest(Of List(Of String))(String.Format(IP2MBusDeviceInfo.DiscoverDeviceInfoRestPath, UniqueId), 2UI)
				Catch ex As Requests.RestRequestException When ex.Response.StatusCode = HttpStatusCode.NotFound
					response = Nothing
					' The node not found exception is captured below this try catch.
				Catch ex As Exception
					Throw
				End Try

				If response Is Nothing Then
					' Try again with the key.
					Dim encodedKey = GetEncodedKey()

					' If the key is empty, no second request is sent.
					If String.IsNullOrEmpty(encodedKey) = False Then
						response = rest.SendGetRequest(Of List(Of String))(String.Format(IP2MBusDeviceInfo.DiscoverDeviceInfoRestPath, encodedKey), 2UI)
					End If
				End If

				' Empty content returns at once, which also skips the point read below, so the
				' points keep their previous contents.
				If String.IsNullOrEmpty(response.Content) Then
					Return
				End If

				deviceDataJToken = JToken.Parse(response.Content)

				' The device properties here and the points below are read from the same parsed
				' token, so the points must sit in this response's "points" field.
				ObjectJsonHelper.ReadFromJToken(Me, deviceDataJToken)

			Catch ex As Requests.RestRequestException
				' A 404 at this level comes from the key request, because a 404 on the first
				' request is handled above. The message uses this object's ToString, which shows
				' the key and both addresses.
				If ex.Response.StatusCode = HttpStatusCode.NotFound Then
					' This may happen if another user already removed the node from the cache.
					Dim messageText = String.Format("M-Bus device '{0}' not found or M-Bus not supported by '{1}'.", Me, device.Name)

					MyBase.Logger.Debug(messageText, ex.InnerException)
					Throw New Exception(messageText)
				End If

				If ex.Response.StatusCode = HttpStatusCode.InternalServerError Then
					Dim messageText = String.Format("Internal server error reading M-Bus device '{0}' from '{1}' cache.", Me, device.Name)

					MyBase.Logger.Debug(messageText, ex.InnerException)
					Throw New Exception(messageText, ex.InnerException)
				End If

				' Other REST status codes pass through unchanged. Exceptions thrown inside these
				' Catch blocks are not caught by the general Catch that follows.
				Throw
			Catch ex As Exception
				Dim messageText = String.Format("Unknown error reading M-Bus device '{0}' from '{1}' cache.", Me, device.Name)

				MyBase.Logger.Debug(messageText, ex)
				Throw New Exception(messageText, ex)
			End Try

			' This has its own Try so a points failure gets its own message. By the time it runs,
			' the device properties are already set.
			Try
				MyBase.Points.ReadFromDeviceData(deviceDataJToken)
			Catch ex As Exception
				Dim messageText = String.Format("Unknown error reading M-Bus device '{0}' points from '{1}' cache.", Me, device.Name)

				MyBase.Logger.Debug(messageText, ex)
				Throw New Exception(messageText, ex)
			End Try
		End Sub

		Public Overrides Function ToString() As String
			Return String.Format("Key = {0} Primary Address = {1} Secondary Address = {2}", Key, MyBase.PrimaryAddress, MyBase.SecondaryAddress)
		End Function

		''' <summary>
		''' Checks the public properties of this type by reflection, including inherited ones.
		''' "Version" is reported as unsupported even though it exists, and any lookup error gives
		''' False.
		''' </summary>
		Public Shared Function IsPropertySupported(ByVal propertyName As String) As Boolean

			Try
				Dim propertyInfo = GetType(IP2MBusDeviceInfo).GetProperty(propertyName)

				If (propertyInfo IsNot Nothing) AndAlso String.Equals(propertyInfo.Name, "Version") = False Then
					Return True
				End If
			Catch ex As Exception
				' Caught and ignored.
			End Try

			Return False
		End Function

#End Region

	End Class

	<PlatformInheritedSurrogate()>
	<ObjectJsonReader(GetType(IP2MBusPointInfoJsonReader))>
	Public Class IP2MBusPointInfo
		Inherits Network.Data.MBus.MBusPointInfo

#Region " Properties "

		Public Property DiscoveryStatus As Braretix.Gpl.Model.Configuration.IP2.IP2RemoteDiscoveryStatus = Model.Configuration.IP2.IP2RemoteDiscoveryStatus.Unknown

		''' <summary>
		''' IP2 point info never reports standard VIF support.
		''' </summary>
		Public Overrides ReadOnly Property IsStandardVifSupported As Boolean
			Get
				Return False
			End Get
		End Property

#End Region

#Region " Methods "

		''' <summary>
		''' Shadows the base shared check. Any public property found on this type counts, with no
		''' names excluded.
		''' </summary>
		Public Shared Shadows Function IsPropertySupported(ByVal propertyName As String) As Boolean

			Try
				If GetType(IP2MBusPointInfo).GetProperty(propertyName) IsNot Nothing Then
					Return True
				End If
			Catch ex As Exception
				' Caught and ignored.
			End Try

			Return False
		End Function

#End Region

	End Class

	Public Class IP2MBusPointInfoCollectionJsonReader
		Inherits GenericJsonReader(Of IP2MBusPointInfoCollection)

#Region " Methods "

		''' <summary>
		''' The node is cast to JContainer, so a token that is not a container throws here. The
		''' begin and end hooks run around the read even when it fails.
		''' </summary>
		Protected Overrides Sub InternalReadFromJToken(ByVal node As JToken, ByVal inContainerNode As Boolean)
			Dim containerNode = DirectCast(node, JContainer)

			Me.BeginReadFromJToken(containerNode)

			Try
				Me.ReadCollectionFromJObject(containerNode)
			Finally
				Me.EndReadFromJToken(containerNode)
			End Try
		End Sub

		Protected Overridable Sub BeginReadFromJToken(ByVal rootNode As JToken)
		End Sub

		Protected Overridable Sub EndReadFromJToken(ByVal rootNode As JToken)
		End Sub

		Private Sub ReadCollectionFromJObject(ByVal node As JContainer)

			' JavaScript 6 object notion for JSON collection reading
			'
			'	resources: {
			'		IDX[XX]: { /** Resource properties */ }
			'	}

			If node Is Nothing Then
				ObjectToRead.Logger.Debug(String.Format("Failed to read {0} from JContainer ({1} is nothing)", ObjectToRead.GetType().Name, "node"))
				Return
			End If


			' Existing items are cleared so each read replaces the collection instead of adding to
			' it.
			ObjectToRead.Clear()

			' Children(Of JContainer) yields each property of the points object, and each
			' property's value holds one point's fields.
			For Each childToken In node.Children(Of JContainer)()
				' JavaScript 6 object notion for JSON collection reading
				'
				'		IDX[XX]: { /** Resource properties */ }

				Dim mybusPoint = New IP2MBusPointInfo()

				Try
					' A child that is not a property, or whose read fails, is skipped without
					' logging, so the collection can end up with fewer points than the JSON.
					ObjectJsonHelper.ReadFromJToken(mybusPoint, DirectCast(TryCast(childToken, JProperty).Value, JContainer))
					MyBase.ObjectToRead.Add(mybusPoint)
				Catch ex As Exception
				End Try
			Next
		End Sub

#End Region

	End Class

	<PlatformInheritedSurrogate()>
	<ObjectJsonReader(GetType(IP2MBusPointInfoCollectionJsonReader))>
	Public Class IP2MBusPointInfoCollection
		Inherits MBusPointInfoCollection

#Region " Constants "

		Private Const DiscoverAllPointsRestPath As String = "services/mbus/module/devices/{0}/points"

#End Region

#Region " Methods "

		Public Sub New()
		End Sub

		''' <summary>
		''' Expects the whole device JSON, not just the points. A non-container argument throws
		''' ArgumentException naming the actual type.
		''' </summary>
		Public Overrides Sub ReadFromDeviceData(ByVal deviceData As Object)
			Dim jPointContainer = TryCast(deviceData, JContainer)

			If jPointContainer Is Nothing Then
				Throw New ArgumentException(String.Format("Invalid {0} parameter type. Expected: {1}, Actual: {2}.", "deviceData", GetType(JContainer).Name, If(deviceData Is Nothing, "Nothing", deviceData.GetType().Name)))
			End If

			' SelectToken returns Nothing when "points" is absent. The collection reader logs and
			' returns without clearing when it gets no node.
			ObjectJsonHelper.ReadFromJToken(Me, jPointContainer.SelectToken("points"))
		End Sub

#End Region

	End Class
End Namespace
