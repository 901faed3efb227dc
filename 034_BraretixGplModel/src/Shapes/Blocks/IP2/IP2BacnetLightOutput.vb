' IP2 variant of the BACnet light output block. After the base class builds its ports, it makes
' the function input program-only. On each content update it also makes the dimming-disabled input
' program-only when the resource's output type is All. The rest of the behaviour comes from the
' base class.
Namespace Shapes.Blocks.IP2

  <Serializable(), SinglePlatformRequirement("IP2.Bacnet"), SinglePlatformRequirement("Template:BacnetLightOutput")>
  Public Class IP2BacnetLightOutput
    Inherits IP.BacnetIPLightOutput

    ' ******************************************************************
    Public Overrides ReadOnly Property ResourceType As System.Type
      Get
        Return (GetType(Configuration.IP2.IP2BacnetLightOutputResource))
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
      ' The base ports must exist first, because FunctionInput is looked up on the block after
      ' this call.
      MyBase.CreatePorts()

      ' The function input is program-only for every IP2 light output, whatever resource is bound.
      Me.FunctionInput.SetProgramOnly(True)
    End Sub
    ' ******************************************************************
    Public Overrides Function Clone() As Shape
      Dim s As New IP2BacnetLightOutput
      CopyShapeProperties(s)

      Return (s)
    End Function
    ' ******************************************************************
    Public Overrides Sub UpdateContent(ByVal resource As Configuration.ConfigurableResource)
      ' The base update runs first, so the dimming rule below is applied after whatever the base
      ' class sets.
      MyBase.UpdateContent(resource)
      ' TryCast yields Nothing for a null resource or a resource of another type, and then the
      ' dimming port is left unchanged.
      Dim res As Configuration.IP2.IP2BacnetLightOutputResource = TryCast(resource, Configuration.IP2.IP2BacnetLightOutputResource)
      If (Not res Is Nothing) Then
        ' The port becomes program-only when the output type is All and is released for any other
        ' output type, so it is recomputed on every update.
        Me.DimmingDisabledInput.SetProgramOnly(res.OutputType.Value = Configuration.Common.LightAndSunblindOutputType.All)
      End If
    End Sub


  End Class
End Namespace
