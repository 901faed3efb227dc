' IP2 variant of the Modbus device block. It inherits all ports and behaviour and reports only the
' IP2 Modbus device resource type. Its constructors and Clone keep new, loaded and copied blocks
' typed as this class.
Namespace Shapes.Blocks.IP2

  <Serializable(), Platforms.PlatformInheritedSurrogate, SinglePlatformRequirement("IP2"), SinglePlatformRequirement("Template:ModbusDevice")>
  Public Class IP2ModbusDevice
    Inherits IP.IPModbusDevice

    ' ******************************************************************
    Public Overrides ReadOnly Property ResourceType As System.Type
      Get
        Return (GetType(Configuration.IP2.IP2ModbusDeviceResource))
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
    ' *******************************************************************
    Public Overrides Function Clone() As Shape
      ' Clone creates the derived type before copying shape properties, so the copy still binds to
      ' IP2ModbusDeviceResource.
      Dim s As New IP2ModbusDevice()
      CopyShapeProperties(s)

      Return (s)
    End Function

  End Class
End Namespace
