' Adapts the inherited BACnet floating output block to the IP2 platform. It reuses the base
' class's ports and behaviour and changes only the resource type it reports. Its own constructors
' and Clone keep new, loaded and copied blocks typed as this class.
Namespace Shapes.Blocks.IP2

  <Serializable(), SinglePlatformRequirement("IP2.Bacnet"), SinglePlatformRequirement("Template:BacnetHardwareOutputFloating")>
  Public Class IP2BacnetFloatingOutput
    Inherits IP.BacnetIPFloatingOutput


    ' ******************************************************************
    Public Overrides ReadOnly Property ResourceType As Type
      Get
        ' The block binds to the IP2 floating output resource rather than to the base class's
        ' resource type.
        Return (GetType(Configuration.IP2.IP2BacnetFloatingOutputResource))
      End Get
    End Property
    ' ******************************************************************
    Public Sub New()
      MyBase.New()
    End Sub
    ' ******************************************************************
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      ' Lets the serialization machinery rebuild this type from saved data by passing the saved
      ' data to the base constructor.
      MyBase.New(info, context)
    End Sub
    ' ******************************************************************
    Public Overrides Function Clone() As Shape
      ' Clone builds this derived type before copying shape properties into it, so the copy stays
      ' an IP2BacnetFloatingOutput.
      Dim s As New IP2BacnetFloatingOutput()
      CopyShapeProperties(s)

      Return (s)
    End Function

  End Class

End Namespace
