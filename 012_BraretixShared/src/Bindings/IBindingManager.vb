Namespace Bindings
''' <summary>
''' Creates, keeps and disposes the bindings of a configuration.
''' </summary>
Public Interface IBindingManager

    ReadOnly Property Bindings As IEnumerable(Of IBinding)

    Function CreateBinding(ByVal source As IBindingSource, ByVal target As IBindingTarget, ByVal options As BindingCreationOptions) As IBinding
    Function DisposeBinding(ByVal binding As IBinding) As Boolean
    Function GetBindingsAsSource(ByVal source As IBindingSource) As List(Of IBinding)
    Function GetBindingAsTarget(ByVal target As IBindingTarget) As IBinding
End Interface
End Namespace
