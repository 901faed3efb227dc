Option Strict On
Option Explicit On

Imports Braretix.Shared.Data.Attributes


Namespace Lon.Xif
	''' <summary>
    ''' Defines the information contained in the .h file associated to the .xif file which has to be generated.
	''' </summary>
    Public Enum HFile

        ''' <summary>
        ''' Output buffer number
        ''' </summary>
        ''' <remarks>
        ''' #define LON_APP_OUTPUT_BUFSIZE #
        ''' Default: 66
        ''' Min Value: 1
        ''' Max Value: 255
        ''' </remarks>
        <LinkTypeRange(HFile.LonAppOutputBufferSize, "LON_APP_OUTPUT_BUFSIZE", GetType(Byte), 1, 255, 66)>
        LonAppOutputBufferSize

        ''' <summary>
        ''' Input buffer number
        ''' </summary>
        ''' <remarks>
        ''' #define LON_APP_INPUT_BUFSIZE #
        ''' Default: 66
        ''' Min Value: 1
        ''' Max Value: 255
        ''' </remarks>
        <LinkTypeRange(HFile.LonAppInputBufferSize, "LON_APP_INPUT_BUFSIZE", GetType(Byte), 1, 255, 66)>
        LonAppInputBufferSize

        ''' <summary>
        ''' ISI support
        ''' </summary>
        ''' <remarks>
        ''' isi not supported = #define LON_ISI_ENABLED 00
        ''' isi supported = #define LON_ISI_ENABLED 32
        ''' Default: 32
        ''' </remarks>
        <LinkTypeFormated(HFile.LonIsiEnable, "LON_ISI_ENABLED", GetType(Byte), "X2")>
        <DiscreteValue(HFile.LonIsiEnable, "LON_ISI_ENABLED", "32", New String() {"00", "32"})>
        LonIsiEnable

        ''' <summary>
        ''' Service pin timer
        ''' </summary>
        ''' <remarks>
        ''' #define LON_SERVICE_PIN_TIMER #
        ''' The hex file has to contain a Neuron Service Pin Timer after the ISI_ENABLED keyword in a range of [1...255]
        ''' Default: 10
        ''' Min Value: 1
        ''' Max Value: 255
        ''' </remarks>
        <LinkTypeRange(HFile.LonServicePinTimer, "LON_SERVICE_PIN_TIMER", GetType(Byte), 1, 255, 10)>
        LonServicePinTimer

        ''' <summary>
        ''' Application Signature
        ''' </summary>
        ''' <remarks>
        ''' #define LON_APP_SIGNATURE #
        ''' The hex file has to contain an ApplicationSignature after the APP_SIGNATURE tag in a range of [0...65535].
        ''' Default: 0
        ''' Min Value: 0
        ''' Max value: 65535
        ''' </remarks>
        <LinkTypeRange(HFile.LonAppSignature, "LON_APP_SIGNATURE", GetType(UInt16), 0, 65535, 0)>
        LonAppSignature

        ''' <summary>
        ''' Support of explicit addressing
        ''' </summary>
        ''' <remarks>
        ''' Not supported = #define LON_EXPLICIT_ADDRESSING 00
        ''' Supported = #define LON_EXPLICIT_ADDRESSING 32
        ''' If the device supports explicit addressing,  a #define LON_EXPLICIT_ADDRESSING is requiry
        ''' Default: 32 = supported
        ''' </remarks>
        <LinkTypeFormated(HFile.LonExplicitAddressing, "LON_EXPLICIT_ADDRESSING", GetType(Byte), "X2")>
        <DiscreteValue(HFile.LonExplicitAddressing, "LON_EXPLICIT_ADDRESSING", "32", New String() {"00", "32"})>
        LonExplicitAddressing

        ''' <summary>
        ''' LON_READONLY_FILE_IS_WRITEABLE
        ''' </summary>
        ''' <remarks>
        ''' set this to 1 if host applications can write to managment defined read-only configuration properties
        ''' This information is not in managment specification
        ''' </remarks>
        <BooleanValue(HFile.LonReadOnlyFileWriteable, "LON_READONLY_FILE_IS_WRITEABLE", False)>
        LonReadOnlyFileWriteable

        ''' <summary>
        ''' NM Query functions supported
        ''' </summary>
        ''' <remarks>
        ''' --no-nm-query or --no-query should be used only with devices that cannot support these functions. You can disable queries to reduce cost, but this also
        ''' disables the ability to interoperate with the host software. Use --no-nm-query if you also want to support binding, monitoring, and remote access
        ''' to other devices. Use -no-query only if you do not need any of this capability. The xifmake compiler might refuse whichever option you use because
        ''' of information in the xcfgfile and the command line options.
        ''' </remarks>
        <BooleanValue(HFile.LonNmQueryFunctions, "LON_NM_QUERY_FUNCTIONS", True)>
        LonNmQueryFunctions

        ''' <summary>
        ''' NM Update Functions Supported
        ''' </summary>
        ''' <remarks>
        ''' By default, xifmake takes information in the xcfg file and creates a number of standard LonTalk network management interface message tags.
        ''' Use --no-nm-update to compile an application without support for network management update functions (except Network Interface Software Version).
        ''' This compile-time option still allows you the runtime option of specifying a node protection key. Use --no-nm-update only with devices that cannot
        ''' support defaults, or if you need to save memory space in the protocol processor. 
        ''' Default : True
        ''' </remarks>
        <BooleanValue(HFile.LonNmUpdateFunctions, "LON_NM_UPDATE_FUNCTIONS", True)>
        LonNmUpdateFunctions

        ''' <summary>
        ''' Application Messages
        ''' </summary>
        ''' <remarks>
        ''' Without the --no-msgs option, xifmake sets the APPLICATION_MESSAGES xif file information to TRUE. This variable controls whether the application uses
        ''' the ApplicationMessage call, and whether the App_Message section is present in the .spi file. If your application does not need these, you can use
        ''' the --no-msgs option. This setting sets the application-messages xif file information to FALSE, which tells the firmware not to generate a call to
        ''' ApplicationMessage function. Use --no-msgs only with devices that cannot support these functions. Without the --no-msgs option, xifmake sets the
        ''' APPLICATION_MESSAGES xif file information to TRUE. This variable controls whether the application uses the ApplicationMessage call, and whether
        ''' the App_Message section is present in the .spi file. If your application does not need these, you can use the --no-msgs option. This setting sets the
        ''' application-messages xif file information to FALSE, which tells the firmware not to generate a call to ApplicationMessage function. 
        ''' Default : True
        ''' </remarks>
        <BooleanValue(HFile.LonAppMessages, "LON_APPLICATION_MESSAGES", True)>
        LonAppMessages

        ''' <summary>
        ''' LON Utility functions
        ''' </summary>
        ''' <remarks>
        ''' Default: True
        ''' </remarks>
        <BooleanValue(HFile.LonUtilityFunctions, "LON_UTILITY_FUNCTIONS", True)>
        LonUtilityFunctions

        ''' <summary>
        ''' The size of the data memory window used with the Braretix USB-DMF-Plus card to debug the application
        ''' </summary>
        ''' <remarks>
        ''' 0 if DMF is not used
        ''' See DMF manual for details
        ''' Default: 0
        ''' </remarks>
        <LinkTypeRange(HFile.LonDmfWindowSize, "LON_DMF_WINDOW_SIZE", GetType(UInt16), 0, 65535, 0)>
        LonDmfWindowSize

        ''' <summary>
        ''' Does the Braretix USB-DMF-Plus card is used to debug and monitor the application
        ''' </summary>
        ''' <remarks>
        ''' 0 if DMF is not used
        ''' See DMF manual for details
        ''' Default: False
        ''' </remarks>
        <BooleanValue(HFile.LonDmfEnabled, "LON_DMF_ENABLED", False)>
        LonDmfEnabled

        ''' <summary>
        ''' Application init message size
        ''' </summary>
        ''' <remarks>
        ''' Default: 28
        ''' </remarks>
        <LinkTypeRange(HFile.LonAppInitMsgSize, "LON_APP_INIT_MSG_SIZE", GetType(UInt16), 0, 65535, 28)>
        LonAppInitMsgSize

        ''' <summary>
        ''' Max number of network variables which can be manage by the software
        ''' </summary>
        ''' <remarks>
        ''' Default: 61
        ''' </remarks>
        <LinkTypeRange(HFile.LonMaxNvsInNvInitMsg, "LON_MAX_NVS_IN_NV_INIT", GetType(UInt16), 0, 65535, 61)>
        LonMaxNvsInNvInitMsg

        ''' <summary>
        ''' Network Variable Escape sequence
        ''' </summary>
        ''' <remarks>
        ''' Default: 63
        ''' </remarks>
        <LinkTypeRange(HFile.LonNvEscapeSequence, "LON_NV_ESCAPE_SEQUENCE", GetType(UInt16), 0, 65535, 63)>
        LonNvEscapeSequence

        ''' <summary>
        ''' Output network variable group mask in the hex file
        ''' </summary>
        ''' <remarks>
        ''' Default mask: 0x80 shift 7
        ''' #define LON_NVDESC_OUTPUT_MASK 80
        ''' Default: 128
        ''' Min Value: 0
        ''' Max value: 255
        ''' </remarks>
        <LinkTypeFormated(HFile.LonNvDescOutputMask, "LON_NVDESC_OUTPUT_MASK", GetType(Byte), "X2")>
        <LinkTypeRange(HFile.LonNvDescOutputMask, "LON_NVDESC_OUTPUT_MASK", GetType(Byte), 0, 255, 128)>
        LonNvDescOutputMask

        ''' <summary>
        ''' Output network variable group mask shift in the hex file
        ''' </summary>
        ''' <remarks>
        ''' Default shift: 7
        ''' #define LON_NVDESC_OUTPUT_SHIFT 7
        ''' Default: 7
        ''' Min Value: 0
        ''' Max value: 255
        ''' </remarks>
        <LinkTypeRange(HFile.LonNvDescOutputShift, "LON_NVDESC_OUTPUT_SHIFT", GetType(Byte), 0, 255, 7)>
        LonNvDescOutputShift

        ''' <summary>
        ''' Output network variable group field in the hex file
        ''' </summary>
        ''' <remarks>
        ''' Default field: Attributes
        ''' #define LON_NVDESC_OUTPUT_FIELD Attributes
        ''' Default: Attributes
        ''' </remarks>
        <ConstantStringValue(HFile.LonNvDescOutputField, "Attributes", "LON_NVDESC_OUTPUT_FIELD")>
        LonNvDescOutputField

        ''' <summary>
        ''' Persistent network variable group mask in the hex file
        ''' </summary>
        ''' <remarks>
        ''' Default mask: 0x40 = 64.
        ''' #define LON_NVDESC_PERSISTENT_MASK 40
        ''' Default: 64
        ''' Min Value: 0
        ''' Max value: 255
        ''' </remarks>
        <LinkTypeFormated(HFile.LonNvDescPersistentMask, "LON_NVDESC_PERSISTENT_MASK", GetType(Byte), "X2")>
        <LinkTypeRange(HFile.LonNvDescPersistentMask, "LON_NVDESC_PERSISTENT_MASK", GetType(Byte), 0, 255, 64)>
        LonNvDescPersistentMask

        ''' <summary>
        ''' Persistant network variable group mask shift in the hex file
        ''' </summary>
        ''' <remarks>
        ''' Default shift: 6
        ''' #define LON_NVDESC_PERSISTENT_SHIFT 6
        ''' Default: 06
        ''' Min Value: 0
        ''' Max value: 255
        ''' </remarks>
        <LinkTypeRange(HFile.LonNvDescPersistentShift, "LON_NVDESC_PERSISTENT_SHIFT", GetType(Byte), 0, 255, 6)>
        LonNvDescPersistentShift

        ''' <summary>
        ''' Persistent network variable group field in the hex file
        ''' </summary>
        ''' <remarks>
        ''' Default field: Attributes
        ''' #define LON_NVDESC_PERSISTENT_FIELD Attributes
        ''' Default: Attributes
        ''' </remarks>
        <ConstantStringValue(HFile.LonNvDescPersistentField, "Attributes", "LON_NVDESC_PERSISTENT_FIELD")>
        LonNvDescPersistentField

        ''' <summary>
        ''' Polled network variable group mask in the hex file
        ''' </summary>
        ''' <remarks>
        ''' Default mask: 20h=32.
        ''' #define LON_NVDESC_POLLED_MASK 20
        ''' Default: 32
        ''' Min Value: 0
        ''' Max value: 255
        ''' </remarks>
        <LinkTypeFormated(HFile.LonNvDescPolledMask, "LON_NVDESC_POLLED_MASK", GetType(Byte), "X2")>
        <LinkTypeRange(HFile.LonNvDescPolledMask, "LON_NVDESC_POLLED_MASK", GetType(Byte), 0, 255, 32)>
        LonNvDescPolledMask

        ''' <summary>
        ''' Polled network variable group mask shift in the hex file
        ''' </summary>
        ''' <remarks>
        ''' Default: 5
        ''' #define LON_NVDESC_POLLED_SHIFT 5
        ''' Default: 5
        ''' Min Value: 0
        ''' Max value: 255
        ''' </remarks>
        <LinkTypeRange(HFile.LonNvDescPolledShift, "LON_NVDESC_POLLED_SHIFT", GetType(Byte), 0, 255, 5)>
        LonNvDescPolledShift

        ''' <summary>
        ''' Polled network variable group field in the hex file
        ''' </summary>
        ''' <remarks>
        ''' Default: Attributes
        ''' #define LON_NVDESC_POLLED_FIELD Attributes
        ''' Default: Attributes
        ''' </remarks>
        <ConstantStringValue(HFile.LonNvDescPolledField, "Attributes", "LON_NVDESC_POLLED_FIELD")>
        LonNvDescPolledField

        ''' <summary>
        ''' Synchronized network variable group mask in the hex file
        ''' </summary>
        ''' <remarks>
        ''' Default mask: 10h=16.
        ''' #define LON_NVDESC_SYNC_MASK 10
        ''' Default: 16
        ''' Min Value: 0
        ''' Max value: 255
        ''' </remarks>
        <LinkTypeFormated(HFile.LonNvDescSyncMask, "LON_NVDESC_SYNC_MASK", GetType(Byte), "X2")>
        <LinkTypeRange(HFile.LonNvDescSyncMask, "LON_NVDESC_SYNC_MASK", GetType(Byte), 0, 255, 16)>
        LonNvDescSyncMask

        ''' <summary>
        ''' Synchronized network variable group mask shift in the hex file
        ''' </summary>
        ''' <remarks>
        ''' Default: 4
        ''' #define LON_NVDESC_SYNC_SHIFT 4
        ''' Default: 4
        ''' Min Value: 0
        ''' Max value: 255
        ''' </remarks>
        <LinkTypeRange(HFile.LonNvDescSyncShift, "LON_NVDESC_SYNC_SHIFT", GetType(Byte), 0, 255, 4)>
        LonNvDescSyncShift

        ''' <summary>
        ''' Synchronized network variable group field in the hex file
        ''' </summary>
        ''' <remarks>
        ''' Default field: Attributes
        ''' #define LON_NVDESC_SYNC_FIELD Attributes
        ''' Default: Attributes
        ''' </remarks>
        <ConstantStringValue(HFile.LonNvDescSyncField, "Attributes", "LON_NVDESC_SYNC_FIELD")>
        LonNvDescSyncField

        ''' <summary>
        ''' Changeable type network variable group mask in the hex file
        ''' </summary>
        ''' <remarks>
        ''' Default mask: 08h=8.
        ''' #define LON_NVDESC_CHANGEABLE_MASK 08
        ''' Default: 8
        ''' Min Value: 0
        ''' Max value: 255
        ''' </remarks>
        <LinkTypeFormated(HFile.LonNvDescChangeableMask, "LON_NVDESC_CHANGEABLE_MASK", GetType(Byte), "X2")>
        <LinkTypeRange(HFile.LonNvDescChangeableMask, "LON_NVDESC_CHANGEABLE_MASK", GetType(Byte), 0, 255, 8)>
        LonNvDescChangeableMask

        ''' <summary>
        ''' Changeable type network variable group mask shift in the hex file
        ''' </summary>
        ''' <remarks>
        ''' Default: 3
        ''' #define LON_NVDESC_CHANGEABLE_SHIFT 3
        ''' Default: 3
        ''' Min Value: 0
        ''' Max value: 255
        ''' </remarks>
        <LinkTypeRange(HFile.LonNvDescChangeableShift, "LON_NVDESC_CHANGEABLE_SHIFT", GetType(Byte), 0, 255, 3)>
        LonNvDescChangeableShift

        ''' <summary>
        ''' Changeable type network variable group field in the hex file
        ''' </summary>
        ''' <remarks>
        ''' Default mask: Attributes.
        ''' #define LON_NVDESC_CHANGEABLE_FIELD Attributes
        ''' Default: Attributes
        ''' </remarks>
        <ConstantStringValue(HFile.LonNvDescChangeableField, "Attributes", "LON_NVDESC_CHANGEABLE_FIELD")>
        LonNvDescChangeableField

    End Enum

End Namespace
