Namespace Shapes

    ''' <summary>
    ''' Help topic keys of the IP blocks, as given to ContextualHelpAttribute.
    ''' </summary>
    ''' <remarks>No file settles these numbers: each takes its own key above the ones the other blocks use.</remarks>
    Public Enum ContextualHelpId
        BacnetIpNetworkValue = 3001
        BacnetIpPid = 3002
        BacnetIPFlowCalculation = 3003
        BacnetIPVavDiffPressure = 3004
        FbToIp = 3005
        GenericBacnetIPAnalogValue = 3006
        GenericBacnetIPBinaryValue = 3007
        GenericBacnetIPFloatingOutput = 3008
        GenericModbusExtension = 3009
        IPSmartSensorCondition = 3010
        IPSmartSensorConditionSelector = 3011
        Sht10IOListing_NotificationClass = 3012
        IP2_InputBlockSensorsIp20 = 3013
        Optional_None = 3014
    End Enum

End Namespace
