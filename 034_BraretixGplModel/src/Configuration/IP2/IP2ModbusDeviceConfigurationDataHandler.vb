' Changes how device-side GFX configuration is extracted for a Modbus device before the base GFX
' comparison runs. The GFX JSON is taken from the device data. If a points metadata context is
' also present, each sheet point whose key has a runtime id in the metadata gets that id written
' into it as an integer "$runtime" property. The result is a new JSON configuration object; the
' input data objects are not changed.
Imports Newtonsoft.Json.Linq

Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection

Namespace Configuration.IP2

    Public Class IP2ModbusDeviceConfigurationDataHandler
        Inherits IP2ResourceGenericConfigurationDataHandler(Of IP2ModbusDeviceGfxConfigurationAnalyzer)

        ''' <summary>
        ''' Context key for the points metadata that supplies runtime ids.
        ''' </summary>
        Private Const PointsMetadataConfigurationContext As String = "PointsMetadata"

        Public Shadows ReadOnly Property Resource As IP2ModbusDeviceResource
            Get
                Return DirectCast(MyBase.Resource, IP2ModbusDeviceResource)
            End Get
        End Property

        Public Sub New(ByVal res As IP2ModbusDeviceResource)

            MyBase.New(res)

        End Sub

#Region "Properties"

        ''' <summary>
        ''' Returns the GFX data, enriched with runtime ids from the points metadata when that
        ''' context exists, instead of the raw GFX context.
        ''' </summary>
        Protected Overrides Function GetGfxConfigurationData(ByVal deviceData As IResourceConfigurationData) As IResourceConfigurationData
            Return Me.NormalizeGfxConfigurationData(deviceData)
        End Function

#End Region


        Private Function NormalizeGfxConfigurationData(ByVal data As IResourceConfigurationData) As JsonResourceConfigurationData

            ' Extract GFX configuration data
            Dim gfxConfigurationData As JsonResourceConfigurationData = Me.GetConfigurationDataFromContext(Of JsonResourceConfigurationData)(data, GfxConfigurationContext)
            ' Missing GFX context is an error. Missing points metadata is not, and the GFX data is
            ' returned as it is.
            If gfxConfigurationData Is Nothing Then
                Throw New InvalidOperationException($"The configuration of resource {Me.Resource.GetDefaultNameToDisplay()} cannot be normalized from the specified data")
            End If

            ' Extract points metadata configuration data
            Dim pointsMetadataConfigurationData As JsonResourceConfigurationData = Me.GetConfigurationDataFromContext(Of JsonResourceConfigurationData)(data, PointsMetadataConfigurationContext)
            If pointsMetadataConfigurationData Is Nothing Then
                Return gfxConfigurationData
            End If

            ' Process points metadata configuration data
            Return NormalizePointsMetadata(gfxConfigurationData, pointsMetadataConfigurationData)

        End Function

        Private Function NormalizePointsMetadata(ByVal gfxConfiguration As JsonResourceConfigurationData, ByVal pointsMetadataConfiguration As JsonResourceConfigurationData) As JsonResourceConfigurationData

            ' Both payloads are parsed into new JObjects, so edits change only these copies.
            ' Invalid JSON throws here.
            Dim gfxDataNode As JObject = JObject.Parse(gfxConfiguration.Data)
            Dim pointsMetadataDataNode As JObject = JObject.Parse(pointsMetadataConfiguration.Data)

            ' Only the points of the first reference's body are visited; points under any other
            ' reference are left untouched.
            Dim sheetPointsNodes As List(Of JToken) = gfxDataNode.SelectTokens("$.references[0].body.points.*")?.ToList()

            If sheetPointsNodes IsNot Nothing Then
                For Each pointNode As JObject In sheetPointsNodes
                    TryNormalizePointRuntimeId(pointNode, pointsMetadataDataNode)
                Next
            End If

            ' The edited tree is serialized back into a fresh JsonResourceConfigurationData.
            Return New JsonResourceConfigurationData(gfxDataNode.ToString())

        End Function

        ''' <summary>
        ''' Looks up the point's "key" in the metadata and, when a runtime id string is found,
        ''' parses it and adds it. For example, the text "42" becomes the integer property
        ''' "$runtime": 42.
        ''' </summary>
        Private Function TryNormalizePointRuntimeId(ByVal pointNode As JObject, ByVal pointsMetadataNode As JObject) As Boolean

            Try

                Dim pointKey As String = CStr(pointNode.SelectToken("key"))

                Dim pointRuntimeId As String = CStr(pointsMetadataNode.SelectToken($"$metadata.['{pointKey}'].$runtime"))

                ' A missing or empty runtime id leaves the point unchanged and returns False.
                If Not String.IsNullOrEmpty(pointRuntimeId) Then
                    pointNode.Add("$runtime", Integer.Parse(pointRuntimeId))
                    Return True
                End If

            Catch ex As Exception

            End Try

            Return False

        End Function

    End Class

End Namespace
