' Defines the BACnet object type codes, each fixed by an explicit integer, so the order of
' declaration carries no meaning; Accumulator, for example, is listed first but is code 23. Every
' member carries a DescriptionAttribute with a spaced display name. Most of the older types also
' carry MapToStandardObject, which names the class that models that type. The codes run without
' gaps from 0 to 59, plus Module at 128. CType of any other integer gives an undefined member
' rather than an error, and Enum.IsDefined returns False for it.
Imports System.ComponentModel
''' <summary>
''' An enumerated value that defines BACnet object types.
''' </summary>
Public Enum ObjectType

    ''' <summary>
    ''' Numbered 23, so it sits between LifeSafetyZone (22) and PulseConverter (24) by value even
    ''' though it is declared first.
    ''' </summary>
    <MapToStandardObject(GetType(Accumulator))>
    <Description("Accumulator")> Accumulator = 23

    <Description("Analog Input")>
    <MapToStandardObject(GetType(AnalogInput))> AnalogInput = 0

    <Description("Analog Output")>
    <MapToStandardObject(GetType(AnalogOutput))> AnalogOutput = 1

    <Description("Analog Value")>
    <MapToStandardObject(GetType(AnalogValue))> AnalogValue = 2

    <Description("Averaging")>
    <MapToStandardObject(GetType(Averaging))> Averaging = 18

    <Description("Binary Input")>
    <MapToStandardObject(GetType(BinaryInput))> BinaryInput = 3

    <MapToStandardObject(GetType(BinaryOutput))>
    <Description("Binary Output")> BinaryOutput = 4

    <Description("Binary Value")>
    <MapToStandardObject(GetType(BinaryValue))> BinaryValue = 5

    <Description("Calendar")>
    <MapToStandardObject(GetType(Calendar))> Calendar = 6

    <Description("Command")>
    <MapToStandardObject(GetType(Command))> Command = 7

    ''' <summary>
    ''' The member is Device but the mapped class is DeviceObject, and File maps to DeviceFile, so
    ''' class names cannot be derived from member names.
    ''' </summary>
    <Description("Device")>
    <MapToStandardObject(GetType(DeviceObject))> Device = 8

    ''' <summary>
    ''' EventEnrollment, Group, LifeSafetyPoint, LifeSafetyZone and PulseConverter carry only a
    ''' Description, so a lookup of MapToStandardObject on these members finds no attribute.
    ''' </summary>
    <Description("Event Enrollment")>
    EventEnrollment = 9

    <Description("File")>
    <MapToStandardObject(GetType(DeviceFile))> File = 10

    <Description("Group")>
    Group = 11

    <Description("Life Safety Point")>
    LifeSafetyPoint = 21

    <Description("Life Safety Zone")>
    LifeSafetyZone = 22

    ''' <summary>
    ''' The brackets let the keyword Loop serve as both the member name and the class name; [Module]
    ''' below uses the same escape.
    ''' </summary>
    <Description("Loop")>
    <MapToStandardObject(GetType([Loop]))> [Loop] = 12

    ''' <summary>
    ''' The Description text is not just the member name with spaces added: "Multistate Input"
    ''' lowercases the s, and "BitString Value" capitalizes a letter that the member BitstringValue
    ''' does not.
    ''' </summary>
    <MapToStandardObject(GetType(MultiStateInput))>
    <Description("Multistate Input")> MultiStateInput = 13

    <Description("Multistate Output")>
    <MapToStandardObject(GetType(MultiStateOutput))> MultiStateOutput = 14

    <MapToStandardObject(GetType(MultiStateValue))>
    <Description("Multistate Value")> MultiStateValue = 19

    <Description("Notification Class")>
    <MapToStandardObject(GetType(NotificationClass))> NotificationClass = 15

    <MapToStandardObject(GetType(Program))>
    <Description("Program")> Program = 16

    <Description("Pulse Converter")>
    PulseConverter = 24

    <MapToStandardObject(GetType(Schedule))>
    <Description("Schedule")> Schedule = 17

    <MapToStandardObject(GetType(TrendLog))>
    <Description("Trend Log")> TrendLog = 20

    ''' <summary>
    ''' Proprietary type (first code of the proprietary range) that an external point's device
    ''' identifier takes when it is not the current device.
    ''' </summary>
    ''' <summary> The later standard object types, numbered as in the BACnet standard (the IP2 REST paths name them). </summary>
    <Description("Event Log")> EventLog = 25
    ''' <summary>
    ''' From EventLog (25) through Lift (59), each type carries a Description but no
    ''' MapToStandardObject, so none of them is tied to a model class here.
    ''' </summary>
    <Description("Global Group")> GlobalGroup = 26
    <Description("Trend Log Multiple")> TrendLogMultiple = 27
    <Description("Load Control")> LoadControl = 28
    <Description("Structured View")> StructuredView = 29
    <Description("Access Door")> AccessDoor = 30
    <Description("Timer")> Timer = 31
    <Description("Access Credential")> AccessCredential = 32
    <Description("Access Point")> AccessPoint = 33
    <Description("Access Rights")> AccessRights = 34
    <Description("Access User")> AccessUser = 35
    <Description("Access Zone")> AccessZone = 36
    <Description("Credential Data Input")> CredentialDataInput = 37
    <Description("Network Security")> NetworkSecurity = 38
    <Description("BitString Value")> BitstringValue = 39
    <Description("CharacterString Value")> CharacterstringValue = 40
    <Description("Date Pattern Value")> DatePatternValue = 41
    <Description("Date Value")> DateValue = 42
    <Description("DateTime Pattern Value")> DatetimePatternValue = 43
    <Description("DateTime Value")> DatetimeValue = 44
    <Description("Integer Value")> IntegerValue = 45
    <Description("Large Analog Value")> LargeAnalogValue = 46
    <Description("OctetString Value")> OctetstringValue = 47
    <Description("Positive Integer Value")> PositiveIntegerValue = 48
    <Description("Time Pattern Value")> TimePatternValue = 49
    <Description("Time Value")> TimeValue = 50
    <Description("Notification Forwarder")> NotificationForwarder = 51
    <Description("Alert Enrollment")> AlertEnrollment = 52
    <Description("Channel")> Channel = 53
    <Description("Lighting Output")> LightingOutput = 54
    <Description("Binary Lighting Output")> BinaryLightingOutput = 55
    <Description("Network Port")> NetworkPort = 56
    <Description("Elevator Group")> ElevatorGroup = 57
    <Description("Escalator")> Escalator = 58
    <Description("Lift")> Lift = 59

    ''' <summary>
    ''' 128 stands apart from the contiguous 0 to 59 block, and the values 60 to 127 have no member
    ''' here.
    ''' </summary>
    <Description("Module")>
    [Module] = 128

End Enum
