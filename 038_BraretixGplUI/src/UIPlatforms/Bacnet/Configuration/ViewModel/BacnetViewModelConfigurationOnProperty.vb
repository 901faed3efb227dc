' Rebuilds this dynamic property UI whenever one of a fixed set of named properties changes on the
' model behind the bound resource view model. The ResourcePropertyChanged subscription follows the
' property container: it is moved from the old model to the new one on each container change and
' dropped on Dispose. A change to a listed property with a different value suspends layout and
' queues BuildUI.
Option Strict On
Option Explicit On
Option Infer Off 

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Network.Win.ObjectTree
Imports System.Resources

Namespace UIPlatforms.Bacnet.Configuration.ViewModel

    Public Class BacnetViewModelConfigurationOnProperty
        Inherits PropertyContainerDynamicUI

#Region "Properties"
        Private m_Application As GplApplication
        Public ReadOnly Property Application() As GplApplication
            Get
                Return Me.m_Application
            End Get
        End Property

        ''' <summary>
        ''' Property names that trigger a rebuild, fixed by the constructor's ParamArray; passing no
        ''' names gives an empty array, so no change ever rebuilds.
        ''' </summary>
        Private m_BoundPropertyNames As String()

        ''' <summary>
        ''' DirectCast throws InvalidCastException if the container is anything other than a
        ''' BacnetResourceViewModel; Nothing passes through as Nothing.
        ''' </summary>
        Public ReadOnly Property Resource() As BacnetResourceViewModel
            Get
                Return DirectCast(Me.PropertyContainer, BacnetResourceViewModel)
            End Get
        End Property

        Public ReadOnly Property BoundPropertyNames() As String()
            Get
                Return m_BoundPropertyNames
            End Get
        End Property

#End Region

        Sub New(ByVal application As GplApplication, ByVal ParamArray propertyNames As String())
            Me.m_Application = application
            m_BoundPropertyNames = propertyNames
        End Sub
#Region "Update UI"

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
            ' Detaches from the current model so the resource stops holding a delegate to this
            ' disposed control.
            If Me.Resource IsNot Nothing Then
                RemoveHandler DirectCast(Me.Resource.ModelResource, AdvancedConfigurableResource).ResourcePropertyChanged, AddressOf OnResourcePropertyChanged
            End If
        End Sub
        Protected Overrides Sub OnPropertyContainerChanged(ByVal oldContainer As Braretix.Shared.Properties.IObjectPropertyContainer, ByVal newContainer As Braretix.Shared.Properties.IObjectPropertyContainer)
            MyBase.OnPropertyContainerChanged(oldContainer, newContainer)
            ' Both containers must be BacnetResourceViewModel instances whose ModelResource is an
            ' AdvancedConfigurableResource, or these casts throw.
            If oldContainer IsNot Nothing Then
                RemoveHandler DirectCast(DirectCast(oldContainer, BacnetResourceViewModel).ModelResource, AdvancedConfigurableResource).ResourcePropertyChanged, AddressOf OnResourcePropertyChanged
            End If
            If newContainer IsNot Nothing Then
                AddHandler DirectCast(DirectCast(newContainer, BacnetResourceViewModel).ModelResource, AdvancedConfigurableResource).ResourcePropertyChanged, AddressOf OnResourcePropertyChanged
            End If
        End Sub

        Private Sub OnResourcePropertyChanged(ByVal sender As Object, ByVal e As ResourcePropertyChangedEventArgs)
            ' The name match is ordinal and case-sensitive; with duplicate names only the first
            ' match counts, because both outcomes of a match exit the loop.
            For Each BoundProperty As String In Me.BoundPropertyNames
                If e.Property.Name.Equals(BoundProperty) Then
                    ' An event whose old and new values are equal leaves the UI as it is.
                    If Object.Equals(e.NewValue, e.OldValue) Then
                        Exit For
                    End If

                    'This property has changed 
                    Me.LayoutLogic.SuspendLayout()
                    ' BuildUI is queued on the control's message loop rather than run inside the
                    ' event, so the rebuild happens after the raising code returns; this needs the
                    ' control's handle to exist.
                    Me.BeginInvoke(Sub() Me.BuildUI())
                    Exit For
                End If
            Next
        End Sub

#End Region

    End Class

End Namespace
