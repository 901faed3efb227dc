' IP2 variant of the BACnet sunblind output block. After the base class builds its ports, it makes
' the function input program-only, and it reports the IP2 sunblind resource type. Clone and the
' constructors keep copies and loaded blocks typed as this class.
Namespace Shapes.Blocks.IP2

  <Serializable, SinglePlatformRequirement("IP2.Bacnet"), SinglePlatformRequirement("Template:BacnetSunblindOutput")>
  Public Class IP2BacnetSunblindOutput
    Inherits IP.BacnetIPSunblindOutput


    ' ******************************************************************
    Public Overrides ReadOnly Property ResourceType As Type
      Get
        Return (GetType(Configuration.IP2.IP2BacnetSunblindOutputResource))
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
    Protected Overrides Sub CreatePorts()
      ' The base ports are created first, because FunctionInput is looked up on the block by the
      ' next step.
      MyBase.CreatePorts()

      ' The function input is program-only on every instance of this type, independent of the
      ' bound resource.
      Me.FunctionInput.SetProgramOnly(True)
    End Sub
    ' ******************************************************************
    Public Overrides Function Clone() As Shape
      ' Clone creates this derived type before copying, so the copy keeps the program-only
      ' function input created by CreatePorts.
      Dim s As New IP2BacnetSunblindOutput
      CopyShapeProperties(s)

      Return (s)
    End Function

  End Class

End Namespace
