' Fan speed icon states from 1000; each blink state is its steady state plus 9, so Low at 1002
' blinks as 1011.
Imports System.ComponentModel

Namespace Configuration.Common
    <SmartVueSelectableIcon(6)>
    <Description("FanSpeed")>
    Public Enum SmartVueFanSpeedIcon
        ''' <summary>
        ''' Hidden = 1000 matches the alarm, blind, clock and occupancy icon enums.
        ''' </summary>
        <Description("(Hide)")>
        Hidden = 1000

        <Description("Off")>
        Off = 1001

        <Description("Low")>
        Low = 1002

        <Description("Medium")>
        Medium = 1003

        <Description("High")>
        High = 1004

        <Description("Auto")>
        Auto = 1005

        <Description("Auto Low")>
        AutoLow = 1006

        <Description("Auto Medium")>
        AutoMedium = 1007

        <Description("Auto High")>
        AutoHigh = 1008

        ''' <summary>
        ''' 1009 is left unused, so Blink Off starts at 1010, which is Off 1001 plus 9.
        ''' </summary>
        <Description("Blink Off")>
        BlinkOff = 1010

        <Description("Blink Low")>
        BlinkLow = 1011

        <Description("Blink Medium")>
        BlinkMedium = 1012

        <Description("Blink High")>
        BlinkHigh = 1013

        <Description("Blink Auto")>
        BlinkAuto = 1014

        <Description("Blink Auto Low")>
        BlinkAutoLow = 1015

        <Description("Blink Auto Medium")>
        BlinkAutoMedium = 1016

        <Description("Blink Auto High")>
        BlinkAutoHigh = 1017
    End Enum
End Namespace
