' Defines the IP2 variant of the M-Bus device block. The block is usable only where the platform
' meets both the IP2 requirement and the M-Bus device template requirement. It links the block to
' the IP2 M-Bus configuration resource type and supports both serialization and cloning.
Imports System.Xml.Serialization

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.MBus

Imports Braretix.Shared.Properties

Namespace Model.Shapes.Blocks.IP2.MBus
<Serializable()>
<Model.Platforms.PlatformInheritedSurrogateAttribute()>
<SinglePlatformRequirement("IP2")>
<SinglePlatformRequirement("Template:MBusDevice")>
Public Class IP2MBusDevice
Inherits IP.MBus.MBusDevice

#Region "Construction"
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance from serialized data.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo,
                      ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

#Region "Overrides/Overridables"
    ''' <summary>
    ''' Gets the corresponding configuration resource type
    ''' </summary>
    Public Overrides ReadOnly Property ResourceType As System.Type
        Get
            ' Returns the IP2 resource type rather than the base one, which ties this block to IP2
            ' M-Bus device configuration.
            Return GetType(Configuration.IP2.MBus.IP2MBusDeviceResource)
        End Get
    End Property


    ''' <summary>
    ''' Creates a fresh IP2MBusDevice so the clone keeps its concrete type, then copies the shape
    ''' properties onto it.
    ''' </summary>
    Public Overrides Function Clone() As Shape
        Dim copy As New IP2MBusDevice
        '  Copy shape properties
        Me.CopyShapeProperties(copy)
        Return copy
    End Function

#End Region

End Class
End Namespace
