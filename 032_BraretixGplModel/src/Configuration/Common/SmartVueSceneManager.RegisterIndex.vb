Namespace Configuration.Common
Partial Public Class SmartVueSceneManager

#Region "Register Positions"

    ''' <summary>
    ''' Positions of the ten default registers, in the order CreateDefaultRegisters adds them.
    ''' </summary>
    Private Enum DefaultRegisterIndex
        RoomSpaceTemperature = 0
        RoomHumidity = 1
        RoomCO2 = 2
        CommBmBaud = 7
        MacAddress = 8
        DefaultDatetime = 9
    End Enum

    ''' <summary>
    ''' Positions of the five constant registers, in the order CreateConstantRegisters adds them.
    ''' </summary>
    Private Enum ConstantRegisterIndex
        MacHighLimit = 0
        WirelessModuleNumber = 1
        WirelessModuleId = 2
        WirelessModuleValidityBit = 4
    End Enum

#End Region

End Class
End Namespace
