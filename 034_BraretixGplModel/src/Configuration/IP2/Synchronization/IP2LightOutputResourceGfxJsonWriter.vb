Imports Braretix.Gpl.Model.Configuration.Shared
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization

''' <summary>
''' Specific ip2 GFXJson writer for Light outputs
''' </summary>
Public Class IP2LightOutputResourceGfxJsonWriter
    Inherits IP2GfxConfigurableResourceJsonWriter

    ''' <summary>CTOR</summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>Gets the Resource we want to create the json from.</summary>
    Public Shadows Property ObjectToWrite As IP2BacnetLightOutputResource
        Get
            Return DirectCast(MyBase.ObjectToWrite, IP2BacnetLightOutputResource)
        End Get
        Set(value As IP2BacnetLightOutputResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property


    Public Overrides Function CanWrite(objectType As Type) As Boolean
        ' IsAssignableFrom means subclasses of the light output resource are packaged the same
        ' way.
        Return GetType(IP2BacnetLightOutputResource).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' Return The list of request to send to ip2 for the Light output
    ''' </summary>
    Protected Overrides Function GetRequestsToPackage() As System.Collections.Generic.List(Of IP2ConfigurationRequest)

        ' These are the requests that compose Light output sync to IP2
        Dim requests As New List(Of IP2ConfigurationRequest) From {
            Me.GetLightAndSunblindModuleWriteRequest(),
            Me.GetLightOutputWriteRequest(),
            Me.GetBacnetWriteRequest()
        }

        ' Add requests for binding
        requests.AddRange(Me.GetBindingWriteRequests())
        ' Same order as the input writer: module, output, BACnet, then the two bindings, each with
        ' a different writer for the same output.
        Return requests
    End Function

    ''' <summary>Gets pseudo kit for Light and Sunblind module</summary>
    Private Function GetLightAndSunblindModuleWriteRequest() As IP2ConfigurationRequest
        ' The module request carries the name "WriteLightSunblind" shared with the input writer,
        ' but registers the output-specific module writer.
        Dim request As IP2ConfigurationRequest = Me.CreateConfigurationWriteRequest(
            "WriteLightSunblind",
            Sub(writerResolver) writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2LightOutputResourceModuleJsonWriter))
            )
        ' Only this module request is registered as transient; the other requests are not.
        GfxPackager.RegisterTransientRequest(request)
        Return request
    End Function

    ''' <summary>Get the kit of the Light output</summary>
    Private Function GetLightOutputWriteRequest() As IP2ConfigurationRequest
        ' A new JsonAttributeResolver is passed here and for the BACnet request, but not for the
        ' module request.
        Return Me.CreateConfigurationWriteRequest(
            "WriteLightOutput",
            Sub(writerResolver) writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2LightOutputResourceJsonWriter)),
            New JsonAttributeResolver
            )
    End Function

    Private Function GetBacnetWriteRequest() As IP2ConfigurationRequest
        Return Me.CreateConfigurationWriteRequest(
            "WriteBacnet",
            Sub(writerResolver) writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2LightOutputResourceBacnetJsonWriter)),
            New JsonAttributeResolver
            )
    End Function

    ''' <summary>
    ''' Create the requests for the Light output bindings
    ''' </summary>
    Private Function GetBindingWriteRequests() As List(Of IP2ConfigurationRequest)

        ' Get the requests
        Dim requests As New List(Of IP2ConfigurationRequest)

        ' Create the light output bacnet binding
        Dim lightOutputBinding As Binding = Me.ObjectToWrite.BindingManager.GetBinding("BacnetLightOutput")
        ' Binding names must match those held by the output's BindingManager.
        requests.Add(Me.CreateConfigurationWriteRequest("WriteBacnetLightOutputBinding", lightOutputBinding, Nothing))

        Dim lightOutputReliabilityBinding As Binding = Me.ObjectToWrite.BindingManager.GetBinding("BacnetLightOutputReliability")
        ' Nothing is passed for the last argument of both binding requests.
        requests.Add(Me.CreateConfigurationWriteRequest("WriteBacnetLightOutputReliabilityBinding", lightOutputReliabilityBinding, Nothing))

        Return requests
    End Function

End Class
End Namespace
