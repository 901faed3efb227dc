' Grid viewer for ShortStack resources that is backed by view models. Each row wraps a resource's
' view model, and image columns read the view-model property named after the column. Common
' resource types load only when they are the viewer's single supported type.
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports System.Drawing
Imports Braretix.Shared.Properties

Namespace UIPlatforms.ShortStack.ViewModel
    Public Class ShortStackDynamicResourceViewModelViewer
        Inherits Braretix.Gpl.UI.UIPlatforms.Common.ViewModel.DynamicResourceViewModelViewer

        Protected Overrides Function GetResourceImageForProperty(column As ImageGridColumn, wrapper As ResourceWrapper) As Image
            ' The wrapper must be a ShortStackDynamicResourceWrapper, which CreateResourceWrapper
            ' provides. column.Name must name a view-model property whose value is an Image.
            Return CType(CType(wrapper, ShortStackDynamicResourceWrapper).ResourceViewModel.Properties(column.Name).Value, Image)
        End Function

        Protected Overrides Function CreateResourceWrapper(resource As ResourceUsageInfo) As ResourceWrapper
            ' The True argument is passed on to GetViewModelObject for each resource row.
            Return New ShortStackDynamicResourceWrapper(ResourceManager.Project.ViewModelManager.GetViewModelObject(resource, True))
        End Function

        Protected Overrides Function CreateDynamicResourceViewRefreshHandler() As Object
            Return New Braretix.Gpl.UI.UIPlatforms.ShortStack.Configuration.ShortStackDynamicResourceViewGridRefreshHandler()
        End Function

        Private Function IsCommonResourceType(value As Type) As Boolean
            If value Is GetType(ShortStackNetworkVariableStatusResource) Then
                Return True
            End If

            ' For example, a type named "PumpCommonResource" counts as common, while
            ' "CommonResourcePump" does not.
            Return value.Name.EndsWith("CommonResource")
        End Function

        Protected Overrides Function CanLoadInView(value As Type) As Boolean
            ' With exactly one supported type every type loads; with two or more, common types are
            ' excluded.
            Return SupportedResourceTypes.Count = 1 OrElse Not IsCommonResourceType(value)
        End Function
    End Class

End Namespace
