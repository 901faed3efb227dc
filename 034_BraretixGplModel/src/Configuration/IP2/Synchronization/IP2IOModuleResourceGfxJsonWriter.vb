' Supplies the single write request for an IO module resource, which the base writer packages into
' JSON. The request is named "Write" and maps the resource's runtime type to
' IP2IOModuleResourceBacnetJsonWriter.
Imports Braretix.Shared.ObjectWrite

Namespace Configuration.IP2.Synchronization

  Public Class IP2IOModuleResourceGfxJsonWriter
    Inherits IP2GfxConfigurableResourceJsonWriter

    Public Shadows Property ObjectToWrite As IP2BacnetIOModuleResource
      Get
        Return DirectCast(MyBase.ObjectToWrite, IP2BacnetIOModuleResource)
      End Get
      Set(value As IP2BacnetIOModuleResource)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Public Overrides Function CanWrite(objectType As System.Type) As Boolean
      Return GetType(IP2BacnetIOModuleResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Function GetRequestsToPackage() As System.Collections.Generic.List(Of IP2ConfigurationRequest)
      ' No hardware IO module request is registered as transient here. Apart from runtime requests
      ' added by the base class, this is the only request.
      Return New List(Of IP2ConfigurationRequest) From {GetBacnetWriteRequest()}
    End Function

#Region " IOModule Configuration "

#Region " Bacnet "

    Private Function GetBacnetWriteRequest() As IP2ConfigurationRequest
      Return CreateConfigurationWriteRequest("Write", Sub(writerResolver) writerResolver.RegisterObjectWriter(ObjectToWrite.[GetType](), GetType(IP2IOModuleResourceBacnetJsonWriter)))
    End Function

#End Region ' Bacnet

#End Region ' IOModule Configuration

  End Class

End Namespace
