' Displays a collection of BACnet sub-objects as a tree group under a BacnetDisplayableResource.
' Adding and removing go through the resource's container when it implements
' IBacnetUINodeSubObjectManager. The tree selection then moves to the new element or back to the
' group.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Namespace UIPlatforms.Bacnet
    Public Class BacnetDisplayablePropertyContainerCollectionGroup(Of T As {Class, IObjectPropertyContainer})
  Inherits DisplayablePropertyContainerCollectionGroup(Of T)

#Region "RuntimeFields"

  Private m_SupportsElementRemove As Boolean = True

#End Region

#Region "Construction"

  Public Sub New(ByVal parent As IDisplayableObject, ByVal displayName As String, ByVal collection As PowerList(Of T))
    MyBase.New(parent, displayName, collection)
  End Sub

#End Region

#Region "DisplayableObjectGroup Overrides"

  Protected Overrides Sub OnAddCollectionElement(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
    ' The parent must be a BacnetDisplayableResource. If its container is not a sub-object
    ' manager, adding does nothing.
    Dim manager = TryCast(DirectCast(Me.Parent, BacnetDisplayableResource).Container, IBacnetUINodeSubObjectManager)
    If manager IsNot Nothing Then
      manager.CreateObject(Me.Collection)

      ' Select the last child (after refresh from bindings).
      If Me.DisplayableObjects.Count > 0 Then
        ' Selects the last displayed element, which is the newly created object once the bindings
        ' have refreshed the group.
        Me.TreeManager.RequestSelection(New IDisplayableObject() {Me.DisplayableObjects(Me.DisplayableObjects.Count - 1)})
      End If
    End If
  End Sub

  Protected Overrides Sub OnObjectRemoved(sender As Object, e As Braretix.Shared.Collections.PowerListEventArgs(Of Braretix.Network.Win.ObjectTree.IDisplayableObject))
    Dim share As IBacnetUINodeSubObjectManager = TryCast(DirectCast(Me.Parent, BacnetDisplayableResource).Container, IBacnetUINodeSubObjectManager)
    If (share IsNot Nothing) Then
      ' The view model is taken out of the collection through the manager and then disposed, and
      ' the group itself becomes the selection.
      share.RemoveObject(DirectCast(CType(e.Element, PropertyContainerDisplayableObject).Container, ComponentViewModel), Me.Collection)
      DirectCast(CType(e.Element, PropertyContainerDisplayableObject).Container, ComponentViewModel).Dispose()
      Me.TreeManager.RequestSelection(New IDisplayableObject() {Me})
    End If
    ' The base handling runs whether or not a manager was found.
    MyBase.OnObjectRemoved(sender, e)
  End Sub

#End Region

End Class
End Namespace
