Namespace Bindings
''' <summary>
''' The changes that trigger a binding update; the flags may be combined.
''' </summary>
<Flags()>
Public Enum BindingUpdateMode
    None = 0
    OnSourceChange = 1
    OnTargetChange = 2
End Enum
End Namespace
