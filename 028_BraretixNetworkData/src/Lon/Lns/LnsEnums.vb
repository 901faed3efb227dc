Namespace Lon.Lns
'LonMark Object Server Object Interface Help
#Region "Lns Plug-in"

#Region "Enums"

''' <summary>
''' LNS Object Server class IDs.
''' </summary>
''' <remarks></remarks>
Public Enum LnsClassId
    'object server
    ObjectServer = 0
    'network
    Network
    ''' <summary>
    ''' Members up to Aliases are numbered implicitly, so Networks is 2. Inserting or removing one
    ''' renumbers everything after it.
    ''' </summary>
    Networks
    'system
    System
    Systems
    Subsystem
    Subsystems
    'application device
    AppDevice
    AppDevices
    Router
    Routers
    RouterSide
    Channel
    Channels
    NetworkInterface
    NetworkInterfaces
    'physical
    Subnet
    Subnets
    'Connections object
    Connections
    'interface and template library
    [Interface]
    Interfaces
    TemplateLibrary
    'objects in device node in tree view
    NetworkVariable
    NetworkVariables
    MessageTag
    MessageTags
    ConfigProp
    ConfigProps
    LonMarkObject
    LonMarkObjects
    'template library objects
    ComponentApp
    ComponentApps
    HardwareTemplate
    HardwareTemplates
    BuildTemplate
    BuildTemplates
    DeviceTemplate
    DeviceTemplates
    ProgramTemplate
    ProgramTemplates
    'network service device
    NetworkServiceDevice
    NetworkServiceDevices
    'connection template
    ConnectDescTemplate
    ConnectDescTemplates
    'Error
    [Error]
    LonMarkAlarm
    'More from OpenLNS 3.0 dtd (version 3.9.11.4)
    'ObjectStatus class not yet in IDlcaAll.idl, used by InspectObjectStatus method of CLcaFileDevice-interface (deprecated, symbol is defined in LCADvmf.dll)
    ObjectStatus
    'NetworkVariableField class not yet in IDlcaAll.idl, for now symbol defined in LCADvmf dll
    NetworkVariableField
    'DetailInfo class symbol not in OpenLNS 3.0 IDlcaAll.idl
    DetailInfo
    'Extension class symbol not in OpenLNS 3.0 IDlcaAll.idl
    DataValue
    Extension
    Extensions
    'Symbol not in OpenLNS 3.0 IDlcaAll.idl
    RecoveryStatus
    CreditInfo
    Account
    Accounts
    BufferConfiguration
    FileTransfer
    [Alias]
    ''' <summary>
    ''' Implicit numbering ends at 59 here. PingIntervals is pinned to 69, leaving 60 to 68 unused,
    ''' and later members count on from 70.
    ''' </summary>
    Aliases
    'Class not implemented in IDlcaAll.idl but in LcaBase.dll 
    PingIntervals = 69
    'Interfaces for lsd test application 'LcaSys.dll 3.9
    Application    'up to version 3.8 , in version 3.9 : ITestInfo
    TestInfo
    'interface QueryEx dispatch interface not in OpenLNS 3.0 as of 3.3.12 in lca\interfaces\IDlcaIx.idl
    DataPoint
    'Formatimplementation 
    FormatSpec
    'monitor object not present in OpenLNS 3.0 as of version 3.3.12.4
    MonitorSet
    MonitorSets
    'used by CLcaNvMonitorSet and CLcaMsgMonitorSet
    MsgMonitorOptions
    MsgMonitorPoint
    MsgMonitorPoints
    NvMonitorOptions
    NvMonitorPoint
    NvMonitorPoints
    'DVMF classes not used much for LNS 3 (from version 3.3.12)
    SourceAddress
    'Ldrf ones
    LdrfLanguage
    LdrfLanguages
    'LSA
    ServiceStatus   'LcaApp,  UpgradeStatus = 86
    'upgrade object not present in OpenLNS 3.0 as of version 3.3.12.4
    'thus not listed in lnsIxMgr from version 3.3.12  (only in
    UpgradeStatus
    ''' <summary>
    ''' UpgradeStatus counts out to 86, as its note states. Any member inserted above shifts it and
    ''' every value after it.
    ''' </summary>
    UpgradeInfo
    UpgradeInfos
    'Validation Report Item
    DatabaseValidationReport
    DatabaseValidationErrorSummary
    DatabaseValidationErrorSummaries
    'Validation Error
    DatabaseValidationErrorInstance
    'Network Resources Class
    NetworkResources
    'Format Enhancements
    TypeSpec
    FormatLocale
    FormatLocales
    ' Guessed value (no file settles it): the next free class ID.
    FunctionProfileTemplate
