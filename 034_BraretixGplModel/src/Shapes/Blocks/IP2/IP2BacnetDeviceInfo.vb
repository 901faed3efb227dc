Imports Braretix.Gpl.Model.Shapes.Blocks.IP

Namespace Shapes.Blocks.IP2

    ''' <summary>
    ''' The device information block of the IP2 platform: the IP device information block, compiled
    ''' by IP2Compilation.GenerateDeviceInfo.
    ''' </summary>
    <Serializable()>
    <Platforms.PlatformInheritedSurrogate()>
    <SinglePlatformRequirement("IP2.Bacnet")>
    Public Class IP2BacnetDeviceInfo
        Inherits IPDeviceInfo

        Public Sub New()
            MyBase.New()
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Function Clone() As Shape
            Dim cloned As New IP2BacnetDeviceInfo()
            Me.CopyShapeProperties(cloned)
            Return cloned
        End Function

    End Class

End Namespace
