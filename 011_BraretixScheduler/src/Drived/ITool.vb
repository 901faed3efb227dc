' Exposes the ToolAttribute that describes a tool, readable and replaceable.
Imports Braretix.Scheduler.UI.Enums.Attributes

Namespace Drived

    Public Interface ITool

        Property Info() As ToolAttribute

    End Interface

End Namespace
