' Adapts a project to IViewModelProvider, so that query schemes receiving it as query context can
' map model objects to view models through the project's view model manager.
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel

Namespace Queries
    Public Class ProjectQueryContext
        Implements IViewModelProvider

        Public ReadOnly Property Project As Project

        Public Sub New(ByVal project As Project)
            Me.Project = project
        End Sub

#Region " IViewModelProvider implementation "

        Private Function IViewModelProvider_GetViewModel(modelObject As Object, createIfNotExists As Boolean) As ComponentViewModel Implements IViewModelProvider.GetViewModel

            Return Me.Project.ViewModelManager.GetViewModelObject(modelObject, createIfNotExists)
        End Function

#End Region
    End Class
End Namespace
