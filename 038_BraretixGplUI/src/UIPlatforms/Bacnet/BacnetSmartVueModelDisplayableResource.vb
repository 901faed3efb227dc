' A tree node for a SmartVue module whose children mirror the module's SmartVueInputObjects list,
' one BacnetDisplayablePropertyObject per input object. The constructor subscribes to the
' container's PropertyChanged and builds the children once. Later changes rooted at that list
' rebuild them, and Dispose unsubscribes. If the container is not a SmartVue module view model,
' none of this happens and the node behaves like its base.
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.UI.UIPlatforms.Bacnet
Namespace UIPlatforms.Bacnet
Public Class BacnetSmartVueModelDisplayableResource
    Inherits BacnetDisplayableResource

    Public Sub New(parent As Braretix.Network.Win.ObjectTree.IDisplayableObject, resource As AdvancedConfigurableResource)
        MyBase.New(parent, resource)

        Dim smartVue = TryCast(Container, BacnetSmartVueModuleResourceViewModel)
        If smartVue IsNot Nothing Then
            AddHandler smartVue.PropertyChanged, AddressOf OnSmartVuePropertyChanged
            ReloadSmartVueInputObjects()
        End If
    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        Dim smartVue = TryCast(Container, BacnetSmartVueModuleResourceViewModel)
        If smartVue IsNot Nothing Then
            ' Detaching matters: otherwise the view model keeps a reference to this disposed node
            ' and keeps rebuilding its children.
            RemoveHandler smartVue.PropertyChanged, AddressOf OnSmartVuePropertyChanged
        End If
    End Sub

    Private Sub OnSmartVuePropertyChanged(sender As Object, e As PropertyValueChangedEventArgs)
        ' Compares by reference against the root property of the change, so changes bubbling up
        ' from inside the list also trigger a reload.
        If e.RootEvent.Property Is CType(Container, BacnetSmartVueModuleResourceViewModel).SmartVueInputObjects Then
            ReloadSmartVueInputObjects()
        End If
    End Sub

    Private Sub ReloadSmartVueInputObjects()
        ' The whole child set is replaced on every reload; existing child nodes are not reused.
        DisplayableObjects.Clear()

        For Each inputObjectViewModel In CType(Container, BacnetSmartVueModuleResourceViewModel).SmartVueInputObjects.Value
            DisplayableObjects.Add(New BacnetDisplayablePropertyObject(Me, inputObjectViewModel))
        Next
    End Sub
End Class
End Namespace
