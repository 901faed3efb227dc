' Defines the M-Bus enumerations used by the configuration and discovery code, with a Description
' attribute on each member as its display text. MBusPointInfo turns a MBusPointFunctionField value
' into its Description through EnumTools. Serial speeds appear twice: once as one bit per speed
' and once with the baud rate as the value. MBusDeviceInfoXmlReader checks a parsed
' CommunicationSpeed against MBusSerialSpeed with Enum.IsDefined, so those values must stay equal
' to the real baud rates.
Imports System.ComponentModel


Namespace Model.Configuration.IP.MBus

    ''' <summary>
    ''' Each speed takes its own bit, so a set of speeds fits in one value; Speed300 Or Speed9600 is
    ''' 1 + 32 = 33.
    ''' </summary>
    <Flags()>
    Public Enum MBusSerialSpeedFlags
        <Description("300")>
        Speed300 = 1 << 0

        <Description("600")>
        Speed600 = 1 << 1

        <Description("1200")>
        Speed1200 = 1 << 2

        <Description("2400")>
        Speed2400 = 1 << 3

        <Description("4800")>
        Speed4800 = 1 << 4

        <Description("9600")>
        Speed9600 = 1 << 5

        <Description("19200")>
        Speed19200 = 1 << 6

        <Description("38400")>
        Speed38400 = 1 << 7
    End Enum

    ''' <summary>
    ''' The numeric value is the baud rate itself. A CommunicationSpeed of 9600 is defined here and
    ''' passes the reader's check, but 9601 parses and is then rejected.
    ''' </summary>
    Public Enum MBusSerialSpeed
        <Description("300")>
        Speed300 = 300

        <Description("600")>
        Speed600 = 600

        <Description("1200")>
        Speed1200 = 1200

        <Description("2400")>
        Speed2400 = 2400

        <Description("4800")>
        Speed4800 = 4800

        <Description("9600")>
        Speed9600 = 9600

        <Description("19200")>
        Speed19200 = 19200

        <Description("38400")>
        Speed38400 = 38400
    End Enum

    ''' <summary>
    ''' Numbering skips 7 and stops at 13, so those values have no member; Enum.IsDefined rejects
    ''' them, but a plain cast still accepts them.
    ''' </summary>
    Public Enum MBusDeviceDiscoveryApplicationResetSubCode
        <Description("All")>
        All = 0

        <Description("User Data")>
        UserData = 1

        <Description("Simple Billing")>
        SimpleBilling = 2

        <Description("Enhanced Billing")>
        EnhancedBilling = 3

        <Description("Multi Tariff Billing")>
        MultiTariffBilling = 4

        <Description("Instantaneous Values")>
        InstantaneousValues = 5

        <Description("Load Management Values for Management")>
        LoadManagement = 6

        '7 Reserved

        <Description("Installation and Startup")>
        InstallationAndStartup = 8

        <Description("Testing")>
        Testing = 9

        <Description("Calibration")>
        Calibration = 10

        <Description("Manufacturing")>
        Manufacturing = 11

        <Description("Development")>
        Development = 12

        <Description("Selftest")>
        Selftest = 13

        'All other values reserved
    End Enum

    Public Enum MBusDeviceAddressingMode
        <Description("Primary")>
        PrimaryAddress = 0

        <Description("Full")>
        Full = 1
    End Enum

    ''' <summary>
    ''' The extension members take the marker byte as their value, 0xFB = 251 and 0xFD = 253.
    ''' Standard is 0, the same VIF value that MBusPointInfo treats as the standard VIF.
    ''' </summary>
    Public Enum MBusPointVif
        <Description("Standard")>
        Standard = 0

        <Description("Extension 0xFB")>
        Extension_FB = &HFB

        <Description("Extension 0xFD")>
        Extension_FD = &HFD
    End Enum

    ''' <summary>
    ''' MBusPointInfo.FunctionField uses this type, and FunctionFieldAsString shows the Description;
    ''' Maximum is shown as "Maximum value".
    ''' </summary>
    Public Enum MBusPointFunctionField
        <Description("Current value")>
        InstantValue = 0

        <Description("Maximum value")>
        Maximum = 1

        <Description("Minimum value")>
        Minimum = 2

        <Description("Error value")>
        [Error] = 3
    End Enum

    Public Enum MBusDiscoverState
        <Description("Idle")>
        Idle = 0

        ''' <summary>
        ''' InProgress has no explicit value, so it takes 1, the value after Idle.
        ''' </summary>
        <Description("Discover in progress")>
        InProgress
    End Enum

    ''' <summary>
    ''' Numbering jumps from 15 to 22, so codes 16 to 21 and any code above 25 have no member and no
    ''' Description.
    ''' </summary>
    Public Enum MBusMedium

        <Description("Other")>
        Other = 0

        <Description("Oil")>
        Oil = 1

        <Description("Electricity")>
        Electricity = 2

        <Description("Gas")>
        Gas = 3

        <Description("Heat (volume measured at return temperature: outlet)")>
        HeatOutlet = 4

        <Description("Steam")>
        Steam = 5

        <Description("Hot Water")>
        HotWater = 6

        <Description("Water")>
        Water = 7

        <Description("Heat Cost Allocator")>
        HeatCostAllocator = 8

        <Description("Compressed Air")>
        CompressedAir = 9

        <Description("Cooling Load Meter (volume measured at return temperature: outlet)")>
        CoolingLoadMeterOutlet = 10

        <Description("Cooling Load Meter (volume measured at return temperature: inlet)")>
        CoolingLoadMeterInlet = 11

        <Description("Heat (volume measured at return temperature: inlet)")>
        HeatInlet = 12

        <Description("Heat / Cooling Load Meter")>
        HeatCoolingLoadMeter = 13

        <Description("Bus / System")>
        BusSystem = 14

        <Description("Unknown Medium")>
        UnknownMedium = 15

        <Description("Cold Water")>
        ColdWater = 22

        <Description("Dual Water")>
        DualWater = 23

        <Description("Pressure")>
        Pressure = 24

        <Description("A/D Converter")>
        A2DConverter = 25

        'Reserved
    End Enum

    Public Enum MBusDiscoveryMode
        <Description("Primary")>
        Primary = 0

        <Description("Secondary")>
        Secondary = 1
    End Enum
End Namespace
