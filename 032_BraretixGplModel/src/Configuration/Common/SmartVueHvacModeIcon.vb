' Lists the HVAC mode icon states, each with its display text in a Description attribute, under
' the SmartVueSelectableIcon(14) tag. Values fall in three bands: manual steady states from 1000
' to 1012, Auto steady states from 1013 to 1025, and blink states from 1028 to 1052. Each band
' repeats the same order of heating, cooling and humidity parts, so a fixed offset moves a mode
' from one band to the next. Renumbering or inserting a member breaks the offsets that the member
' summaries describe.
Imports System.ComponentModel

Namespace Configuration.Common
    ''' <summary>
    ''' Values are built from parts: 1000, plus Heat 1, Cool 2 or EmergencyHeat 3, plus 4 for
    ''' Humidify or 8 for Dehumidify; EmergencyOff is 1000 plus 12.
    ''' </summary>
    <SmartVueSelectableIcon(14)>
    <Description("HVAC Mode")>
    Public Enum SmartVueHvacModeIcon
        ''' <summary>
        ''' Hidden is the bare base of 1000 with no parts added, and the Auto offset counts from it.
        ''' </summary>
        <Description("(Hide)")>
        Hidden = 1000

        <Description("Heat")>
        Heat = 1001

        <Description("Cool")>
        Cool = 1002

        <Description("Emergency Heat")>
        EmergencyHeat = 1003

        ''' <summary>
        ''' Humidify alone is 1000 + 4, with no heating or cooling part.
        ''' </summary>
        <Description("Humidify")>
        Humidify = 1004

        ''' <summary>
        ''' Heat part 1 plus humidify part 4 gives 1000 + 1 + 4 = 1005.
        ''' </summary>
        <Description("Heat Humidify")>
        HeatHumidify = 1005

        <Description("Cool Humidify")>
        CoolHumidify = 1006

        <Description("Emergency Heat Humidify")>
        EmergencyHeatHumidify = 1007

        ''' <summary>
        ''' Dehumidify alone is 1000 + 8, with no heating or cooling part.
        ''' </summary>
        <Description("Dehumidify")>
        Dehumidify = 1008

        <Description("Heat Dehumidify")>
        HeatDehumidify = 1009

        <Description("Cool Dehumidify")>
        CoolDehumidify = 1010

        ''' <summary>
        ''' 1000 + 3 + 8 = 1011 is the largest composed manual value.
        ''' </summary>
        <Description("Emergency Heat Dehumidify")>
        EmergencyHeatDehumidify = 1011

        ''' <summary>
        ''' The 12 here equals 4 + 8, the humidify and dehumidify parts together, and no other
        ''' member uses that pair, so this value does not clash with a composed mode.
        ''' </summary>
        <Description("Emergency Off")>
        EmergencyOff = 1012

        ''' <summary>
        ''' Auto variants add 13 to the matching manual value, e.g. CoolHumidify 1006 becomes
        ''' AutoCoolHumidify 1019; Auto itself is Hidden plus 13.
        ''' </summary>
        <Description("Auto")>
        Auto = 1013

        ''' <summary>
        ''' AutoHeat is Heat 1001 plus 13.
        ''' </summary>
        <Description("Auto Heat")>
        AutoHeat = 1014

        <Description("Auto Cool")>
        AutoCool = 1015

        <Description("Auto Emergency Heat")>
        AutoEmergencyHeat = 1016

        <Description("Auto Humidify")>
        AutoHumidify = 1017

        <Description("Auto Heat Humidify")>
        AutoHeatHumidify = 1018

        <Description("Auto Cool Humidify")>
        AutoCoolHumidify = 1019

        <Description("Auto Emergency Heat Humidify")>
        AutoEmergencyHeatHumidify = 1020

        <Description("Auto Dehumidify")>
        AutoDehumidify = 1021

        <Description("Auto Heat Dehumidify")>
        AutoHeatDehumidify = 1022

        <Description("Auto Cool Dehumidify")>
        AutoCoolDehumidify = 1023

        ''' <summary>
        ''' AutoEmergencyHeatDehumidify is EmergencyHeatDehumidify 1011 plus 13, which gives 1024.
        ''' </summary>
        <Description("Auto Emergency Heat Dehumidify")>
        AutoEmergencyHeatDehumidify = 1024

        ''' <summary>
        ''' AutoEmergencyOff is EmergencyOff 1012 plus 13, which gives 1025 and ends the Auto steady
        ''' band.
        ''' </summary>
        <Description("Auto Emergency Off")>
        AutoEmergencyOff = 1025

        ''' <summary>
        ''' 1026 and 1027 are unused, and Hidden has no blink value. Each blink value is its steady
        ''' value plus 27, e.g. BlinkAutoCoolDehumidify is 1000 + 2 + 8 + 13 + 27 = 1050.
        ''' </summary>
        <Description("Blink Heat")>
        BlinkHeat = 1028

        ''' <summary>
        ''' BlinkCool is Cool 1002 plus 27, which gives 1029.
        ''' </summary>
        <Description("Blink Cool")>
        BlinkCool = 1029

        <Description("Blink Emergency Heat")>
        BlinkEmergencyHeat = 1030

        <Description("Blink Humidify")>
        BlinkHumidify = 1031

        <Description("Blink Heat Humidify")>
        BlinkHeatHumidify = 1032

        <Description("Blink Cool Humidify")>
        BlinkCoolHumidify = 1033

        <Description("Blink Emergency Heat Humidify")>
        BlinkEmergencyHeatHumidify = 1034

        <Description("Blink Dehumidify")>
        BlinkDehumidify = 1035

        <Description("Blink Heat Dehumidify")>
        BlinkHeatDehumidify = 1036

        <Description("Blink Cool Dehumidify")>
        BlinkCoolDehumidify = 1037

        <Description("Blink Emergency Heat Dehumidify")>
        BlinkEmergencyHeatDehumidify = 1038

        ''' <summary>
        ''' BlinkEmergencyOff is EmergencyOff 1012 plus 27, which gives 1039, the last blink value
        ''' of the manual band.
        ''' </summary>
        <Description("Blink Emergency Off")>
        BlinkEmergencyOff = 1039

        ''' <summary>
        ''' BlinkAutoOff is 1040, which is Auto 1013 plus 27, so it is the blink value for Auto.
        ''' </summary>
        <Description("Blink Auto Off")>
        BlinkAutoOff = 1040

        <Description("Blink Auto Heat")>
        BlinkAutoHeat = 1041

        <Description("Blink Auto Cool")>
        BlinkAutoCool = 1042

        <Description("Blink Auto Emergency Heat")>
        BlinkAutoEmergencyHeat = 1043

        <Description("Blink Auto Humidify")>
        BlinkAutoHumidify = 1044

        <Description("Blink Auto Heat Humidify")>
        BlinkAutoHeatHumidify = 1045

        <Description("Blink Auto Cool Humidify")>
        BlinkAutoCoolHumidify = 1046

        <Description("Blink Auto Emergency Heat Humidify")>
        BlinkAutoEmergencyHeatHumidify = 1047

        <Description("Blink Auto Dehumidify")>
        BlinkAutoDehumidify = 1048

        <Description("Blink Auto Heat Dehumidify")>
        BlinkAutoHeatDehumidify = 1049

        <Description("Blink Auto Cool Dehumidify")>
        BlinkAutoCoolDehumidify = 1050

        <Description("Blink Auto Emergency Heat Dehumidify")>
        BlinkAutoEmergencyHeatDehumidify = 1051

        ''' <summary>
        ''' BlinkAutoEmergencyOff is AutoEmergencyOff 1025 plus 27, which gives 1052, the largest
        ''' value in the enum.
        ''' </summary>
        <Description("Blink Auto Emergency Off")>
        BlinkAutoEmergencyOff = 1052
    End Enum
End Namespace
