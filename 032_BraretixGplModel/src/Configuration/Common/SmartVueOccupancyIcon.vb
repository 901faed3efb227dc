' Occupancy icon states from 1000; each blink state is its steady state plus 8, so Occupied at
' 1006 blinks as 1014.
Imports System.ComponentModel

Namespace Configuration.Common
    <SmartVueSelectableIcon(7)>
    <Description("Occupancy")>
    Public Enum SmartVueOccupancyIcon
        ''' <summary>
        ''' Hidden = 1000 has no blink counterpart.
        ''' </summary>
        <Description("(Hide)")>
        Hidden = 1000

        <Description("Occupied Day")>
        OccupiedDay = 1001

        <Description("Unoccupied Night")>
        UnoccupiedNight = 1002

        <Description("Occupied Night")>
        OccupiedNight = 1003

        <Description("Unoccupied Day")>
        UnoccupiedDay = 1004

        <Description("Unoccupied")>
        Unoccupied = 1005

        <Description("Occupied")>
        Occupied = 1006

        ''' <summary>
        ''' 1007 and 1008 stay unused; blink values begin at 1009, which is OccupiedDay 1001 plus 8.
        ''' </summary>
        <Description("Blink Occupied Day")>
        BlinkOccupiedDay = 1009

        <Description("Blink Unoccupied Night")>
        BlinkUnoccupiedNight = 1010

        <Description("Blink Occupied Night")>
        BlinkOccupiedNight = 1011

        <Description("Blink Unoccupied Day")>
        BlinkUnoccupiedDay = 1012

        <Description("Blink Unoccupied")>
        BlinkUnoccupied = 1013

        <Description("Blink Occupied")>
        BlinkOccupied = 1014
    End Enum
End Namespace
