' Numbers the kinds of resource a project can hold, from HardwareInput 1 to DeviceOptions 26, with
' NotDefined at -1. Each kind carries a Description display text and a Browsable flag. Kinds 1 to
' 12, 19, 20 and 22 are marked Browsable(True), and the rest are marked Browsable(False).
Imports System.ComponentModel

Namespace Configuration
Public Enum ResourceType

    ''' <summary>
    ''' No member is 0, so an unset ResourceType variable, which holds 0, matches no name and prints
    ''' as 0.
    ''' </summary>
    NotDefined           = -1

    <Description("Hardware Input")>
    <System.ComponentModel.Browsable(True)>
    HardwareInput       = 1

    <Description("Hardware Output")>
    <System.ComponentModel.Browsable(True)>
    HardwareOutput      = 2

    <Description("Timer")>
    <System.ComponentModel.Browsable(True)>
    Timer               = 3

    <Description("Pid")>
    <System.ComponentModel.Browsable(True)>
    Pid                 = 4

    <Description("Schedule")>
    <System.ComponentModel.Browsable(True)>
    Schedule            = 5

    <Description("Internal Timer")>
    <System.ComponentModel.Browsable(True)>
    InternalTimer       = 6

    <Description("Persistent Value")>
    <System.ComponentModel.Browsable(True)>
    PersistentValue     = 7

    <Description("Wireless Input")>
    <System.ComponentModel.Browsable(True)>
    WirelessInput       = 8

    ''' <summary>
    ''' The descriptions put the category first, so NumericVariable shows as Variable Numeric and
    ''' GlobalNumericConstant shows as Constant Numeric.
    ''' </summary>
    <Description("Variable Numeric")>
    <System.ComponentModel.Browsable(True)>
    NumericVariable     = 9

    <Description("Variable Enum")>
    <System.ComponentModel.Browsable(True)>
    EnumVariable     = 10

    <Description("Constant Numeric")>
    <System.ComponentModel.Browsable(True)>
    GlobalNumericConstant                = 11

    <Description("Constant Enum")>
    <System.ComponentModel.Browsable(True)>
    GlobalEnumConstant                   = 12

    <Description("Wireless Module")>
    <System.ComponentModel.Browsable(False)>
    WirelessModule      = 13

    <Description("Pressure Sensor")>
    <System.ComponentModel.Browsable(False)>
    PressureSensor      = 14

    <Description("Damper Motor")>
    <System.ComponentModel.Browsable(False)>
    DamperMotor         = 15

    <Description("Smart Sensor")>
    <System.ComponentModel.Browsable(False)>
    SmartSensor         = 16

    <Description("Com Input")>
    <System.ComponentModel.Browsable(False)>
    ComInput            = 17

    <Description("Smart Sensor Module")>
    <System.ComponentModel.Browsable(False)>
    SmartSensorModule   = 18

    <Description("Network Variable Input")>
    <System.ComponentModel.Browsable(True)>
    NetworkVariableInput      = 19

    <Description("Network Variable Output")>
    <System.ComponentModel.Browsable(True)>
    NetworkVariableOutput     = 20

    ''' <summary>
    ''' HardwareOutputPwm (21) is Browsable(False), while FloatingOutput (22) is Browsable(True).
    ''' </summary>
    <Description("Hardware Output PWM")>
    <System.ComponentModel.Browsable(False)>
    HardwareOutputPwm   = 21

    <Description("Floating Output")>
    <System.ComponentModel.Browsable(True)>
    FloatingOutput      = 22

    <Description("Smart Sensor Output")>
    <System.ComponentModel.Browsable(False)>
    SmartSensorOutput   = 23

    ''' <summary>
    ''' The display text reads Scan Time, not the member name CodeScanTime.
    ''' </summary>
    <Description("Scan Time")>
    <System.ComponentModel.Browsable(False)>
    CodeScanTime = 24

    <Description("Flow Sensor")>
    <System.ComponentModel.Browsable(False)>
    FlowSensor = 25

    ''' <summary>
    ''' This is the highest member; one added after it without an explicit value would take 27.
    ''' </summary>
    <Description("Device Options")>
    <System.ComponentModel.Browsable(False)>
    DeviceOptions = 26

End Enum
End Namespace
