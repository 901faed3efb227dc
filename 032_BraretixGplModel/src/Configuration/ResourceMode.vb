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
    Equipment                       = 2 ^ 25
    Runtime                         = 2 ^ 26
    SupportTool                     = 2 ^ 27
    Template                        = 2 ^ 28
    V0V2                            = 2 ^ 29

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

End Enum
End Namespace
