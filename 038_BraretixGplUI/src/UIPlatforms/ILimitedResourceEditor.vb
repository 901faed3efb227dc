' Edits a limited resource, given the application and a service provider, and returns an integer.
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace UIPlatforms
Public Interface ILimitedResourceEditor
    Function EditValue(ByVal application As GplApplication, ByVal provider As IServiceProvider, ByVal limitedResource As ILimitedResource) As Integer
End Interface

End Namespace
