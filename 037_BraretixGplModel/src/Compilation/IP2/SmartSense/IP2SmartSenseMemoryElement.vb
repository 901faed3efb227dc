Namespace Compilation.IP2.SmartSense

    ''' <summary>
    ''' Contains a list of memory elements used by SmartSense modules.
    ''' </summary>
    Public Enum IP2SmartSenseMemoryElement
        ''' <summary>
        ''' The SmartSense enable status.
        ''' </summary>
        SmartSenseEnable = 269
        ''' <summary>
        ''' The SmartSense reliability.
        ''' </summary>
        SmartSenseReliability = 295
        ''' <summary>
        ''' The SmartSense input value.
        ''' </summary>
        SmartSenseInput = 260
        ''' <summary>
        ''' The SmartSense input change flag.
        ''' </summary>
        SmartSenseInputFlag = 261
        ''' <summary>
        ''' The SmartSense input reliability.
        ''' </summary>
        SmartSenseInputReliability = 263
        ''' <summary>
        ''' The SmartSense input alarm inhibit.
        ''' </summary>
        SmartSenseInputAlarmInhibit = 265
        ''' <summary>
        ''' The SmartSense input alarm high limit.
        ''' </summary>
        SmartSenseInputAlarmValueHighLimit = 298
        ''' <summary>
        ''' The SmartSense input alarm low limit.
        ''' </summary>
        SmartSenseInputAlarmValueLowLimit = 299
        ''' <summary>
        ''' The SmartSense input alarm deadband.
        ''' </summary>
        SmartSenseInputAlarmValueDeadband = 300
        ''' <summary>
        ''' The SmartSense value.
        ''' </summary>
        SmartSenseValue = 267
        ''' <summary>
        ''' The SmartSense value update.
        ''' </summary>
        SmartSenseValueUpdate = 268
    End Enum
End Namespace
