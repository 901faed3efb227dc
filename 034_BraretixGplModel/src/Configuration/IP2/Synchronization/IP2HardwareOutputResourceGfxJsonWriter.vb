' Produces the write requests for a hardware output resource, which the base writer packages into
' JSON. The hardware IO module and hardware IO requests are always included. The BACnet request
' and the BacnetHardwareIO binding request are added only when the resource is configured. Every
' request registers a writer class for the resource's runtime type. The hardware IO and BACnet
' requests also swap in a fresh JsonAttributeResolver while they are created.
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization

  Public Class IP2HardwareOutputResourceGfxJsonWriter
    Inherits IP2GfxConfigurableResourceJsonWriter

    Public Shadows Property ObjectToWrite As IP2BacnetHardwareOutputResource
      Get
        Return DirectCast(MyBase.ObjectToWrite, IP2BacnetHardwareOutputResource)
      End Get
      Set(value As IP2BacnetHardwareOutputResource)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Public Overrides Function CanWrite(objectType As System.Type) As Boolean
      Return GetType(IP2BacnetHardwareOutputResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Function GetRequestsToPackage() As System.Collections.Generic.List(Of IP2ConfigurationRequest)
      Dim requestsToPackage As New List(Of IP2ConfigurationRequest)

      requestsToPackage.Add(GetHardwareIOModuleWriteRequest())
      requestsToPackage.Add(GetHardwareIOWriteRequest())

      ' An unconfigured resource yields two requests, while a configured one yields four, in the
      ' order added here.
      If ObjectToWrite.IsConfigured Then
        requestsToPackage.Add(GetBacnetWriteRequest())
        requestsToPackage.AddRange(GetBindingWriteRequests())
      End If

      Return requestsToPackage
    End Function

#Region " Output Configuration "

#Region " Hardware IO Module "

    Private Function GetHardwareIOModuleWriteRequest() As IP2ConfigurationRequest
      Dim mqttRequest As IP2ConfigurationRequest = CreateConfigurationWriteRequest("WriteHardwareIOModule", Sub(writerResolver) writerResolver.RegisterObjectWriter(ObjectToWrite.[GetType](), GetType(IP2HardwareOutputResourceHardwareIOModuleJsonWriter)))

      ' The request is marked transient on the packager the base class created for the current
      ' write, which must already exist.
      GfxPackager.RegisterTransientRequest(mqttRequest)

      Return mqttRequest
    End Function

#End Region ' Hardware IO Module

#Region " Hardware IO "

    Private Function GetHardwareIOWriteRequest() As IP2ConfigurationRequest
      Return CreateConfigurationWriteRequest("WriteHardwareIO", Sub(writerResolver) writerResolver.RegisterObjectWriter(ObjectToWrite.[GetType](), GetType(IP2HardwareOutputResourceHardwareIOJsonWriter)), New JsonAttributeResolver())
    End Function

#End Region ' Hardware IO

#Region " Bacnet "

    Private Function GetBacnetWriteRequest() As IP2ConfigurationRequest
      Return CreateConfigurationWriteRequest("WriteBacnet", Sub(writerResolver) writerResolver.RegisterObjectWriter(ObjectToWrite.[GetType](), GetType(IP2HardwareOutputResourceBacnetJsonWriter)), New JsonAttributeResolver())
    End Function

    Private Function GetBindingWriteRequests() As List(Of IP2ConfigurationRequest)
      Dim configurationRequests As New List(Of IP2ConfigurationRequest)()
      ' The binding named "BacnetHardwareIO" is written as the object itself, using the platform's
      ' default writers because the callback is Nothing. If GetBinding returns Nothing, the
      ' three-argument overload throws ArgumentNullException.
      Dim bacnetHardwareIOBinding As Binding = ObjectToWrite.BindingManager.GetBinding("BacnetHardwareIO")

      configurationRequests.Add(CreateConfigurationWriteRequest("WriteBacnetHardwareIOBinding", bacnetHardwareIOBinding, Nothing))

      Return configurationRequests
    End Function

#End Region ' Bacnet

#End Region ' Output Configuration

  End Class

End Namespace
