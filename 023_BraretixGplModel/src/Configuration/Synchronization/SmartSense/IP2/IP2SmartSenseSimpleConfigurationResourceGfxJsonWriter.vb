' Packages the write of an IP2 SmartSense simple configuration resource as GFX configuration
' requests. GetRequestsToPackage returns a one-element list holding a request named "Write". That
' request's callback registers IP2SmartSenseSimpleConfigurationResourceJsonWriter on the writer
' resolver, so the object is serialized by that writer.
Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense.Default

Namespace Configuration.Synchronization.SmartSense.IP2
''' <summary>
''' GFX Stream Writer specialized writer that write user configuration.
''' </summary>
Public Class IP2SmartSenseSimpleConfigurationResourceGfxJsonWriter
    Inherits IP2GfxConfigurableResourceJsonWriter

    Protected Overrides Function GetRequestsToPackage() As List(Of Configuration.IP2.Synchronization.IP2ConfigurationRequest)
        Return New List(Of Configuration.IP2.Synchronization.IP2ConfigurationRequest) From {GetSmartSenseSimpleConfigurationResourceWriteRequest()}
    End Function

    Private Function GetSmartSenseSimpleConfigurationResourceWriteRequest() As Configuration.IP2.Synchronization.IP2ConfigurationRequest
        Return Me.CreateConfigurationWriteRequest(
                "Write",
                                                  Sub(writerResolver)
                                                      ' The registration is keyed on the concrete runtime
                                                      ' type of ObjectToWrite, so the writer is matched to
                                                      ' that exact object type, including a subclass.
                                                      writerResolver.RegisterObjectWriter(Me.ObjectToWrite.GetType(), GetType(IP2SmartSenseSimpleConfigurationResourceJsonWriter))
                                                  End Sub
            )
    End Function

End Class
End Namespace
