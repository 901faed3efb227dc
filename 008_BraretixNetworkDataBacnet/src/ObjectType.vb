Imports System.ComponentModel
''' <summary>
''' An enumerated value that defines BACnet object types.
''' </summary>
Public Enum ObjectType

    ''' <summary>
    ''' Values are explicit and listed alphabetically, so source order is irrelevant; 0 through 24
    ''' each appear once, so a new member needs an unused number.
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
    ''' Device and File map to DeviceObject and DeviceFile, whose names differ from the member
    ''' names.
    ''' </summary>
    <Description("Device")>
    <MapToStandardObject(GetType(DeviceObject))> Device = 8

    ''' <summary>
    ''' EventEnrollment, Group, LifeSafetyPoint, LifeSafetyZone and PulseConverter have no
    ''' MapToStandardObject, so looking up a class through that attribute finds none for them.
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
    ''' Loop is a Visual Basic keyword, so both the type and the member need brackets.
    ''' </summary>
    <Description("Loop")>
    <MapToStandardObject(GetType([Loop]))> [Loop] = 12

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
    <Description("Module")>
    [Module] = 128

End Enum
