Imports Braretix.Gpl.Model.Configuration.Shared
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization

''' <summary>
''' Specific ip2 GFXJson writer for Light and Sunblind
''' </summary>
Public Class IP2LightAndSunblindModuleInputResourceGfxJsonWriter
    Inherits IP2GfxConfigurableResourceJsonWriter

    ''' <summary>CTOR</summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>Gets the Resource we want to create the json from.</summary>
    Public Shadows Property ObjectToWrite As IP2BacnetLightAndSunblindModuleInputResource
        Get
            Return DirectCast(MyBase.ObjectToWrite, IP2BacnetLightAndSunblindModuleInputResource)
        End Get
        Set(value As IP2BacnetLightAndSunblindModuleInputResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property


    ''' <summary>
    ''' IsAssignableFrom means subclasses of the input resource are packaged the same way.
    ''' </summary>
    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return GetType(IP2BacnetLightAndSunblindModuleInputResource).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' Return The list of request to send to ip2 for Light and Sunblind
    ''' </summary>
    Protected Overrides Function GetRequestsToPackage() As System.Collections.Generic.List(Of IP2ConfigurationRequest)

        ' These are the requests that compose Light and Sunblind sync to IP2
        Dim requests As New List(Of IP2ConfigurationRequest) From {
            Me.GetLightAndSunblindModuleWriteRequest(),
            Me.GetLightAndSunblindModuleInputWriteRequest(),
            Me.GetBacnetWriteRequest()
        }

        ' Add requests for binding
        requests.AddRange(Me.GetBindingWriteRequests())
        ' Order is module, input, BACnet, then the two bindings; every request serializes the same
        ' input with a different writer registered for its type.
        Return requests
    End Function
    ''' <summary>Gets pseudo kit for Light and Sunblind module</summary>
    Private Function GetLightAndSunblindModuleWriteRequest() As IP2ConfigurationRequest
        ' The input is serialized by the module-context writer, so this request carries the parent
        ' module's type and mac-address. No JsonAttributeResolver is passed here, unlike the two
        ' following requests.
        Dim request As IP2ConfigurationRequest = Me.CreateConfigurationWriteRequest(
            "WriteLightSunblind",
            Sub(writerResolver) writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2LightAndSunblindModuleInputResourceModuleJsonWriter))
            )
        ' Only this module request is registered as transient; the input, BACnet and binding
        ' requests are not.
        GfxPackager.RegisterTransientRequest(request)
        Return request
    End Function

    ''' <summary>Get the kit of Light and Sunblind device</summary>
    Private Function GetLightAndSunblindModuleInputWriteRequest() As IP2ConfigurationRequest
        ' This writer uses the LightSunblindInput context, which hides the BACnet fields and names
        ' the object "name".
        Return Me.CreateConfigurationWriteRequest(
            "WriteLightSunblindInput",
            Sub(writerResolver) writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2LightAndSunblindModuleInputResourceJsonWriter)),
            New JsonAttributeResolver
            )
    End Function

    Private Function GetBacnetWriteRequest() As IP2ConfigurationRequest
        ' This writer uses the Bacnet context, which shows the broadcast, COV and alarm fields.
        Return Me.CreateConfigurationWriteRequest(
            "WriteBacnet",
            Sub(writerResolver) writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2LightAndSunblindModuleInputResourceBacnetJsonWriter)),
            New JsonAttributeResolver
            )
    End Function
    ''' <summary>
    ''' Create the requests for the Light and Sunblind input bindings
    ''' </summary>
    Private Function GetBindingWriteRequests() As List(Of IP2ConfigurationRequest)

        ' Get the requests
        Dim requests As New List(Of IP2ConfigurationRequest)

        ' Create the light bacnet binding
        Dim lightBacnetBinding As Binding = Me.ObjectToWrite.BindingManager.GetBinding("BacnetLightSunblindInput")
        ' Bindings are looked up by name, so these strings must match the names the BindingManager
        ' holds.
        requests.Add(Me.CreateConfigurationWriteRequest("WriteBacnetLightSunblindInputBinding", lightBacnetBinding, Nothing))

        Dim lightBacnetReliabilityBinding As Binding = Me.ObjectToWrite.BindingManager.GetBinding("BacnetLightSunblindInputReliability")
        ' Nothing is passed for the last argument of both binding requests.
        requests.Add(Me.CreateConfigurationWriteRequest("WriteBacnetLightSunblindInputReliabilityBinding", lightBacnetReliabilityBinding, Nothing))

        Return requests
    End Function

End Class
End Namespace
