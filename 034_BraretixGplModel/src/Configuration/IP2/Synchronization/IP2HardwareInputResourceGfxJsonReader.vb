' Reads a hardware input resource's configuration in two stages through the base class's
' ReadRequestConfiguration. The "ReadHardwareIO" request is always read, and "ReadBacnet" is read
' only when the resource reports IsConfigured. Each stage registers its own reader class for the
' resource's runtime type and passes True and a new JsonAttributeResolver.
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization

  Public Class IP2HardwareInputResourceGfxJsonReader
    Inherits IP2GfxConfigurableResourceJsonReader

    Public Shadows Property ObjectToRead As IP2BacnetHardwareInputResource
      Get
        Return DirectCast(MyBase.ObjectToRead, IP2BacnetHardwareInputResource)
      End Get
      Set(value As IP2BacnetHardwareInputResource)
        MyBase.ObjectToRead = value
      End Set
    End Property

    Public Overrides Function CanRead(objectType As System.Type) As Boolean
      Return GetType(IP2BacnetHardwareInputResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub ReadConfigration(node As Newtonsoft.Json.Linq.JToken)
      ReadHardwareIOConfiguration(node)

      ' IsConfigured is evaluated only after the hardware IO stage has run. When it is False, the
      ' BACnet part of node is not read at all.
      If ObjectToRead.IsConfigured Then
        ReadBacnetConfiguration(node)
      End If
    End Sub

#Region " Input Configuration "

#Region " Hardware IO "

    Private Sub ReadHardwareIOConfiguration(node As Newtonsoft.Json.Linq.JToken)
      ReadRequestConfiguration(node, "ReadHardwareIO", Sub(readerResolver)
                                                         ' Each stage creates its own JsonAttributeResolver
                                                         ' instead of sharing one between the two requests.
                                                         readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2HardwareInputResourceHardwareIOJsonReader))
                                                       End Sub, True, New JsonAttributeResolver())
    End Sub

#End Region ' Hardware IO

#Region " Bacnet "

    Private Sub ReadBacnetConfiguration(node As Newtonsoft.Json.Linq.JToken)
      ReadRequestConfiguration(node, "ReadBacnet", Sub(readerResolver)
                                                     readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2HardwareInputResourceBacnetJsonReader))
                                                   End Sub, True, New JsonAttributeResolver())
    End Sub

#End Region ' Bacnet

#End Region ' Input Configuration

  End Class

End Namespace
