Namespace Lon

    ''' <summary>
    ''' Specifies the way a device tree displays each connected device.
    ''' </summary>
    Public Enum DeviceStateDetectionMode As Integer

        ''' <summary>
        ''' No detection of the state devices is done when they are connected.
        ''' </summary>
        DoNotDetect = 0

        ''' <summary>
        ''' Only the commissioned state of devices is detected and retrieved when 
        ''' they are connected.
        ''' </summary>
        DetectCommissionned = 1

        ''' <summary>
        ''' The commissioned state with the detailed state of values and properties
        ''' are detected and retrieved when devices are connected.
        ''' </summary>
        DetectCommissionnedAndState = 2

    End Enum

End Namespace
