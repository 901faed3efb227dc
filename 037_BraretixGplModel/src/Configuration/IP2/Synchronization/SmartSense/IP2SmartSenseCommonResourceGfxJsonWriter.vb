' Builds the ordered list of configuration write requests for a SmartSense common resource when
' the base class asks for them through GetRequestsToPackage. The first request is a "Write"
' request; its resolver callback maps the resource's runtime type to
' IP2SmartSenseCommonResourceJsonWriter. After it comes one "WriteBacnetSmartSenseValueBinding"
' request per binding, but only when the bindings refresh.
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization.SmartSense

Public Class IP2SmartSenseCommonResourceGfxJsonWriter
    Inherits IP2GfxConfigurableResourceJsonWriter

    ''' <summary>
    ''' Typed view of the base ObjectToWrite; CType throws InvalidCastException if the base holds an
    ''' object of another type.
    ''' </summary>
    Public Shadows Property ObjectToWrite() As Braretix.Gpl.Model.Configuration.IP2.SmartSense.IP2SmartSenseCommonResource
        Get
            Return CType(MyBase.ObjectToWrite, Braretix.Gpl.Model.Configuration.IP2.SmartSense.IP2SmartSenseCommonResource)
        End Get
        Set(ByVal value As Braretix.Gpl.Model.Configuration.IP2.SmartSense.IP2SmartSenseCommonResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As System.Type) As Boolean
        ' Accepts the common resource type and any type derived from it.
        Return GetType(Braretix.Gpl.Model.Configuration.IP2.SmartSense.IP2SmartSenseCommonResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Function GetRequestsToPackage() As System.Collections.Generic.List(Of IP2ConfigurationRequest)
        ' The resource write always comes first, so binding writes follow it in the package.
        Dim requests = New List(Of IP2ConfigurationRequest) From {
            GetSmartSenseCommonWriteRequest()
        }
        requests.AddRange(GetBindingWriteRequests())
        Return requests
    End Function

    Private Function GetSmartSenseCommonWriteRequest() As IP2ConfigurationRequest
        Return CreateConfigurationWriteRequest("Write", Sub(ByVal writerResolver As Braretix.Shared.ObjectWrite.ObjectWriterResolver)
                                                            ' Uses the runtime type of ObjectToWrite, so a
                                                            ' derived resource is also mapped to the common
                                                            ' resource JSON writer.
                                                            writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2SmartSenseCommonResourceJsonWriter))
                                                        End Sub)
    End Function

    Private Function GetBindingWriteRequests() As List(Of IP2ConfigurationRequest)
        Dim requests = New List(Of IP2ConfigurationRequest)
        ' When TryRefreshBindings returns False, the list stays empty and only the resource write
        ' request is packaged.
        If ObjectToWrite.TryRefreshBindings Then
            For Each binding In ObjectToWrite.BindingManager.GetBindings
                requests.Add(CreateConfigurationWriteRequest("WriteBacnetSmartSenseValueBinding", binding, Nothing))
            Next
        End If
        Return requests
    End Function
End Class
End Namespace
