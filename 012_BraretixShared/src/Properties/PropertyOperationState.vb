#Region "Imports directives"

Imports Braretix.Shared.Properties
#End Region

Namespace Properties

#Region "Define and implement a property not yet configured"
	Public Enum PropertyOperationState

    ''' <summary>
    ''' Normal is 0, so a new or unset field starts as Normal. Unavailable has no description.
    ''' </summary>
    Normal

    Unavailable
    ''' <summary>
    ''' The property has been defined in the model of data but the device will require a special update 
    ''' to activate it
    ''' </summary>
    ''' <remarks></remarks>
    CurrentlyUnused
    ''' <summary>
    ''' The property is required and will be used uppon reset of application
    ''' </summary>
    ''' <remarks></remarks>
    Meaningless
    ''' <summary>
    ''' States the model's view models name when they switch a property off.
    ''' </summary>
    Active
    All
    Any
    Edit
    EditValue
    Invisible
    NonOperational
    [ReadOnly]
    ReadWrite
    Hidden
    View
    ''' <summary>
    ''' States the model's resources and variables name when they set a property's operational state.
    ''' </summary>
    Enabled
    Disabled
    AutoSet
    NonConfigurable
    Enabled_SetValueAllowed
    NotOperational
    Writable
    NoAccess
    AlwaysReadOnly
    NotStarted
    ''' <summary>
    ''' States the IP model's resources name when they set a property's operational state.
    ''' </summary>
    Modifiable
    Idle
    InvisibleAndReadOnly
    Serialization
    Saving
    Fixed
    Commissioning
    Always
    DisplayedReadOnly
    Frozen
    Reconfigure
    None
    Forbidden
    ''' <summary>
    ''' States the platform plug-ins' points name when they set a property's operational state.
    ''' </summary>
    Automatic
    Reset
    Creation
    Configuration
    Calculated
    Busy
    Designer
    Validity
    ''' <summary>
    ''' States the SmartSense model's resources name when they set a property's operational state.
    ''' </summary>
    Available
    Deprecated
    Access
    Write
    Offline
    NotWritten
    NotLicensedInDemoOrSS1Version
    Read
    Application
  End Enum
#End Region

End Namespace
