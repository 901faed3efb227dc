Namespace Bindings
''' <summary>
''' The way a value is copied along a binding.
''' </summary>
Public Enum BindingUpdateDirection
    None = 0
    SourceFromTarget = 1
    TargetFromSource = 2
    BindingSourceToTarget = TargetFromSource
End Enum
End Namespace
