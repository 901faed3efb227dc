' Lets a layout object request a width, a height and margins, each held as a GenericProperty.
Imports Braretix.Shared.Properties

Public Interface ISmartSenseLayoutExtentsRequestable
    ReadOnly Property RequestedWidth As GenericProperty(Of SmartSenseLayoutExtent)
    ReadOnly Property RequestedHeight As GenericProperty(Of SmartSenseLayoutExtent)
    ReadOnly Property RequestedMargins As GenericProperty(Of SmartSenseLayoutMargins)

End Interface
