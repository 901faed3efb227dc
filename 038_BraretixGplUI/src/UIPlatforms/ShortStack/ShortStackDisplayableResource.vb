' Tree node for a ShortStack configurable resource. The constructor binds the node to a view model
' from the ShortStack tree manager. It listens for name changes only on resources with neither a
' Name nor an ObjectName property, and it registers properties whose changes refresh the node.
' Child nodes come from a factory that picks the hardware input or output subclass by resource
' type, and relation targets become children unless filtered out. Rename writes ObjectName when
' that property exists, else Name, and Dispose unhooks the constructor's handler.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Properties
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win.ObjectTree
Imports System.Drawing
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.ShortStack

Namespace UIPlatforms.ShortStack
    Public Class ShortStackDisplayableResource
        Inherits DisplayableResource

#Region "Properties"

        Private m_Resource As AdvancedConfigurableResource

        Public Overrides ReadOnly Property Resource As AdvancedConfigurableResource
            Get
                Return m_Resource
            End Get
        End Property
#End Region

#Region "Constructor"

        Public Sub New(parent As Braretix.Network.Win.ObjectTree.IDisplayableObject, resource As AdvancedConfigurableResource)
            ' parent.TreeManager must be a ShortStackResourceConfigurationTreeManager, or the
            ' DirectCast throws. m_Resource is set only after MyBase.New returns, so Resource is
            ' Nothing while the base constructor runs.
            MyBase.New(parent, DirectCast(parent.TreeManager, ShortStackResourceConfigurationTreeManager).GetBindingResourceViewModel(resource))
            m_Resource = resource
            InitializationResource()
            ' The handler is attached only when both property lookups fail.
            If Not Resource.Properties.Contains("Name") AndAlso Not Resource.Properties.Contains("ObjectName") Then
                AddHandler Resource.PropertyChanged, AddressOf OnResourceMemberPropertyChanged
            End If

            If TypeOf Resource Is ShortStackObjectValueResource Then
                ' For object value resources, a change in ControllerSpecific also triggers a
                ' refresh.
                RefreshTriggerProperties.Add(CType(Resource, ShortStackObjectValueResource).ControllerSpecific)
            End If

            ' This checks the view model's properties, not the resource's, so the two can differ.
            If MyBase.Container.Properties.Contains("ObjectName") Then
                RefreshTriggerProperties.Add(MyBase.Container.Properties("ObjectName"))
            End If
        End Sub

#End Region

#Region "Methods"

        Protected Overrides Sub OnChangeResourceFormat(action As DisplayableObjectAction, obj As Braretix.Network.Win.ObjectTree.IDisplayableObject)
            ' booleanOnly stays False unless the container implements ISpecialResourceFormatEdit.
            ' The resource must be a ShortStackResource for the cast on the next line.
            Dim booleanOnly As Boolean = If(TypeOf MyBase.Container Is Braretix.Gpl.Model.Configuration.ShortStack.ViewModel.ISpecialResourceFormatEdit, CType(MyBase.Container, Braretix.Gpl.Model.Configuration.ShortStack.ViewModel.ISpecialResourceFormatEdit).IsBooleanOnly, False)
            ShortStackChangeResourceFormatHelper.EditResourceFormat(CType(TreeManager, DisplayableResourceManager).Application, CType(Me.Resource, ShortStackResource), booleanOnly)
        End Sub

        Public Overrides Sub Dispose()
            MyBase.Dispose()
            ' Removing a handler that was never added has no effect, so this runs even when the
            ' constructor skipped AddHandler.
            RemoveHandler Resource.PropertyChanged, AddressOf OnResourceMemberPropertyChanged
        End Sub

        Protected Overrides Function CreateDisplayableResource(resource As AdvancedConfigurableResource) As DisplayableResource
            Dim displayable As DisplayableResource

            ' Select Case True takes the first branch whose test is True. Anything that is neither
            ' a hardware input nor a hardware output gets the plain class.
            Select Case True
                Case TypeOf resource Is ShortStackHardwareInputResource
                    displayable = New ShortStackHardwareInputDisplayableResource(Me, resource)
                Case TypeOf resource Is ShortStackHardwareOutputResource
                    displayable = New ShortStackHardwareOutputDisplayableResource(Me, resource)
                Case Else
                    displayable = New ShortStackDisplayableResource(Me, resource)
            End Select


            Return displayable
        End Function


        Public Sub OnResourceMemberPropertyChanged(ByVal sender As Object, ByVal e As Model.PropertyChangedEventArgs)
            ' Equals handles Nothing on either side, so a Nothing-to-"A" rename notifies but
            ' "A"-to-"A" does not. Nothing happens when the parent has no tree manager.
            If e.PropertyName = "Name" AndAlso (Not Equals(e.OldValue, e.NewValue)) AndAlso Me.Parent.TreeManager IsNot Nothing Then
                Me.Parent.TreeManager.NotifyObjectChanged(Me)
            End If
        End Sub


        Public Overrides Sub Rename(newName As String)
            ' When AllowRename is False the new name is ignored.
            If AllowRename Then
                If Resource.Properties.Contains("ObjectName") Then
                    Resource.Properties("ObjectName").Value = newName
                Else
                    Resource.Name = newName
                End If
            End If
        End Sub

        Public Overrides Sub AddResourceRelationToDisplayableObjects()
            For Each relation In Resource.GetRelationsAsSource()
                ' A relation target is skipped if the manager refuses it, if its type name
                ' contains "CommonResource", or if it is a network variable status resource.
                If CType(TreeManager, DisplayableResourceManager).CanAddResourceToDisplayableObjects(relation) AndAlso (Not relation.ToResource.[GetType]().Name.Contains("CommonResource")) AndAlso (Not TypeOf relation.ToResource Is ShortStackNetworkVariableStatusResource) Then
                    AddResourceToDisplayableObjects(relation.ToResource)
                End If
            Next
        End Sub

        Protected Overrides Function InternalGetImage() As Image
            Return CType(MyBase.Container, Braretix.Gpl.Model.Configuration.Common.ViewModel.ComponentViewModel).GetImage()
        End Function

#End Region

    End Class
End Namespace
