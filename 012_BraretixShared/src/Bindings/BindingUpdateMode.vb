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
End Enum
End Namespace
