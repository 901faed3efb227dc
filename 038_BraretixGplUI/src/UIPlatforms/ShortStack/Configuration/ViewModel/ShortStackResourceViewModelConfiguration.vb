' Hosts the dynamic property UI for a ShortStack resource view model and builds it from the view
' model's property groups. The whole UI is rebuilt each time the view model raises
' ViewModelProppertiesChanged. The subscription to that event moves along whenever the property
' container is replaced.
Imports Braretix.Gpl.Model.Configuration.ShortStack.ViewModel
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

Namespace UIPlatforms.ShortStack.Configuration.ViewModel
    Public Class ShortStackResourceViewModelConfiguration
        Inherits PropertyContainerDynamicUI

        Private m_Application As GplApplication

        Public ReadOnly Property Application As GplApplication
            Get
                Return m_Application
            End Get
        End Property

        Public Property ResourceViewModel As ShortStackResourceViewModel
            Get
                ' Throws InvalidCastException when the container is not a
                ' ShortStackResourceViewModel.
                Return DirectCast(Me.PropertyContainer, ShortStackResourceViewModel)
            End Get
            Set(ByVal value As ShortStackResourceViewModel)
                Me.PropertyContainer = value
            End Set
        End Property

        Public Sub New(ByVal application As GplApplication)
            m_Application = application
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)

        End Sub

        Protected Overrides Sub OnPropertyContainerChanged(oldContainer As IObjectPropertyContainer, newContainer As IObjectPropertyContainer)
            MyBase.OnPropertyContainerChanged(oldContainer, newContainer)
            ' Unhooks the old view model so a replaced container no longer rebuilds this control.
            ' Both CType casts require the containers to be ShortStackResourceViewModel instances.
            If oldContainer IsNot Nothing Then
                RemoveHandler CType(oldContainer, ShortStackResourceViewModel).ViewModelProppertiesChanged, AddressOf OnViewModelProppertiesChanged
            End If
            If newContainer IsNot Nothing Then
                AddHandler CType(newContainer, ShortStackResourceViewModel).ViewModelProppertiesChanged, AddressOf OnViewModelProppertiesChanged
            End If
        End Sub

        Public Overrides Sub BuildUI()
            Me.Builder.BuildUI(Me, ObjectPropertyContainerHelper.GetPropertyGroups(Me.ResourceViewModel))
        End Sub

        ''' <summary>
        ''' Builds from the view model itself, not from its property groups as BuildUI does.
        ''' </summary>
        Private Sub BuildAutoUI()
            Me.Builder.BuildUI(Me, Me.ResourceViewModel)
        End Sub

        Private Sub OnViewModelProppertiesChanged(sender As Object, e As EventArgs)
            ' Force rebuild
            Me.BuildUI()
        End Sub
    End Class
End Namespace
