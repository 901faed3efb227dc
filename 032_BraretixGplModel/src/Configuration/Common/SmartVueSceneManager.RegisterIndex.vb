Namespace Configuration.Common
Partial Public Class SmartVueSceneManager

#Region "Register Positions"

    ''' <summary>
    ''' Positions of the ten default registers, in the order CreateDefaultRegisters adds them.
    ''' </summary>
    Protected Enum DefaultRegisterIndex
        RoomSpaceTemperature = 0
        RoomHumidity = 1
        RoomCO2 = 2
        CommBmBaud = 7
        MacAddress = 8
        DefaultDatetime = 9
        ' The IP scene manager's names: the two hidden registers and the date register.
        NextScene = 4
        PreviousScene = 5
        BACnetDateAndDayOfWeek = DefaultDatetime
    End Enum

    ''' <summary>
    ''' Positions of the five constant registers, in the order CreateConstantRegisters adds them.
    ''' </summary>
    Protected Enum ConstantRegisterIndex
        MacHighLimit = 0
        WirelessModuleNumber = 1
        WirelessModuleId = 2
        WirelessModuleValidityBit = 4
        BACnetDateAndDayOfWeek = 3
    End Enum

#End Region

End Class
End Namespace
