' Modbus serial baud rates, where each underlying value is the rate itself, so CInt(Speed9600)
' gives 9600 and a stored integer maps straight back to a member when it matches one.
Imports System.ComponentModel

Namespace Configuration.IP
    Public Enum ModbusNetworkSerialSpeed As Integer

        <Description("1200")> Speed1200 = 1200
        <Description("2400")> Speed2400 = 2400
        <Description("4800")> Speed4800 = 4800
        <Description("9600")> Speed9600 = 9600
        <Description("19200")> Speed19200 = 19200
        <Description("38400")> Speed38400 = 38400
        <Description("57600")> Speed57600 = 57600
        <Description("115200")> Speed115200 = 115200

    End Enum


End Namespace
