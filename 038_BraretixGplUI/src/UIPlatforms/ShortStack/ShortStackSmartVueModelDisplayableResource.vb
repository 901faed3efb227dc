' Tree node for a ShortStack resource whose view model may be a SmartVue module. For such a
' module, the children are one property node per SmartVue input object, rebuilt whenever the
' module's SmartVueInputObjects property changes. The constructor subscribes and builds the first
' set of children, and Dispose unsubscribes after the same type test.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration.AlarmInfo
Imports Braretix.Gpl.Model.Configuration.TrendLogInfo
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Gpl.Model.Configuration.ShortStack.ViewModel
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections

Namespace UIPlatforms.ShortStack
    Public Class ShortStackSmartVueModelDisplayableResource
        Inherits Braretix.Gpl.UI.UIPlatforms.ShortStack.ShortStackDisplayableResource

        Private Shared _AlarmImage As Image
        Private Shared _TrendLogImage As Image
        Private Shared _ControllerSpecificImage As Image


        Public Sub New(parent As Braretix.Network.Win.ObjectTree.IDisplayableObject, resource As AdvancedConfigurableResource)
            MyBase.New(parent, resource)
            ' Other view models keep the base node's behaviour, with no handler and no rebuild.
            If TypeOf MyBase.Container Is ShortStackSmartVueModuleResourceViewModel Then
                AddHandler CType(MyBase.Container, ShortStackSmartVueModuleResourceViewModel).PropertyChanged, AddressOf OnSmartVuePropertyChanged
                ReloadSmartVueInputObjects()
            End If

        End Sub

        Public Overrides Sub Dispose()
            MyBase.Dispose()
            If TypeOf MyBase.Container Is ShortStackSmartVueModuleResourceViewModel Then
                RemoveHandler CType(MyBase.Container, ShortStackSmartVueModuleResourceViewModel).PropertyChanged, AddressOf OnSmartVuePropertyChanged
            End If
        End Sub

        Private Sub OnSmartVuePropertyChanged(sender As Object, e As PropertyValueChangedEventArgs)
            ' The root event's property is compared by reference with the SmartVueInputObjects
            ' property object, so changes to any other property are ignored.
            If e.RootEvent.Property Is CType(MyBase.Container, ShortStackSmartVueModuleResourceViewModel).SmartVueInputObjects Then
                ReloadSmartVueInputObjects()
            End If
        End Sub

        Private Sub ReloadSmartVueInputObjects()
            ' Clearing first makes each reload replace the children instead of appending to them.
            DisplayableObjects.Clear()
            ' The property value must be a PowerList of input object view models, or the cast
            ' throws; an empty list leaves the node with no children.
            For Each nvProperty As ShortStackSmartVueInputObjectPropertyViewModel In CType(CType(MyBase.Container, ShortStackSmartVueModuleResourceViewModel).SmartVueInputObjects.Value, PowerList(Of ShortStackSmartVueInputObjectPropertyViewModel))
                DisplayableObjects.Add(New ShortStackDisplayablePropertyObject(Me, nvProperty))
            Next
        End Sub

    End Class
End Namespace
