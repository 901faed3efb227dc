Namespace Compilation.IP.SmartSense
  ''' <summary>
  ''' Values don't follow declaration order: input uses 260-265, value 267-268, module 269,
  ''' reliability 295; 266 has no member.
  ''' </summary>
  Public Enum SmartSenseMemoryElement
    ' SmartSenseModule - START
    SmartSenseEnable = 269
    ' SmartSenseModule - END

    ' SmartSenseReliability - START
    SmartSenseReliability = 295
    ' SmartSenseReliability - END


    ' SmartSenseInput - START
    SmartSenseInput = 260
    SmartSenseInputFlag = 261
    SmartSenseInputEventState = 262
    SmartSenseInputReliability = 263
    SmartSenseInputAlarmValue = 264
    SmartSenseInputAlarmInhibit = 265
    ' SmartSenseInput - END


    ' SmartSenseValue - START
    SmartSenseValue = 267
    SmartSenseValueUpdate = 268
    ' SmartSenseValue - END

  End Enum
End Namespace
