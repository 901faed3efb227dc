Imports Braretix.Shared.CS

Namespace Configuration
''' <summary>
''' Describe the mode of a resource.
''' </summary>
''' <remarks>
''' These modes are used to configure the resource in the project and define how it can be used in the UI.
''' </remarks>
<Flags()>
Public Enum ResourceMode

    ''' <summary>
    ''' None has no bits set. HasFlag(None) is true for any value, so test for no mode with
    ''' equality, not HasFlag.
    ''' </summary>
    None                            = 0

    ''' <summary>
    ''' Modes the IP2 resources name. No file settles their values: each takes its own bit from
    ''' 2 ^ 17 up, above every mode the IP resources name.
    ''' </summary>
    Off                             = 2 ^ 17
    [ReadOnly]                      = 2 ^ 18
    AllowsMultipleInstances         = 2 ^ 19
    DisplayUsage                    = 2 ^ 20
    IsNotApplicationResource        = 2 ^ 21
    ShowIncomingRelations           = 2 ^ 22
    DesignInstallerDetail           = 2 ^ 23
    DesignInstallerSummary          = 2 ^ 24
    ' The IP2 resource tree creates its network policy inactive: the mode allows it.
    Equipment                       = 2 ^ 25 Or InactiveAllowed
    Runtime                         = 2 ^ 26
    SupportTool                     = 2 ^ 27
    Template                        = 2 ^ 28
    ' The IP2 binding manager creates its V0V2 resource inactive: the mode allows it.
    V0V2                            = 2 ^ 29 Or InactiveAllowed

    ''' <summary>
    ''' The resources of the type may be given new numbers. No file settles the value: it takes
    ''' the last free bit.
    ''' </summary>
    Renumberable                    = 2 ^ 30

    ''' <summary>
    ''' Allows multiple index for the same name of resource
    ''' </summary>
    ''' <remarks>
    ''' Example of resource using indexes for the same name: Image/hardware output
    ''' </remarks>
    MultipleIndexes                 = 2 ^ 0

    ''' <summary>
    ''' Allows only one index for each resource name.
    ''' </summary>
    ''' <remarks>
    ''' Expinded resource name can have the same name as any other resource name directly, but not their index.
    ''' If it is redefined, then the resource expander should be modified.  
    ''' Example of resource using indexes for the same name: Image/hardware output
    ''' Example of resource using 1 index for the same name: Expanded resources like variables
    ''' </remarks>
    SingleIndex                     = 2 ^ 1

    ''' <summary>
    ''' Allows 1 resource name access and multiple indexes for this resource name.
    ''' When shared resource name is accessible, it should allow multiple indexes under same name.
    ''' </summary>
    ''' <remarks>
    ''' Example of resource using multiple indexes for 1 resource name: FlowSensor/Pressure
    ''' Example of resource using 1 index for the same name: Expended resources like variables
    ''' </remarks>
    MultipleResources               = 2 ^ 2

    ''' <summary>
    ''' Allows 1 resource name access with 1 index for this resource name.
    ''' </summary>
    ''' <remarks>
    ''' Example of resource using multiple indexes for 1 resource name: FlowSensor/Pressure
    ''' </remarks>
    SingleResource                  = 2 ^ 3

    ''' <summary>
    ''' Allows sharing a shared resource name
    ''' </summary>
    ''' <remarks>
    ''' When shared resource name is accessible, it should allow multiple indexes under same name.
    ''' Example of resource using multiple indexes for 1 resource name: FlowSensor/Pressure
    ''' Example of resource using only 1 resource and 1 index for the same name: Schedule
    ''' </remarks>
    SharingAllowed                  = 2 ^ 4

    ''' <summary>
    ''' Allows a resource to be added to the project in an inactive state.
    ''' </summary>
    ''' <remarks>
    ''' A resource that has this mode enabled will be able to be switched to an Inactive state. If this mode is 
    ''' disabled, then the resource will be automatically set to the Configured state as soon as it is added to the
    ''' project.
    ''' </remarks>
    InactiveAllowed                 = 2 ^ 5

    ''' <summary>
    ''' Defines if the resource is dynamically created by a resource (ex: channel).
    ''' </summary>
    ''' <remarks>
    ''' Defines if the resource is kept in the project or acts as a temporary holder for a resource
    ''' (ex: same scope).
    ''' If a dynamic resource is active, then it is on but not kept in the project.
    ''' Otherwise it is off and acts as a temporary holder, so it is also kept in the project.
    ''' </remarks>
    Dynamic                         = 2 ^ 6

    ''' <summary>
    ''' Defines the resource as internal. Internal resource is not handled by the hosted resource manager.
    ''' </summary>
    ''' <remarks>
    ''' An internal resource state cannot be modified by the user and is not managed by the platform's resource manager.
    ''' Its state will affect how another resource is simulated and created by the code generator but the resource
    ''' must be then considered as a virtual resource. Resource that are managed by a platform's resource manager are
    ''' translated into Global Symbols for the code generator. An internal resource is not translated and will be
    ''' then only a property of another resource.
    ''' </remarks>
    Internal                        = 2 ^ 7

    ''' <summary>
    ''' Allows a resource to be disabled when the last resource entry is removed from a collection.
    ''' </summary>
    ''' <remarks>
    ''' When System Auto-Create Resources are configured in the Device Options Resource, major resources will often be
    ''' created for all relevant points in the project graph automatically. These resources are disabled by default
    ''' to avoid generating extra unused code for these resources. If the user disables all resources in the matching
    ''' collection, these auto-created resources will be re-disabled so that only the user-required resources can be
    ''' disabled.
    ''' </remarks>
    AutoDisable                     = 2 ^ 8

    ''' <summary>
    ''' Allows a resources to always be active
    ''' </summary>
    AlwaysActive                    = 2 ^ 9

    ''' <summary>
    ''' Each flag is a distinct power of two, from 2 ^ 0 = 1 up to 2 ^ 10 = 1024. A new flag should
    ''' take 2 ^ 11 = 2048 so combinations stay unambiguous.
    ''' </summary>
    PlatformDefinedIndexes          = 2 ^ 10

    ''' <summary>
    ''' This composite has value 5 (1 Or 4). HasFlag on it is true only when both bits are set, not
    ''' when either one is.
    ''' </summary>
    MultipleIndexesAndResources     = MultipleIndexes Or MultipleResources
    ''' <summary>
    ''' This composite has value 10 (2 Or 8). The same both-bits rule applies to HasFlag here.
    ''' </summary>
    SingleIndexAndResource          = SingleIndex Or SingleResource

    ''' <summary>
    ''' Modes the IP resources name. No file settles their values: each takes its own multiple of
    ''' 2 ^ 11, so none sets a bit of the modes above. The Modbus RS-485 network's and device's modes
    ''' (FileSystemClient, AllModes) and the light/sunblind module's (Optional) let them stay in the project
    ''' unused, as the user adds them in the tree; the ComSensor, Multi Sensor and sunblind output objects'
    ''' modes (CanBoth, DeltaResource, OutputPhysical) let their owners create them inactive. All, Include and Exclusive
    ''' (the ComSensor, Multi Sensor, hardware input, trend log… modes) allow several indexes and resources, so each
    ''' block takes the next free index. IP and Standalone (the SmartSense advanced and simple configurations', the PID
    ''' loop's analog values' and the subnet extension's modes) do too, and let them stay in the project unused or
    ''' inactive, as the user adds configurations and extensions in the tree and a PID loop creates its values inactive.
    ''' </summary>
    Advanced                        = 1 * 2 ^ 11 Or InactiveAllowed
    AlarmingClient                  = 2 * 2 ^ 11
    All                             = 3 * 2 ^ 11 Or InactiveAllowed Or MultipleIndexesAndResources
    AllModes                        = 4 * 2 ^ 11 Or InactiveAllowed
    AllowDeletion                   = 5 * 2 ^ 11
    Application                     = 6 * 2 ^ 11
    BACnetIP                        = 7 * 2 ^ 11
    CanBeReadonlyInBlockEditor      = 8 * 2 ^ 11
    CanBoth                         = 9 * 2 ^ 11 Or InactiveAllowed
    Configurable                    = 10 * 2 ^ 11
    ConfigurationGroupOnly          = 11 * 2 ^ 11
    ConfigurationOnly               = 12 * 2 ^ 11
    DeltaResource                   = 13 * 2 ^ 11 Or InactiveAllowed
    Deployment                      = 14 * 2 ^ 11
    Editable                        = 15 * 2 ^ 11
    Edition                         = 16 * 2 ^ 11
    Enabled                         = 17 * 2 ^ 11
    Exclusive                       = 18 * 2 ^ 11 Or MultipleIndexesAndResources
    FileSystemClient                = 19 * 2 ^ 11 Or InactiveAllowed
    Finalizable                     = 20 * 2 ^ 11
    GreenLine                       = 21 * 2 ^ 11
    IP                              = 22 * 2 ^ 11 Or InactiveAllowed Or MultipleIndexesAndResources
    IPNetwork                       = 23 * 2 ^ 11
    Include                         = 24 * 2 ^ 11 Or MultipleIndexesAndResources
    IsWriteableViaInputPortSet      = 25 * 2 ^ 11
    ' The levels are the bits of a value object's mode (the IP value resources name all five): as 032's BACnet values,
    ' several indexes and resources, shared, inactive allowed, dynamic.
    LevelFive                       = Dynamic
    LevelFour                       = InactiveAllowed
    LevelOne                        = MultipleIndexes
    LevelThree                      = SharingAllowed
    LevelTwo                        = MultipleResources
    Master                          = 31 * 2 ^ 11
    NoHardware                      = 32 * 2 ^ 11
    Normal                          = 33 * 2 ^ 11
    NotModifiable                   = 34 * 2 ^ 11
    OnDevice                        = 35 * 2 ^ 11
    OnNetwork                       = 36 * 2 ^ 11
    [Optional]                      = 37 * 2 ^ 11 Or InactiveAllowed
    OutputExposed                   = 38 * 2 ^ 11
    OutputPhysical                  = 39 * 2 ^ 11 Or InactiveAllowed
    Programmed_Invisible            = 40 * 2 ^ 11
    ProjectWithShapeOnly            = 41 * 2 ^ 11
    [Public]                        = 42 * 2 ^ 11
    Resource                        = 43 * 2 ^ 11
    ResourceConfig                  = 44 * 2 ^ 11
    ResourceInfo                    = 45 * 2 ^ 11
    ResourceUserDefinedParameters   = 46 * 2 ^ 11
    Reuse                           = 47 * 2 ^ 11
    SandboxHardwareIPModule         = 48 * 2 ^ 11
    Service                         = 49 * 2 ^ 11
    ShowAsBlock                     = 50 * 2 ^ 11
    Standalone                      = 51 * 2 ^ 11 Or InactiveAllowed Or MultipleIndexesAndResources
    Standard                        = 52 * 2 ^ 11
    System                          = 53 * 2 ^ 11
    TestingConfiguration            = 54 * 2 ^ 11
    WithNetworkInputs               = 55 * 2 ^ 11

    ''' <summary>
    ''' The user may add resources of the type (Add and Add With Options in the resource tree). No
    ''' file settles the value and no resource names it in its mode: it sets no bit, so every
    ''' resource group offers both add actions, each enabled by the group's own checks.
    ''' </summary>
    AddWithOptions                  = 0

    ''' <summary>
    ''' Modes the SmartSense resources name. No file settles their values: they take the next
    ''' multiples of 2 ^ 11. OnlyOne and ShownInBOM (the BLE room device's modes) allow several
    ''' indexes and resources, so each block takes the next free module.
    ''' </summary>
    SolidState                      = 57 * 2 ^ 11
    OnlyOne                         = 58 * 2 ^ 11 Or InactiveAllowed Or MultipleIndexesAndResources
    ShownInBOM                      = 59 * 2 ^ 11 Or MultipleIndexesAndResources
    BacnetMstp                      = 60 * 2 ^ 11 Or InactiveAllowed
    Modbus                          = 61 * 2 ^ 11

    ''' <summary>
    ''' Modes the platform plug-ins (EnOcean, NLight, ByteLight) name. No file settles their values:
    ''' Discrete and Sensor, which are added together, take the last numbers of the field; the others
    ''' set the sign bit, which no other mode uses, beside a number of the field. The modes of the devices
    ''' and groups the user adds in the resource tree (EnOcean, M-Bus, ByteLight, nLight, BLE room device)
    ''' let them stay in the project unused.
    ''' </summary>
    Discrete                        = 62 * 2 ^ 11
    Sensor                          = 63 * 2 ^ 11
    BACnetIP1                       = -2 ^ 31 + 1 * 2 ^ 11
    BACnetMSTP1                     = -2 ^ 31 + 2 * 2 ^ 11
    Executable                      = -2 ^ 31 + 3 * 2 ^ 11
    Exportable                      = -2 ^ 31 + 4 * 2 ^ 11 Or InactiveAllowed
    MultiChannel                    = -2 ^ 31 + 5 * 2 ^ 11 Or InactiveAllowed
    Named                           = -2 ^ 31 + 6 * 2 ^ 11
    Network                         = -2 ^ 31 + 7 * 2 ^ 11
    Monitor                         = -2 ^ 31 + 8 * 2 ^ 11 Or InactiveAllowed
    Unique                          = -2 ^ 31 + 9 * 2 ^ 11 Or InactiveAllowed
    Use                             = -2 ^ 31 + 10 * 2 ^ 11
    Managed                         = -2 ^ 31 + 11 * 2 ^ 11

End Enum
End Namespace
