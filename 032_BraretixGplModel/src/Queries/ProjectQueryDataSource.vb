' Serves as the root of query paths for a project, exposing the project's used resources and
' variable manager through the resource and variable container interfaces that ProjectQueryBuilder
' requires of its root.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Shared.Collections


Namespace Queries
    Public Class ProjectQueryDataSource
        Implements IResourceContainer, IVariableContainer

        Public ReadOnly Property Project As Project

        Public Sub New(ByVal project As Project)
            Me.Project = project
        End Sub

#Region " IResourcesContainer implementation "

        Public ReadOnly Property Resources As System.Collections.Generic.IEnumerable(Of ResourceUsageInfo) Implements IResourceContainer.Resources
            Get
                ' Both resource members forward through the IResourceContainer view of the
                ' resource manager's UsedResources, so enumeration and indexed lookup follow its
                ' rules.
                Return CType(Me.Project.ResourceManager.UsedResources, IResourceContainer).Resources
            End Get
        End Property

        Public Function GetResource(type As Type, index As Integer) As ResourceUsageInfo Implements IResourceContainer.GetResource

            Return CType(Me.Project.ResourceManager.UsedResources, IResourceContainer).GetResource(type, index)
        End Function

#End Region

#Region " IVariableContainer implementation "

        Public ReadOnly Property VariableTree As ITreeNodeContainer(Of IVariableComponent) Implements IVariableContainer.VariableTree
            Get
                ' The variable manager itself serves as the variable tree.
                Return Me.Project.VariableManager
            End Get
        End Property

#End Region

    End Class
End Namespace
