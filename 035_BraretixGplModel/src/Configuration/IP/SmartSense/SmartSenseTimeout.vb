' Lists the allowed SmartSense active timeout choices, each tied by its Description attribute to
' the label text for that choice. The member value is the timeout itself, so an integer cast gives
' the number of seconds. Only these exact values are members: a number such as 4 or 90 can still
' be cast to the type, but it matches no member and has no label.
Imports System.ComponentModel

Namespace Configuration.IP.SmartSense


    ''' <summary>
    ''' Defines the SmartSense active timeout.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum SmartSenseTimeout

        ''' <summary>
        ''' Each value is the timeout in seconds, and 0 means no timeout. For example, TwoMinutes =
        ''' 120 = 2 × 60.
        ''' </summary>
        <Description("No Timeout")>
        NoTimeout = &H0

        ''' <summary>
        ''' The seconds choices start at 1, 2 and 3, skip 4, and then run in steps of 5 up to 55.
        ''' </summary>
        <Description("1 second")>
        OneSecond = 1

        <Description("2 seconds")>
        TwoSeconds = 2

        <Description("3 seconds")>
        ThreeSeconds = 3

        <Description("5 seconds")>
        FiveSeconds = 5

        <Description("10 seconds")>
        TenSeconds = 10

        <Description("15 seconds")>
        FifteenSeconds = 15

        <Description("20 seconds")>
        TwentySeconds = 20

        <Description("25 seconds")>
        TwentyFiveSeconds = 25

        <Description("30 seconds")>
        ThirtySeconds = 30

        <Description("35 seconds")>
        ThirtyFiveSeconds = 35

        <Description("40 seconds")>
        FortySeconds = 40

        <Description("45 seconds")>
        FortyFiveSeconds = 45

        <Description("50 seconds")>
        FiftySeconds = 50

        ''' <summary>
        ''' 55 is the last seconds choice, and the next member is 60, so no two members share a
        ''' value.
        ''' </summary>
        <Description("55 seconds")>
        FiftyFiveSeconds = 55

        ''' <summary>
        ''' From here on, values are minutes × 60. For example, TenMinutes = 10 × 60 = 600.
        ''' </summary>
        <Description("1 minute")>
        OneMinute = 60

        ''' <summary>
        ''' The minute choices repeat the seconds pattern of 1, 2, 3, 5 and then every 5, so
        ''' ThreeMinutes = 3 × 60 = 180.
        ''' </summary>
        <Description("2 minutes")>
        TwoMinutes = 120

        <Description("3 minutes")>
        ThreeMinutes = 180

        <Description("5 minutes")>
        FiveMinutes = 300

        <Description("10 minutes")>
        TenMinutes = 600

        <Description("15 minutes")>
        FifteenMinutes = 900

        <Description("20 minutes")>
        TwentyMinutes = 1200

        <Description("25 minutes")>
        TwentyFiveMinutes = 1500

        <Description("30 minutes")>
        ThirtyMinutes = 1800

        <Description("35 minutes")>
        ThirtyFiveMinutes = 2100

        <Description("40 minutes")>
        FortyMinutes = 2400

        <Description("45 minutes")>
        FortyFiveMinutes = 2700

        <Description("50 minutes")>
        FiftyMinutes = 3000

        ''' <summary>
        ''' FiftyFiveMinutes = 55 × 60 = 3300.
        ''' </summary>
        <Description("55 minutes")>
        FiftyFiveMinutes = 3300

        ''' <summary>
        ''' This is the largest timeout: 60 × 60 = 3600 seconds.
        ''' </summary>
        <Description("60 minutes")>
        SixtyMinutes = 3600

    End Enum


End Namespace
