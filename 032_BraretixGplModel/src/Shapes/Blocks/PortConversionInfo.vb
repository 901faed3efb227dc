' Base for port value conversions. Subclasses supply a multiplier and an offset, each possibly
' depending on the project, and a typed Clone that ICloneable.Clone forwards to. Changing the
' measurement system does nothing by default.
Namespace Shapes.Blocks
Public MustInherit Class PortConversionInfo
    Implements ICloneable

    Public MustOverride Function GetConversionMultiplier(ByVal project As Project) As Double
    Public MustOverride Function GetConversionOffset(ByVal project As Project) As Double
    Public MustOverride Function Clone() As PortConversionInfo

    Protected Sub New()

    End Sub

    Public Overridable Sub ChangeMeasurementSystem(ByVal newSystem As Braretix.Network.Data.MeasurementSystem)

    End Sub

    Private Function CloneObject() As Object Implements ICloneable.Clone
        Return Clone()
    End Function
End Class
End Namespace
