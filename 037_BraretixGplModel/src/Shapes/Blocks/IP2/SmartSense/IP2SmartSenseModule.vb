Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense

Namespace Shapes.Blocks.IP2.SmartSense

    ''' <summary>
    ''' Represents a SmartSense (BLE room device) module on an IP2 controller: the IP module, whose
    ''' index takes IP2 SmartSense module resources.
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
    SinglePlatformRequirement("IP2"),
    SinglePlatformRequirement("Template:SmartSenseModule")>
    Public Class IP2SmartSenseModule
        Inherits SmartSenseModule

        Public Overrides ReadOnly Property ResourceType As Type
            Get
                Return GetType(IP2SmartSenseModuleResource)
            End Get
        End Property

        Public Sub New()
        End Sub

        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class

End Namespace
