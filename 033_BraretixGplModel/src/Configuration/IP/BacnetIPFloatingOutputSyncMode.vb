Imports System.ComponentModel

Namespace Configuration.IP
    ''' <summary>
    ''' Specifies which output rely should be turn on when the device has no power
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum BacnetIPFloatingOutputSyncMode
        ''' <summary>
        ''' Close is 0, so an unset value of this type reads as Close.
        ''' </summary>
        <Description("Close")> Close = 0
        <Description("Open")> Open = 1
    End Enum
End Namespace
