' Packages the configuration requests needed to synchronize a sunblind output object.
' GetRequestsToPackage returns them in a fixed order: module, sunblind output, output object and
' BACnet writes, followed by two binding writes. Each of the first four requests registers a
' different writer for the resource's runtime type, so the same resource yields different JSON per
' request. The module and sunblind output requests are also registered as transient with the
' packager. The object and BACnet requests are not registered and instead each get a new
' JsonAttributeResolver.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP2.Bacnet
Imports Braretix.Shared.ObjectWrite

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Class used to write the json for synchronizing the object
    ''' </summary>
    Public Class IP2SunblindOutputObjectResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

        ''' <summary>
        ''' Typed view over the base ObjectToWrite, used for the writer registrations and the
        ''' binding lookups.
        ''' </summary>
        Public Overloads Property ObjectToWrite() As IP2BacnetSunblindOutputObjectResource
            Get
                Return MyBase.ObjectToWrite
            End Get
            Set(ByVal value As IP2BacnetSunblindOutputObjectResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <summary>
        ''' Able to write all IP2BacnetSunblindOutputObjectResource objects
        ''' </summary>
        Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
            Return GetType(IP2BacnetSunblindOutputObjectResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The list order is the request order: module first, then output, object and BACnet, then
        ''' the bindings.
        ''' </summary>
        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            Dim result As New List(Of IP2ConfigurationRequest) From {
                Me.GetLightAndSunblindModuleWriteRequest(),
                Me.GetSunblindOutputWriteRequest(),
                Me.GetSunblindOutputObjectWriteRequest(),
                Me.GetBacnetWriteRequest()
            }
            result.AddRange(Me.GetBindingWriteRequests())
            Return result
        End Function

        Private Function GetLightAndSunblindModuleWriteRequest() As IP2ConfigurationRequest
            ' The callback registers the module writer against the resource's actual type, so the
            ' resolver for this request picks that writer for it.
            Dim request = MyBase.CreateConfigurationWriteRequest("WriteLightSunblind", Sub(writerResolver As ObjectWriterResolver)
                                                                                           writerResolver.RegisterObjectWriter(Me.ObjectToWrite.GetType(), GetType(IP2SunblindOutputObjectResourceModuleJsonWriter))
                                                                                       End Sub)
            ' Only this request and the sunblind output request are registered as transient with
            ' the packager.
            MyBase.GfxPackager.RegisterTransientRequest(request)
            Return request
        End Function

        Private Function GetSunblindOutputWriteRequest() As IP2ConfigurationRequest
            Dim request = MyBase.CreateConfigurationWriteRequest("WriteSunblindOutput", Sub(writerResolver As ObjectWriterResolver)
                                                                                            writerResolver.RegisterObjectWriter(Me.ObjectToWrite.GetType(), GetType(IP2SunblindOutputObjectResourceSunblindOutputJsonWriter))
                                                                                        End Sub)
            MyBase.GfxPackager.RegisterTransientRequest(request)
            Return request
        End Function

        Private Function GetSunblindOutputObjectWriteRequest() As IP2ConfigurationRequest
            ' This request and the BACnet request each pass their own new JsonAttributeResolver;
            ' the module and output requests pass none.
            Dim request = MyBase.CreateConfigurationWriteRequest("WriteSunblindOutputObject", Sub(writerResolver As ObjectWriterResolver)
                                                                                                  writerResolver.RegisterObjectWriter(Me.ObjectToWrite.GetType(), GetType(IP2SunblindOutputObjectResourceJsonWriter))
                                                                                              End Sub, New Braretix.Shared.Properties.JsonAttributeResolver())
            Return request
        End Function

        Private Function GetBacnetWriteRequest() As IP2ConfigurationRequest
            Dim request = MyBase.CreateConfigurationWriteRequest("WriteBacnet", Sub(writerResolver As ObjectWriterResolver)
                                                                                    writerResolver.RegisterObjectWriter(Me.ObjectToWrite.GetType(), GetType(IP2SunblindOutputObjectResourceBacnetJsonWriter))
                                                                                End Sub, New Braretix.Shared.Properties.JsonAttributeResolver())
            Return request
        End Function

        ''' <summary>
        ''' Builds one request per named binding, the object binding and then the reliability
        ''' binding, each passed with Nothing as the last argument.
        ''' </summary>
        Private Function GetBindingWriteRequests() As List(Of IP2ConfigurationRequest)
            Dim requests As New List(Of IP2ConfigurationRequest)

            Dim objectBinding = Me.ObjectToWrite.BindingManager.GetBinding("BacnetSunblindOutputObject")
            requests.Add(MyBase.CreateConfigurationWriteRequest("WriteBacnetSunblindOutputObjectBinding", objectBinding, Nothing))

            Dim objectReliabilityBinding = Me.ObjectToWrite.BindingManager.GetBinding("BacnetSunblindOutputObjectReliability")
            requests.Add(MyBase.CreateConfigurationWriteRequest("WriteBacnetSunblindOutputObjectReliabilityBinding", objectReliabilityBinding, Nothing))

            Return requests
        End Function
    End Class
End Namespace
