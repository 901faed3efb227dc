' Reads the configuration node of a floating output resource. It hands the base class's
' ReadRequestConfiguration a single request named "Read", with a callback that maps the resource's
' runtime type to IP2FloatingOutputResourceJsonReader.
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization

  Public Class IP2FloatingOutputResourceGfxJsonReader
    Inherits IP2GfxConfigurableResourceJsonReader

    Public Shadows Property ObjectToRead As IP2BacnetFloatingOutputResource
      Get
        Return DirectCast(MyBase.ObjectToRead, IP2BacnetFloatingOutputResource)
      End Get
      Set(value As IP2BacnetFloatingOutputResource)
        MyBase.ObjectToRead = value
      End Set
    End Property

    Public Overrides Function CanRead(objectType As System.Type) As Boolean
      Return GetType(IP2BacnetFloatingOutputResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub ReadConfigration(node As Newtonsoft.Json.Linq.JToken)
      ReadRequestConfiguration(node, "Read", Sub(readerResolver)
                                               ' The reader is registered for
                                               ' ObjectToRead.GetType(), the actual runtime type,
                                               ' so subclasses accepted by CanRead resolve to this
                                               ' reader too.
                                               readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2FloatingOutputResourceJsonReader))
                                             End Sub)
    End Sub
  End Class

End Namespace
