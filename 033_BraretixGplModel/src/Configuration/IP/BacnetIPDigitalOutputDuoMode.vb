' Lists digital output duo voltage choices, each carrying a Description text readable in place of
' its member name.
Imports System.ComponentModel

Namespace Configuration.IP
    ''' <summary>
    ''' Digital Output Duo mode
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum BacnetIPDigitalOutputDuoMode
        <Description("Not selectable")> NotSelectable = 0
        <Description("Both 12V and 24V")> Select12VOr24V = 1
        <Description("24V Only")> Select24V = 2
    End Enum
End Namespace
