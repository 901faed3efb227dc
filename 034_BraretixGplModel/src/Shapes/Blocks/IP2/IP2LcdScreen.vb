' IP2 variant of the LCD screen block. It inherits all ports and behaviour and reports only the
' IP2 LCD screen resource type, with constructors and Clone that keep new, loaded and copied
' blocks typed as this class.
Imports Braretix.Gpl.Model.Configuration.IP2

Namespace Shapes.Blocks.IP2

  <Serializable, Platforms.PlatformInheritedSurrogate, SinglePlatformRequirement("IP2"), SinglePlatformRequirement("Template:Lcd")>
  Public Class IP2LcdScreen
    Inherits IP.IPLcdScreen


    ' ******************************************************************
    Public Overrides ReadOnly Property ResourceType As System.Type
      Get
        Return (GetType(IP2LcdScreenResource))
      End Get
    End Property
    ' ******************************************************************
    Public Sub New()
      MyBase.New()
    End Sub
    ' ******************************************************************
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo,
                        ByVal context As System.Runtime.Serialization.StreamingContext)

      MyBase.New(info, context)

    End Sub
    ' ******************************************************************
    Public Overrides Function Clone() As Shape
      ' Clone creates the derived type before copying shape properties, so the copy still reports
      ' IP2LcdScreenResource.
      Dim s As New IP2LcdScreen
      CopyShapeProperties(s)

      Return (s)
    End Function

  End Class

End Namespace
