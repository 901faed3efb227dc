Imports System.Drawing

Imports Braretix.Gpl.UI.UIPlatforms.Common.ViewModel
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.UI.UIPlatforms.Bacnet.Data
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers

Namespace UIPlatforms.Bacnet.ViewModel
	''' <summary>
	''' Displays Bacnet dynamic resources and their properties within a <see cref="DynamicResourceViewGrid"/> control using the view model.
	''' </summary>
	Public Class BacnetDynamicResourceViewModelViewer
		Inherits DynamicResourceViewModelViewer
#Region "Methods"
		Public Sub New()
		End Sub

#Region "Private"
		Protected Overrides Function GetResourceImageForProperty(column As ImageGridColumn, wrapper As ResourceWrapper) As Image
			' The cast holds because CreateResourceWrapper builds every row as a
			' BacnetDynamicResourceWrapper. The property value must be an Image or Nothing.
			Return DirectCast(DirectCast(wrapper, BacnetDynamicResourceWrapper).ResourceViewModel.Properties(column.Name)?.Value, Image)
		End Function

		''' <summary>
		''' Creates a <see cref="BacnetDynamicResourceWrapper"/> for display within a row of the <see cref="DynamicResourceViewGrid"/>.
		''' </summary>
		''' <param name="resource">The <see cref="ResourceUsageInfo"/> that will be displayed within a row of the <see cref="DynamicResourceViewGrid"/>.</param>
		''' <returns>A <see cref="BacnetDynamicResourceWrapper"/> for display within a row of the <see cref="DynamicResourceViewGrid"/>.</returns>
		Protected Overrides Function CreateResourceWrapper(resource As ResourceUsageInfo) As ResourceWrapper
			' Each row wraps the view model of its resource, so grid values follow the view model
			' properties.
			Return New BacnetDynamicResourceWrapper(Me.ResourceManager.Project.ViewModelManager.GetViewModelObject(resource, True))
		End Function

		Protected Overrides Function CreateDynamicResourceViewRefreshHandler() As Object
			' Gives the grid the batched PresentValue reader.
			Return New Configuration.BacnetDynamicResourceViewGridRefreshHandler()
		End Function
#End Region

#End Region

	End Class

End Namespace
