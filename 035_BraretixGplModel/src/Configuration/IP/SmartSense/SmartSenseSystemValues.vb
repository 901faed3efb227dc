' System values numbered 85 to 99 without gaps, grouped into communication, HMI and global control
' regions; the remote and wake-up values are the ones each model type flags in its attributes.
Imports System.ComponentModel

Namespace Configuration.IP.SmartSense


    ''' <summary>
    ''' Defines additional SmartSense system values.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum SmartSenseSystemValues

#Region "Communication"

        ''' <summary>
        ''' RSSI for both remotes comes first (85, 86); the other A and B readings follow in blocks
        ''' of three, so each A value and its B counterpart differ by 3, e.g. SpaceTemp A 87 and B
        ''' 90.
        ''' </summary>
        <Description("Remote RSSI A")>
        SystemRemoteRSSIA = 85

        <Description("Remote RSSI B")>
        SystemRemoteRSSIB = 86

        <Description("Remote SpaceTemp A")>
        SystemRemoteSpaceTempA = 87

        <Description("Remote Humidity A")>
        SystemRemoteHumidityA = 88

        <Description("Remote Status A")>
        SystemRemoteStatusA = 89

        <Description("Remote SpaceTemp B")>
        SystemRemoteSpaceTempB = 90

        <Description("Remote Humidity B")>
        SystemRemoteHumidityB = 91

        <Description("Remote Status B")>
        SystemRemoteStatusB = 92

#End Region

#Region "HMI"

        <Description("Wake-up screen")>
        SystemWakeupScreen = 93

#End Region

#Region "Global control"
        ''' <summary>
        ''' Each global control is followed by its feedback value at the next number, e.g.
        ''' GlobalLight 94 and GlobalLightFeedback 95.
        ''' </summary>
        <Description("Global light")>
        GlobalLight = 94

        <Description("Global light feedback")>
        GlobalLightFeedback = 95

        <Description("Global sunblind translation")>
        GlobalSunblindTranslation = 96

        <Description("Global sunblind translation feedback")>
        GlobalSunblindTranslationFeedback = 97

        <Description("Global sunblind rotation")>
        GlobalSunblindRotation = 98

        <Description("Global sunblind rotation feedback")>
        GlobalSunblindRotationFeedback = 99
#End Region

    End Enum


End Namespace
