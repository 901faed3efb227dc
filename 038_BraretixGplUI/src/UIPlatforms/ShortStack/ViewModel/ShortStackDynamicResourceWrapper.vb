' Grid row wrapper that reads values from a resource's view model instead of from the resource.
' The base class receives the view model's ModelObject, and property lookups go by name to the
' view model.
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports System.Drawing
Imports Braretix.Shared.Properties

Namespace UIPlatforms.ShortStack.ViewModel

    Public Class ShortStackDynamicResourceWrapper
        Inherits DynamicResourceWrapper
#Region "Properties"
        Private m_ResourceViewModel As ComponentViewModel
        Public ReadOnly Property ResourceViewModel As ComponentViewModel
            Get
                Return m_ResourceViewModel
            End Get
        End Property

#End Region

#Region "Constructor"
        Public Sub New(resource As ComponentViewModel)
            ' ModelObject must be a ResourceUsageInfo, or the CType throws.
            MyBase.New(CType(resource.ModelObject, ResourceUsageInfo))
            m_ResourceViewModel = resource
        End Sub

#End Region

#Region "Methods"
        Public Overrides Function GetPropertyValue(propertyName As String, applyResourceFormat As Boolean) As Object
            ' A name the view model lacks gives Nothing, and applyResourceFormat has no effect
            ' here.
            If ResourceViewModel.Properties.Contains(propertyName) Then
                Return ResourceViewModel.Properties(propertyName).Value
            End If

            Return Nothing
        End Function

#End Region
    End Class
End Namespace
