' Enumerates the supported module model types and attaches each one's capabilities as attributes:
' whether it supports an internal module, which input types it accepts, whether the Elevation
' internal value is supported, and a True or False flag for the wake-up screen and for each of the
' eight remote A/B system values. Every model lists the same nine system-value attributes, so a
' new model must repeat the full set with its own flags. The values mix hex and decimal notation
' and are not contiguous: 0, 2, 3, 50 and 100.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Compilation

Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' Defines the support SmartSense module types.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum SmartSenseModelType
        ''' <summary>
        ''' Baseline model: space temperature is its only input, it declares no internal module,
        ''' Elevation is unsupported, the wake-up screen is supported and every remote A/B value is
        ''' flagged False.
        ''' </summary>
        <Description("UNITOUCH"),
        SupportsSmartSenseInternalModule(False),
        SupportedSmartSenseInputType(SmartSenseInputType.SpaceTemp),
        SupportsSmartSenseInternalValue(SmartSenseInternalValues.Elevation, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemWakeupScreen, True),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteSpaceTempA, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteHumidityA, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteStatusA, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteRSSIA, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteSpaceTempB, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteHumidityB, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteStatusB, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteRSSIB, False)>
        ECSmartSense = &H0
        ''' <summary>
        ''' Same flags as the baseline model, with Humidity added as a second input.
        ''' </summary>
        <Description("UNITOUCH-H"),
        SupportsSmartSenseInternalModule(False),
        SupportedSmartSenseInputType(SmartSenseInputType.SpaceTemp),
        SupportedSmartSenseInputType(SmartSenseInputType.Humidity),
        SupportsSmartSenseInternalValue(SmartSenseInternalValues.Elevation, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemWakeupScreen, True),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteSpaceTempA, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteHumidityA, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteStatusA, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteRSSIA, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteSpaceTempB, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteHumidityB, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteStatusB, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteRSSIB, False)>
        ECSmartSenseH = &H2
        ''' <summary>
        ''' Accepts three inputs (space temperature, CO2 and humidity) and is the single model whose
        ''' Elevation internal value flag is True; its system-value flags match the baseline.
        ''' </summary>
        <Description("UNITOUCH-CH"),
        SupportsSmartSenseInternalModule(False),
        SupportedSmartSenseInputType(SmartSenseInputType.SpaceTemp),
        SupportedSmartSenseInputType(SmartSenseInputType.CO2),
        SupportedSmartSenseInputType(SmartSenseInputType.Humidity),
        SupportsSmartSenseInternalValue(SmartSenseInternalValues.Elevation, True),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemWakeupScreen, True),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteSpaceTempA, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteHumidityA, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteStatusA, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteRSSIA, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteSpaceTempB, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteHumidityB, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteStatusB, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteRSSIB, False)>
        ECSmartSenseHC = &H3
        ''' <summary>
        ''' The single model that declares an internal module; its inputs and system-value flags
        ''' otherwise match the humidity model above, and its value 50 is written in decimal, unlike
        ''' the hex values before it.
        ''' </summary>
        <Description("ECY-STAT"),
        SupportsSmartSenseInternalModule(True),
        SupportedSmartSenseInputType(SmartSenseInputType.SpaceTemp),
        SupportedSmartSenseInputType(SmartSenseInputType.Humidity),
        SupportsSmartSenseInternalValue(SmartSenseInternalValues.Elevation, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemWakeupScreen, True),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteSpaceTempA, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteHumidityA, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteStatusA, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteRSSIA, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteSpaceTempB, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteHumidityB, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteStatusB, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteRSSIB, False)>
        ECIPThermostat = 50
        ''' <summary>
        ''' Inverts the baseline system flags: the wake-up screen is False and all eight remote A/B
        ''' values are True, which no other model sets. Its inputs are space temperature, lux level
        ''' and motion; &amp;H64 equals 100, which keeps it clear of the decimal 50 above.
        ''' </summary>
        <Description("EC-Multi-Sensor-BLE"),
        SupportsSmartSenseInternalModule(False),
        SupportedSmartSenseInputType(SmartSenseInputType.SpaceTemp),
        SupportedSmartSenseInputType(SmartSenseInputType.LuxLevel),
        SupportedSmartSenseInputType(SmartSenseInputType.Motion),
        SupportsSmartSenseInternalValue(SmartSenseInternalValues.Elevation, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemWakeupScreen, False),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteSpaceTempA, True),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteHumidityA, True),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteStatusA, True),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteRSSIA, True),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteSpaceTempB, True),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteHumidityB, True),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteStatusB, True),
        SupportsSmartSenseSystemValue(SmartSenseSystemValues.SystemRemoteRSSIB, True)>
        ECMultiSensorBLE = &H64
    End Enum

End Namespace
