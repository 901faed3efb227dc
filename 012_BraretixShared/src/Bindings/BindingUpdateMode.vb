Namespace Bindings
''' <summary>
''' The changes that trigger a binding update; the flags may be combined.
''' </summary>
<Flags()>
Public Enum BindingUpdateMode
    None = 0
    OnSourceChange = 1
    OnTargetChange = 2
    ''' <summary> The mode a new binding gets: update on source changes. </summary>
    [Default] = OnSourceChange
    ''' <summary>
    ''' Kept in step whichever side changes.
    ''' </summary>
    Forced = OnSourceChange Or OnTargetChange
    ''' <summary>
    ''' Updated on any value change, of either side.
    ''' </summary>
    UpdateModeValueChange = OnSourceChange Or OnTargetChange
End Enum
End Namespace
