Imports System.Runtime.Serialization

Namespace Model.Shapes.Blocks.IP2.EnOcean
''' <summary>
''' IP2 form of the EnOcean device block. The attributes restrict it to the IP2 platform with the
''' EnOceanDevice template.
''' </summary>
<Serializable()>
<Model.Platforms.PlatformInheritedSurrogateAttribute()>
<SinglePlatformRequirement("IP2")>
<SinglePlatformRequirement("Template:EnOceanDevice")>
Public Class IP2EnOceanDevice
    Inherits IP.EnOcean.EnOceanDevice

#Region "Construction"
    Public Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region

#Region "Overrides"
    ''' <summary>
    ''' Pairs the block with IP2EnOceanDeviceResource.
    ''' </summary>
    Public Overrides ReadOnly Property ResourceType As Type
        Get
            Return GetType(Configuration.IP2.EnOcean.IP2EnOceanDeviceResource)
        End Get
    End Property

    Public Overrides Function Clone() As Shape
        Dim copy As New IP2EnOceanDevice()
        CopyShapeProperties(copy)

        Return copy
    End Function
#End Region

End Class
End Namespace
