' Reads an IO module resource's configuration with one request named "Read". The request goes
' through the base class's ReadRequestConfiguration, with a callback mapping the resource's
' runtime type to IP2IOModuleResourceBacnetJsonReader.
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization

  Public Class IP2IOModuleResourceGfxJsonReader
    Inherits IP2GfxConfigurableResourceJsonReader

    Public Shadows Property ObjectToRead As IP2BacnetIOModuleResource
      Get
        Return DirectCast(MyBase.ObjectToRead, IP2BacnetIOModuleResource)
      End Get
      Set(value As IP2BacnetIOModuleResource)
        MyBase.ObjectToRead = value
      End Set
    End Property

    Public Overrides Function CanRead(objectType As System.Type) As Boolean
      Return GetType(IP2BacnetIOModuleResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub ReadConfigration(node As Newtonsoft.Json.Linq.JToken)
      ' Unlike the hardware readers, this reader has no IsConfigured check, so the BACnet part is
      ' always read.
      ReadBacnetConfiguration(node)
    End Sub

#Region " IOModule Configuration "


#Region " Bacnet "

    Private Sub ReadBacnetConfiguration(node As Newtonsoft.Json.Linq.JToken)
      ReadRequestConfiguration(node, "Read", Sub(readerResolver)
                                               readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2IOModuleResourceBacnetJsonReader))
                                             End Sub)
    End Sub

#End Region ' Bacnet

#End Region ' IOModule Configuration

  End Class

End Namespace
