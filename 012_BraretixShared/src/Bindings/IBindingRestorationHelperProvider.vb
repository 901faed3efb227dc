Namespace Bindings
''' <summary>
''' An object that offers the helper its bindings are restored with.
''' </summary>
Public Interface IBindingRestorationHelperProvider

    ReadOnly Property BindingRestorationHelper As IBindingRestorationHelper

End Interface
End Namespace
