Namespace Shapes.Blocks.IP2

  ''' <summary>
  ''' IP2 variant of the generic extension block; only the associated resource type differs from
  ''' the base.
  ''' </summary>
  <Serializable(), Platforms.PlatformInheritedSurrogate, SinglePlatformRequirement("IP2"), SinglePlatformRequirement("Template:GenericExtension")>
  Public Class IP2GenericExtension
    Inherits IP.IPGenericExtension

    Public Overrides ReadOnly Property ResourceType As System.Type
      Get
        Return (GetType(Configuration.IP2.IP2GenericExtensionResource))
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

    Public Overrides Function Clone() As Shape
      Dim s As New IP2GenericExtension()
      CopyShapeProperties(s)

      Return (s)
    End Function

  End Class
End Namespace
