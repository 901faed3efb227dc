' Collection of vertical axes, adding nothing to AxisCollection(Of VerticalAxisInfo).
Namespace Graphics.TrendLog
	Public Class VerticalAxisCollection
		Inherits AxisCollection(Of VerticalAxisInfo)

	End Class
End Namespace
