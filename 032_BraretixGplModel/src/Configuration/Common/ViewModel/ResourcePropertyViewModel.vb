Imports System
Imports Braretix.Gpl.Model.Configuration.Bindings
Imports Braretix.Shared.Bindings
Imports Braretix.Shared.Properties

Namespace Configuration.Common.ViewModel

    ''' <summary>
    ''' Generic ViewModel for Resource Properties.
    ''' </summary>
    Public Class ResourcePropertyViewModel
        Inherits ComponentViewModel

        ''' <summary>
        ''' Cosntructor that take a ResourceProperty as input.
        ''' </summary>
        ''' <param name="value">The model resource for this ViewModel.</param>
        Public Sub New(value As ResourceProperty)
            ' A Nothing resource gets an empty name instead of failing here; the base constructor
            ' still receives Nothing as the model.
            Me.New(value, If(value Is Nothing, "", value.Name))
        End Sub

        ''' <summary>
        ''' Cosntructor that take a ResourceProperty as input.
        ''' </summary>
        ''' <param name="value">The model resource for this ViewModel.</param>
        ''' <param name="name">The name of this viewModel.</param>
        Public Sub New(value As ResourceProperty, name As String)
            MyBase.New(value, name)
        End Sub


        ''' <summary>
        ''' Reinitialize view properties of this object.
        ''' </summary>
        Protected Overrides Sub ReinitializeViewProperties()
            Dim helper As ProjectBindingRestorationHelper = Nothing
            Dim restorePoint As ObjectPropertyBindingRestorePoint = Nothing
            Dim resource As AdvancedConfigurableResource

            ' The project is reached through the owning resource found along the owner chain. A property
            ' with no owning resource, or a resource with no project, is rebuilt without restoring bindings.
            resource = GetResource(CType(Me.ModelObject, IOwnedObject))
            If (resource IsNot Nothing AndAlso resource.Project IsNot Nothing) Then
                helper = New ProjectBindingRestorationHelper(resource.Project)
                restorePoint = New ObjectPropertyBindingRestorePoint()
                restorePoint.BackupIncommingBindings(Me)
            End If

            MyBase.ReinitializeViewProperties()

            ' Restore bindings.
            If (restorePoint IsNot Nothing) Then
                If (restorePoint IsNot Nothing) Then
                    restorePoint.RestoreBindings(helper)
                End If
            End If
        End Sub

        Protected Overrides Function GetViewModelManager() As ViewModelManager
            ' Unlike the rebuild, this walks the whole owner chain. It fails when no resource or
            ' no project is found.
            Return GetResource(CType(Me.ModelObject, IOwnedObject)).Project.ViewModelManager
        End Function

        ''' <summary>
        ''' Unregister the ViewModel.
        ''' </summary>
        ''' <param name="recursive">True if the ViewModel unregister must be recursive; otherwise, false.</param>
        Public Overrides Sub Unregister(recursive As Boolean)

            MyBase.ViewModelManager.RemoveViewModelObject(Me.ModelObject)

            If (recursive) Then
                For Each prop In Me.Properties
                    If (TypeOf (prop.Value) Is ComponentViewModel) Then
                        CType(prop.Value, ComponentViewModel).Unregister(True)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' The direct ResourceOwner is used first. Otherwise the Owner links are followed upward
        ''' until an AdvancedConfigurableResource is found, and Nothing is returned when the chain
        ''' ends first. For example, an entry owned by a property owned by a resource resolves to
        ''' that resource in two steps.
        ''' </summary>
        Protected Function GetResource(value As IOwnedObject) As AdvancedConfigurableResource
            If (TypeOf (value) Is ResourceProperty AndAlso CType(value, ResourceProperty).ResourceOwner IsNot Nothing) Then
                Return CType(value, ResourceProperty).ResourceOwner
            End If

            If (TypeOf (value.Owner) Is AdvancedConfigurableResource) Then
                Return CType(value.Owner, AdvancedConfigurableResource)
            ElseIf (TypeOf (value.Owner) Is IOwnedObject) Then
                Return GetResource(CType(value.Owner, IOwnedObject))
            End If

            Return Nothing
        End Function


    End Class


End Namespace
