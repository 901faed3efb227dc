' Serializes a SmartSense module resource by handing the base writer a one-element request list.
' The shadowed property gives a typed view of the base writer's object, and CanWrite decides which
' types this writer accepts. The write callback reads ObjectToWrite, so it must be set before the
' callback runs.
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization.SmartSense

''' <summary>
''' Packages a module resource as a single "Write" request; unlike the common resource writer it
''' sends no binding requests.
''' </summary>
Public Class IP2SmartSenseModuleResourceGfxJsonWriter
    Inherits IP2GfxConfigurableResourceJsonWriter

    ''' <summary>
    ''' Storage stays in the base property, so base-class code and this class always see the same
    ''' object.
    ''' </summary>
    Public Shadows Property ObjectToWrite() As Braretix.Gpl.Model.Configuration.IP2.SmartSense.IP2SmartSenseModuleResource
        Get
            ' Nothing passes through unchanged, while an object of an unrelated type throws
            ' InvalidCastException.
            Return CType(MyBase.ObjectToWrite, Braretix.Gpl.Model.Configuration.IP2.SmartSense.IP2SmartSenseModuleResource)
        End Get
        Set(ByVal value As Braretix.Gpl.Model.Configuration.IP2.SmartSense.IP2SmartSenseModuleResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As System.Type) As Boolean
        ' IsAssignableFrom also accepts subclasses of the module resource, not just the exact
        ' type.
        Return GetType(Braretix.Gpl.Model.Configuration.IP2.SmartSense.IP2SmartSenseModuleResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Function GetRequestsToPackage() As System.Collections.Generic.List(Of IP2ConfigurationRequest)
        Dim requests = New List(Of IP2ConfigurationRequest) From {
            GetSmartSenseModuleWriteRequest()
        }
        Return requests
    End Function

    Private Function GetSmartSenseModuleWriteRequest() As IP2ConfigurationRequest
        ' Registration uses the runtime type, so a derived module instance still resolves to the
        ' module writer.
        Return CreateConfigurationWriteRequest("Write", Sub(ByVal writerResolver As Braretix.Shared.ObjectWrite.ObjectWriterResolver)
                                                            ' Maps the module's runtime type to
                                                            ' IP2SmartSenseModuleResourceJsonWriter, which then
                                                            ' writes the request body.
                                                            writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2SmartSenseModuleResourceJsonWriter))
                                                        End Sub)
    End Function
End Class
End Namespace
