' Byte-ordering swaps for Modbus points as combinable flags: ByteSwap Or WordSwap gives 3, and
' NoSwap is 0.
Imports System.ComponentModel

Namespace Configuration.IP

    <Flags>
    Public Enum ModbusPointByteOrdering
        <Description("No Swap")> NoSwap = 0
        <Description("Byte Swap")> ByteSwap = 1
        <Description("Word Swap")> WordSwap = 2
        <Description("Double Word Swap")> DoubleWordSwap = 4
    End Enum

End Namespace
