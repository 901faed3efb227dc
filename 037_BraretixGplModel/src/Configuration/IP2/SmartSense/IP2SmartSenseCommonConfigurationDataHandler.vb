' Builds the Gfx configuration data for a SmartSense common resource. It takes the "Gfx" context
' out of the device data and, when they are present, appends reference entries for the bindings
' and Gfx configurations contexts. GetGfxConfigurationData delegates to
' NormalizeGfxConfigurationData, which runs the bindings step before the Gfx configurations step.
' Each step parses the JSON string produced by the step before it. Each step adds one object to
' the Gfx "references" array, holding a url taken from the resource's "Read"-plus-context request
' and a body copied from the reference JSON.
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection.SmartSense
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Json
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions

Namespace Configuration.IP2.SmartSense
    Public Class IP2SmartSenseCommonConfigurationDataHandler
        Inherits IP2ResourceGenericConfigurationDataHandler(Of IP2SmartSenseCommonGfxConfigurationAnalyzer)

        ''' <summary>
        ''' Context names used to look up the optional reference data inside the incoming
        ''' configuration data.
        ''' </summary>
        Private Const BindingsReferenceConfigurationContext As String = "BindingsReference"
        Private Const GfxConfigurationsReferenceConfigurationContext As String = "GfxConfigurationsReference"

        Public Sub New(res As IP2SmartSenseCommonResource)
            MyBase.New(res)
        End Sub

        Public Shadows ReadOnly Property Resource As IP2SmartSenseCommonResource
            Get
                Return CType(MyBase.Resource, IP2SmartSenseCommonResource)
            End Get
        End Property

        Protected Overrides Function GetGfxConfigurationData(deviceData As IResourceConfigurationData) As IResourceConfigurationData
            Return NormalizeGfxConfigurationData(deviceData)
        End Function

        Private Function NormalizeGfxConfigurationData(data As IResourceConfigurationData) As JsonResourceConfigurationData
            Dim gfxConfiguration = MyBase.GetConfigurationDataFromContext(Of JsonResourceConfigurationData)(data, "Gfx")
            ' Without a Gfx context there is nothing to normalize, so the call fails instead of
            ' returning empty data.
            If gfxConfiguration Is Nothing Then
                Throw New InvalidOperationException($"The configuration of resource {Resource.GetDefaultNameToDisplay()} cannot be normalized from the specified data")
            End If
            'Update static bindings
            Dim bindingsReferenceConfig = MyBase.GetConfigurationDataFromContext(Of JsonResourceConfigurationData)(data, BindingsReferenceConfigurationContext)
            ' Both reference contexts are optional; when one is missing, the Gfx data passes
            ' through that step unchanged.
            If bindingsReferenceConfig IsNot Nothing Then
                gfxConfiguration = NormalizeBindingsReference(gfxConfiguration, bindingsReferenceConfig)
            End If
            Dim gfxConfigurationsReferenceConfig = MyBase.GetConfigurationDataFromContext(Of JsonResourceConfigurationData)(data, GfxConfigurationsReferenceConfigurationContext)
            If gfxConfigurationsReferenceConfig IsNot Nothing Then
                gfxConfiguration = NormalizeGfxConfigurationsReference(gfxConfiguration, gfxConfigurationsReferenceConfig)
            End If
            Return gfxConfiguration
        End Function

#Region "Static bindings management"

        ''' <summary>
        ''' Normalizes the BACnet BINDINGS static references and puts the proper tokens in place
        ''' </summary>
        Private Function NormalizeBindingsReference(
            gfxConfiguration As JsonResourceConfigurationData,
            bindingsReferenceConfiguration As JsonResourceConfigurationData) As JsonResourceConfigurationData

            ' Each step parses its own input string, so edits made by the previous step are
            ' visible here.
            Dim gfxConfigurationJson = JObject.Parse(gfxConfiguration.Data)
            Dim srcBindingsJson = JObject.Parse(bindingsReferenceConfiguration.Data)

            Dim referencesJson = JsonTools.SelectToken(Of JArray)(gfxConfigurationJson, "$.references")
            ' When the Gfx JSON has no top-level references array, nothing is appended, but the
            ' data is still re-serialized and returned as a new object.
            If referencesJson IsNot Nothing Then
                Dim staticBindingJson = New JObject()
                Dim urlToken = CType(JsonTools.CreatePropertyFromPath(staticBindingJson, "url"), JProperty)
                Dim bodyToken = CType(JsonTools.CreatePropertyFromPath(staticBindingJson, "body"), JProperty)

                Dim url As String = String.Empty
                ' The success flag of TryGetComponentRequestAbsoluteUri is not checked, so url is
                ' written as whatever the call leaves in it, starting from an empty string.
                Resource.TryGetComponentRequestAbsoluteUri("Read" + bindingsReferenceConfiguration.Context, url)

                urlToken.Value = url
                ' DeepClone gives the appended body its own tokens, separate from srcBindingsJson.
                bodyToken.Value = srcBindingsJson.DeepClone()

                referencesJson.Add(staticBindingJson)
            End If

            ' The result goes back to a string so the following Gfx configurations step can parse
            ' it again.
            Return New JsonResourceConfigurationData(gfxConfigurationJson.ToString())
        End Function

#End Region

#Region "Gfx Configurations"

        ''' <summary>
        ''' Normalizes the Gfx configurations Statename and Enumeration static references and puts the proper tokens in place.
        ''' </summary>
        Private Function NormalizeGfxConfigurationsReference(
            gfxConfiguration As JsonResourceConfigurationData,
            gfxConfigurationsReferenceConfiguration As JsonResourceConfigurationData) As JsonResourceConfigurationData

            Dim gfxConfigurationJson = JObject.Parse(gfxConfiguration.Data)
            Dim srcGfxConfigurationsJson = JObject.Parse(gfxConfigurationsReferenceConfiguration.Data)

            Dim referencesJson = JsonTools.SelectToken(Of JArray)(gfxConfigurationJson, "$.references")
            ' Same pattern as the bindings step: one url/body object is appended only when a
            ' references array exists.
            If referencesJson IsNot Nothing Then
                Dim staticgfxConfigurationsJson = New JObject()
                Dim urlToken = CType(JsonTools.CreatePropertyFromPath(staticgfxConfigurationsJson, "url"), JProperty)
                Dim bodyToken = CType(JsonTools.CreatePropertyFromPath(staticgfxConfigurationsJson, "body"), JProperty)

                Dim url As String = String.Empty
                ' As in the bindings step, url stays as the call leaves it when no request URI is
                ' resolved.
                Resource.TryGetComponentRequestAbsoluteUri("Read" + gfxConfigurationsReferenceConfiguration.Context, url)

                urlToken.Value = url
                bodyToken.Value = srcGfxConfigurationsJson.DeepClone()

                referencesJson.Add(staticgfxConfigurationsJson)
            End If

            Return New JsonResourceConfigurationData(gfxConfigurationJson.ToString())
        End Function

#End Region

    End Class
End Namespace
