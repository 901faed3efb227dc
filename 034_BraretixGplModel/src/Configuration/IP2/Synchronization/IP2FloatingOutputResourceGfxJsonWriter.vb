' Supplies the write requests for a floating output resource, which the base writer packages into
' JSON. There are two requests: the hardware IO module request and the request named "Write". Each
' is created with a resolver callback that maps the resource's runtime type to its own writer
' class.
Imports Braretix.Shared.ObjectWrite

Namespace Configuration.IP2.Synchronization

  Public Class IP2FloatingOutputResourceGfxJsonWriter
    Inherits IP2GfxConfigurableResourceJsonWriter

    Public Shadows Property ObjectToWrite As IP2BacnetFloatingOutputResource
      Get
        Return DirectCast(MyBase.ObjectToWrite, IP2BacnetFloatingOutputResource)
      End Get
      Set(value As IP2BacnetFloatingOutputResource)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Public Overrides Function CanWrite(objectType As System.Type) As Boolean
      Return GetType(IP2BacnetFloatingOutputResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Function GetRequestsToPackage() As System.Collections.Generic.List(Of IP2ConfigurationRequest)
      ' The hardware IO module request comes first and "Write" second. The base class appends
      ' runtime requests to this list, so it must be a new mutable list on each call.
      Return New List(Of IP2ConfigurationRequest) From {GetHardwareIOModuleWriteRequest(), GetWriteRequest()}
    End Function

#Region " IOModule Configuration "

#Region " Hardware IO Module "

    Private Function GetHardwareIOModuleWriteRequest() As IP2ConfigurationRequest
      Dim mqttRequest As IP2ConfigurationRequest = CreateConfigurationWriteRequest("WriteHardwareIOModule", Sub(writerResolver) writerResolver.RegisterObjectWriter(ObjectToWrite.[GetType](), GetType(IP2FloatingOutputResourceHardwareIOModuleJsonWriter)))

      ' The request is marked transient on the packager that InternalWriteToJToken created for
      ' this write. GfxPackager is set before GetRequestsToPackage is called, so it is not Nothing
      ' here.
      GfxPackager.RegisterTransientRequest(mqttRequest)

      Return mqttRequest
    End Function

#End Region ' Hardware IO Module

#Region " Bacnet "

    Private Function GetWriteRequest() As IP2ConfigurationRequest
      Return CreateConfigurationWriteRequest("Write", Sub(writerResolver) writerResolver.RegisterObjectWriter(ObjectToWrite.[GetType](), GetType(IP2FloatingOutputResourceJsonWriter)))
    End Function

#End Region ' Bacnet

#End Region ' IOModule Configuration

  End Class

End Namespace
