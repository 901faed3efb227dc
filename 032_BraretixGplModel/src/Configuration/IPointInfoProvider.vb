' Returns a PointInfo for the implementer.
Namespace Configuration
Public Interface IPointInfoProvider
    Function GetPointInformation() As PointInfo
End Interface
End Namespace
