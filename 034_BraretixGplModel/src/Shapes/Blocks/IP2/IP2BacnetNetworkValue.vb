' IP2 variant of the BACnet network value block. It inherits all ports and behaviour and only
' reports the IP2 network value resource type. Its constructors and Clone keep new, loaded and
' copied instances of this derived type.
Namespace Shapes.Blocks.IP2

  <Serializable(), Platforms.PlatformInheritedSurrogate, SinglePlatformRequirement("IP2.Bacnet")>
  Public Class IP2BacnetNetworkValue
    Inherits IP.BacnetIPNetworkValue

    ' ******************************************************************
    Public Overrides ReadOnly Property ResourceType As System.Type
      Get
        Return (GetType(Configuration.IP2.IP2BacnetNetworkValueResource))
      End Get
    End Property
    ' ******************************************************************
    Public Sub New()
      MyBase.New()
    End Sub
    ' ******************************************************************
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub
    ' ******************************************************************
    Public Overrides Function Clone() As Shape
      ' Clone creates the derived type and copies the shape properties into it, so the copy keeps
      ' the IP2 resource type.
      Dim s As New IP2BacnetNetworkValue()
      CopyShapeProperties(s)

      Return (s)
    End Function

  End Class
End Namespace
