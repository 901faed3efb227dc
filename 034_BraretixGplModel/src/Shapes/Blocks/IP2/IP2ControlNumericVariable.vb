Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Shapes
Namespace Shapes.Blocks.IP2
    ''' <summary>
    ''' Represents a control numeric variable block: the internal variable block bound to an
    ''' <see cref="IP2ControlNumericVariableResource"/> of an IP2 device.
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
        SinglePlatformRequirement("IP2")>
    Public Class IP2ControlNumericVariable
        Inherits InternalVariable

        ''' <summary>
        ''' Points the block at the IP2 control numeric variable resource type in place of the
        ''' internal variable resource the base class supplies.
        ''' </summary>
        Public Overrides ReadOnly Property ResourceType As Type
            Get
                Return GetType(IP2ControlNumericVariableResource)
            End Get
        End Property

        Public Sub New()
        End Sub

        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Function Clone() As Shape
            Dim result As New IP2ControlNumericVariable()
            MyBase.CopyShapeProperties(result)
            Return result
        End Function
    End Class
End Namespace
