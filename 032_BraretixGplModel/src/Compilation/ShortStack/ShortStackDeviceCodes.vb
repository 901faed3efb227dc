Namespace Compilation.ShortStack

    ''' <summary>
    '''   Device addresses of the Modbus sunblind and SmartButton modules, given to PUSHA / POPA.
    ''' </summary>
    Public Enum ShortStackAddressBase
        MODBUS_ADDRESS_BASE_SUNBLIND_TARGET_TRANLSATION = 1
        MODBUS_ADDRESS_BASE_SUNBLIND_TARGET_ROTATION = 2
        MODBUS_ADDRESS_BASE_SUNBLIND_POSITION_TRANLSATION = 3
        MODBUS_ADDRESS_BASE_SUNBLIND_POSITION_ROTATION = 4
        MODBUS_ADDRESS_BASE_SUNBLIND_TRANSLATION_PRIORITY = 5
        MODBUS_ADDRESS_BASE_SUNBLIND_TRANSLATION_RELIABILITY = 6
        MODBUS_ADDRESS_BASE_SUNBLIND_STATUS_FLAGS = 7
        MODBUS_ADDRESS_BASE_SUNBLIND_CURRENT_RUNTIME = 8
        MODBUS_ADDRESS_BASE_SUNBLIND_TRIGGER = 9
        MODBUS_ADDRESS_BASE_SMARTBUTTON_DEVICE = 10
        MODBUS_ADDRESS_BASE_SMARTBUTTON_VALUE = 11
        MODBUS_ADDRESS_BASE_SMARTBUTTON_RELIABILITY = 12
        MODBUS_ADDRESS_BASE_SMARTBUTTON_STATUS_FLAGS = 13
    End Enum

    ''' <summary>
    '''   Network variable fields read by PUSHA.
    ''' </summary>
    Public Enum ShortStackReadValueCode
        InternalVariable = 0
        nvFanInCount = 1
        nvTypeIndex = 2
        nvUpdateIndex = 3
    End Enum

    ''' <summary>
    '''   Network variable fields written by POPA.
    ''' </summary>
    Public Enum ShortStackWriteValueCode
        nvTrigger = 1
        nvoTypeIndex = 2
    End Enum

    ''' <summary>
    '''   Network variable fields read by PUSHMP (several values at once).
    ''' </summary>
    Public Enum ShortStackReadMultipleCode
        nvComFailure = 1
        nvSubnetNodeId = 2
    End Enum
End Namespace
