Namespace Bindings
''' <summary>
''' The way a value is copied along a binding.
''' </summary>
Public Enum BindingUpdateDirection
    None = 0
    SourceFromTarget = 1
    TargetFromSource = 2
    BindingSourceToTarget = TargetFromSource
    ''' <summary>
    ''' First update when a binding is made: a new variable group bound both ways takes the bound
    ''' properties' values; an existing group (the component) gives its values to the plug-in's
    ''' properties.
    ''' </summary>
    BidrectionalBinding = SourceFromTarget
    UnidirectionalComponentToPlugInBinding = TargetFromSource
End Enum
End Namespace