End Enum

''' <summary>
''' LNS Result Codes.
''' </summary>
''' <remarks></remarks>
Public Enum LnsResultCode
    'Node not updated as existing Srts conflicts with current network
    LcaSrstsConflictWithCurrentNetwork = &H47D
    'NodeNot updated because Srts (node_name) already exists on another network
    LcaSrstsConflictWithAnotherNetwork = &H47E
    'Cannot finish updating node with LCA because of a communication error
    LcaSrstsUpdateCommError = &H13A6
    'Node not upated because of a node function failure
    LcaSrstsUpdateFuncError = &H13A7
    ''' <summary>
    ''' The codes &amp;H13A6 to &amp;H13AA are consecutive, 5030 to 5034 in decimal.
    ''' </summary>
    LcaSrstsNeuronStateChangeFail = &H13A8
    LcaSrstsNodeUpdateDisallowed = &H13A9
    LcaSrstsUpdateFileXferError = &H13AA
    'CLcaRouter::CreateApplicationImage method cannot create an application image from the specified xif file
    InvalidApplicationImageFile = &H4273
    'attempt by an asyncronous thread upon completion or termination, to access an object (or methods of interfaces created by the object) that is no longer valid.
    ObjectDeletedError = &H42C8
End Enum

''' <summary>
''' Devices Management Modes.
''' </summary>
''' <remarks></remarks>
Public Enum ManagementMode
    ''' <summary>
    ''' There are no explicit values, so OnNet is 0 and OffNet is 1. A zero-initialised field reads
    ''' as OnNet.
    ''' </summary>
    OnNet
    OffNet
End Enum

''' <summary>
''' Devices Communication Mode.
''' </summary>
''' <remarks></remarks>
Public Enum CommunicationMode
    ''' <summary>
    ''' Local is 0, so an unset field reads as Local.
    ''' </summary>
    Local
    RemoteLightWeight
    RemoteFull
End Enum

''' <summary>
''' Devices Addressing Mode.
''' </summary>
''' <remarks></remarks>
Public Enum AddressingMode
    ''' <summary>
    ''' NeuronId is 0, the value of an unset field.
    ''' </summary>
    NeuronId
    SubnetNode
End Enum

''' <summary>
''' Question processing.
''' </summary>
''' <remarks></remarks>
Public Enum QueryProcessingTypes
    ''' <summary>
    ''' Question code is YesNo.
    ''' </summary>
    ''' <remarks></remarks>
    YesNo = 0
    ''' <summary>
    ''' Question code is YesNoAll.
    ''' </summary>
    ''' <remarks></remarks>
    YesNoAll = 1
    ''' <summary>
    ''' Question code is NewData.
    ''' </summary>
    ''' <remarks></remarks>
    NewData = 2
End Enum

''' <summary>
''' Question result.
''' </summary>
''' <remarks></remarks>
Public Enum QuestionResults
    ''' <summary>
    ''' Null is -1 so that the answers keep their codes from 0. An unset field is 0, which reads as
    ''' No, not Null.
    ''' </summary>
    [Null] = -1
    No = 0
    Yes = 1
    YesToAll = 2
    NoToAll = 3
    Canceled = 4
    TimeOut = 5
End Enum



#End Region




#End Region
End Namespace
