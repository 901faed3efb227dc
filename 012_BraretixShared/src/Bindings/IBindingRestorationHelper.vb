' Bindings are rebuilt either from their stored text or from a ParameterInfoCollection, one at a
' time or as a list of texts. Every call takes the BindingCreationOptions for the bindings it
' creates.
Imports Braretix.Shared.Tools

Namespace Bindings
''' <summary>
''' Rebuilds bindings from their text or parameter form.
''' </summary>
Public Interface IBindingRestorationHelper

    Function RestoreBindings(ByVal bindingTexts As List(Of String), ByVal options As BindingCreationOptions) As List(Of IBinding)
    Function RestoreBinding(ByVal bindingText As String, ByVal options As BindingCreationOptions) As IBinding
    Function RestoreBinding(ByVal bindingParameters As ParameterInfoCollection, ByVal options As BindingCreationOptions) As IBinding
End Interface
End Namespace
