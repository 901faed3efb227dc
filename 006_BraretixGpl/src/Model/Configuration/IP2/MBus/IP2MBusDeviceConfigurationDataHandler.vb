' Turns a device's raw configuration into the "Gfx" JSON used by the base handler, adding each
' point's runtime id taken from an optional "PointsMetadata" context. GetGfxConfigurationData
' hands off to NormalizeGfxConfigurationData, which fetches both contexts. When metadata is
' present, NormalizePointsMetadata parses both JSON texts, stamps every point under the first
' reference's body, and writes the result out as a new configuration object. A point whose lookup
' fails is left as it was, so normalization never fails because of one point.
Imports System.Linq
Imports Braretix.Gpl.Configuration.IP2
Imports Braretix.Gpl.Configuration.IP2.MBus.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace Model.Configuration.IP2.MBus
Public Class IP2MBusDeviceConfigurationDataHandler
	Inherits IP2ResourceGenericConfigurationDataHandler(Of IP2MBusDeviceGfxConfigurationAnalyzer)

	Private Const PointsMetadataConfigurationContext As String = "PointsMetadata"

	''' <summary>
	''' The constructor only accepts an IP2MBusDeviceResource, so this cast matches what was passed
	''' to the base.
	''' </summary>
	Public Shadows ReadOnly Property Resource() As IP2MBusDeviceResource
		Get
			Return DirectCast(MyBase.Resource, IP2MBusDeviceResource)
		End Get
	End Property

	Public Sub New(res As IP2MBusDeviceResource)
		MyBase.New(res)
	End Sub

	Protected Overrides Function GetGfxConfigurationData(deviceData As IResourceConfigurationData) As IResourceConfigurationData
		Return Me.NormalizeGfxConfigurationData(deviceData)
	End Function

	Private Function NormalizeGfxConfigurationData(data As IResourceConfigurationData) As JsonResourceConfigurationData
		Dim gfxConfiguration = GetConfigurationDataFromContext(Of JsonResourceConfigurationData)(data, "Gfx")

		' A missing Gfx context cannot be recovered, unlike missing metadata, which only skips the
		' runtime-id step.
		If gfxConfiguration Is Nothing Then
			Throw New InvalidOperationException($"The configuration of resource {Me.Resource.GetDefaultNameToDisplay()} cannot be normalized from the specified data")
		End If

		Dim pointsMetadata = GetConfigurationDataFromContext(Of JsonResourceConfigurationData)(data, PointsMetadataConfigurationContext)
		If pointsMetadata Is Nothing Then
			Return gfxConfiguration
		End If

		Return NormalizePointsMetadata(gfxConfiguration, pointsMetadata)
	End Function

	Private Function NormalizePointsMetadata(gfxConfiguration As JsonResourceConfigurationData, pointsMetadataConfiguration As JsonResourceConfigurationData) As JsonResourceConfigurationData
		Dim gfxConfigurationJson = JObject.Parse(gfxConfiguration.Data)
		Dim pointsMetadataJson = JObject.Parse(pointsMetadataConfiguration.Data)

		' Only the first element of "references" is examined, and ".*" yields every value of the
		' "points" object.
		Dim pointNodes = gfxConfigurationJson.SelectTokens("$.references[0].body.points.*")?.ToList()
		If pointNodes IsNot Nothing Then
			For Each pointNode As JObject In pointNodes
				TryNormalizePointRuntimeId(pointNode, pointsMetadataJson)
			Next
		End If

		Dim normalizedConfiguration As String = gfxConfigurationJson.ToString()
		Return New JsonResourceConfigurationData(normalizedConfiguration)
	End Function

	''' <summary>
	''' For a point with key "p1" and metadata {"$metadata":{"p1":{"$runtime":"42"}}}, the node
	''' gains "$runtime": 42 as an integer and the function returns True. Several cases all return
	''' False and leave the node unchanged: a missing or empty value, a non-numeric string
	''' (Integer.Parse throws), or a node that already has "$runtime" (JObject.Add throws on a
	''' duplicate name).
	''' </summary>
	Private Function TryNormalizePointRuntimeId(pointNode As JObject, pointsMetadataNode As JObject) As Boolean
		Try
			Dim key As String = CType(pointNode.SelectToken("key"), String)
			Dim runtimeIdString As String = CType(pointsMetadataNode.SelectToken($"$metadata.['{key}'].$runtime"), String)

			If Not String.IsNullOrEmpty(runtimeIdString) Then
				Dim runtimeId = Integer.Parse(runtimeIdString)
				pointNode.Add("$runtime", runtimeId)
				Return True
			End If
		Catch ex As Exception
		End Try

		Return False
	End Function
End Class
End Namespace
