' Occupancy modes numbered 0 to 3, plus Nul at -1.
Imports Braretix.Scheduler.UI.Enums.Attributes

Namespace Model.Enums

    ''' <summary>
    ''' Represents the occupancy source.
    ''' </summary>
    Public Enum OccupancySource
        ''' <summary>
        ''' Nul has no attribute, unlike every other member.
        ''' </summary>
        Nul = -1

        ''' <summary>
        ''' Occupied uses DefaultValue rather than DisplayName.
        ''' </summary>
        <DefaultValue("Occupied", 0, "Occupied", True)> _
        Occupied = 0

        <DisplayName("Unoccupied", 1, "Unoccupied")> _
        Unoccupied = 1

        <DisplayName("Bypass", 2, "Bypass")> _
        Bypass = 2

        <DisplayName("Standby", 3, "Standby")> _
        Standby = 3
    End Enum

End Namespace
