' Shows one remote device as a tree node. The node has state icons, a Refresh action and a detail
' view. The detail view has the device properties above a filtered grid of the device's objects.
' Expand, refresh and cancel requests, and grid selections, are passed to the tree manager, which
' must be a BacnetIPDisplayableRemoteDeviceTreeManager for the casts to succeed. Splitter position
' and filter text live in the tree manager's persistent state store, so they survive rebuilding
' the view. A first tree expansion with no children starts a scan, and collapsing cancels it.
Imports System.ComponentModel
Imports System.Linq
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.ResourceManagerExtensions
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Exceptions
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Public Class BacnetIPDisplayableRemoteDevice
    Inherits BacnetIPDisplayableRemoteObject
    Implements IDisplayableObjectSortComparisonProvider
    Implements ISelfExpansionManageable

#Region "Helper"

    ''' <summary>
    ''' The state key is built from the runtime type name, so every node of this type shares one
    ''' stored value rather than one per device.
    ''' </summary>
    Private Property SplitterDistanceState As Integer?
        Get
            Return CType(Me.TreeManager.PersistentStateStore.GetState(Me.[GetType]().Name & ".SplitterDistanceState"), Integer?)
        End Get
        Set(value As Integer?)
            Me.TreeManager.PersistentStateStore.SetState(Me.[GetType]().Name & ".SplitterDistanceState", value)
        End Set
    End Property

    ''' <summary>
    ''' Read back when the grid is built, so filter text typed for one device is restored when any
    ''' other device of this type is shown.
    ''' </summary>
    Private Property FilterTextState As String
        Get
            Return CStr(Me.TreeManager.PersistentStateStore.GetState(Me.[GetType]().Name & ".FilterTextState"))
        End Get
        Set(value As String)
            Me.TreeManager.PersistentStateStore.SetState(Me.[GetType]().Name & ".FilterTextState", value)
        End Set
    End Property

#End Region

#Region "Events"

    ''' <summary>
    '''     Indique que le device est en cours de scan de ses objets
    ''' </summary>
    Public Property Expanding As Boolean = False

#End Region

#Region "Constructor"

    Public Sub New(parent As IDisplayableObject, container As IObjectPropertyContainer)
        MyBase.New(parent, container)

        ' Each image attribute asks its callback whether to show. The Synchronize image appears
        ' while Expanding is True, and the Check image appears once any child node exists.
        Me.ImageAttributes.Add(New DisplayableObjectImageAttribute("Expanding", GplApplication.GetApplicationImage("Synchronize"), AddressOf OnQueryExpanding))
        Me.ImageAttributes.Add(New DisplayableObjectImageAttribute("ObjectsLoaded", GplApplication.GetApplicationImage("Check"), AddressOf OnQueryObjectsLoaded))
        ' Invoking this action reaches OnActionInvoked with the key "Refresh".
        Me.Actions.Add(New DisplayableObjectAction("Refresh", "Refresh", GplApplication.GetApplicationImage("Synchronize"), AddressOf OnActionInvoked))
    End Sub

    Private Function OnQueryExpanding(imageAttrib As DisplayableObjectImageAttribute, obj As IDisplayableObject) As Boolean
        Return Expanding
    End Function

    Private Function OnQueryObjectsLoaded(imageAttrib As DisplayableObjectImageAttribute, obj As IDisplayableObject) As Boolean
        ' Having at least one child node is taken to mean the device's objects are loaded.
        Return Me.DisplayableObjects.Count > 0
    End Function

#End Region

#Region "IDisplayableObject"

    Protected Overrides Function InternalGetImage() As Image
        Return CType(CustomizablePropertyManager.GetPropertyValue(GetType(Utils.NetworkExplorer), "DeviceOnline"), Image)
    End Function

    Public Overrides Function GetDisplayControl() As Control

        ' The tree manager must implement IDisplayControlProvider and return a
        ' PropertyContainerDynamicUI, otherwise the DirectCast throws.
        Dim propertyContainerUI = DirectCast(DirectCast(Me.TreeManager, IDisplayControlProvider).GetDisplayControl(Me), PropertyContainerDynamicUI)
        propertyContainerUI.TreeManager = Me.TreeManager
        propertyContainerUI.PropertyContainer = Me.Container
        ' The property UI's first child is measured with a 0,0 proposed size before docking. The
        ' resulting preferred height later becomes the height of the top panel.
        Dim sz = propertyContainerUI.Controls(0).GetPreferredSize(New Size(0, 0))

        ' The container must be a BacnetIPRemoteDeviceInfo for this cast to succeed.
        Dim remoteDevice = DirectCast(Me.Container, BacnetIPRemoteDeviceInfo)
        Dim p1 = remoteDevice.BacnetObjects.Value

        ' Only objects that pass IsValidRemoteObject become grid rows.
        Dim objectsGrid = New ObjectPropertyContainerSelector(Of BacnetIPRemoteDeviceObjectInfo)(p1, AddressOf IsValidRemoteObject)
        objectsGrid.FilterText = FilterTextState
        objectsGrid.MultiSelect = Me.TreeManager.AllowMultipleSelection
        objectsGrid.NoDataMessage = "No remote object found"

        ' Each change of filter text is written back to the shared state so it is restored next
        ' time.
        AddHandler objectsGrid.FilterValueChanged, Sub(sender, e)
                                                       Me.FilterTextState = objectsGrid.FilterText
                                                   End Sub

        AddHandler objectsGrid.SelectionChanged, Sub(sender, e) OnGridViewSelectionChanged(CType(sender, DataGridView))
        AddHandler objectsGrid.ObjectPropertyContainerDoubleClicked, Sub(sender, e) OnGridViewItemDoubleClicked(e.ObjectPropertyContainer)

        ' With horizontal orientation Panel1 is the top pane, holding the properties, and Panel2
        ' is the bottom pane, holding the grid.
        Dim splitter = New SplitContainer()
        splitter.Orientation = Orientation.Horizontal
        AddHandler splitter.SplitterMoved, Sub(sender, e)
                                               Me.SplitterDistanceState = splitter.SplitterDistance
                                           End Sub

        splitter.Panel1.Controls.Add(propertyContainerUI)
        splitter.Panel2.Controls.Add(objectsGrid)
        ' Fixing Panel1 keeps the property pane at its measured height when the container resizes,
        ' and IsSplitterFixed stops the user dragging the splitter.
        splitter.FixedPanel = FixedPanel.Panel1
        splitter.IsSplitterFixed = True

        propertyContainerUI.Dock = DockStyle.Fill
        objectsGrid.Dock = DockStyle.Fill
        ' An explicit large size is set before SplitterDistance, so the measured height fits
        ' inside the range the SplitContainer accepts.
        splitter.Size = New Size(1000, 1000)


        splitter.SplitterDistance = sz.Height

        ' Done after the property UI is placed in the splitter, so the scroll bars appear in the
        ' final layout.
        FixAutoScroll(propertyContainerUI)

        Return splitter
    End Function

    ''' <summary>
    '''     For some reasons, the autoscroll bar are not display in remote device. So we need to set first to false and after
    '''     to true
    ''' </summary>
    ''' <param name="ctrl">Control that need to be fixed</param>
    ''' <returns>True is the autoscroll is applied</returns>
    Private Function FixAutoScroll(ByVal ctrl As Control) As Boolean
        ' A depth-first search stops at the first scrollable control whose AutoScroll is on and
        ' toggles only that one. Controls with AutoScroll off are left alone and their children
        ' are searched.
        Dim scrollCtrl = TryCast(ctrl, ScrollableControl)
        If scrollCtrl IsNot Nothing AndAlso scrollCtrl.AutoScroll Then
            scrollCtrl.AutoScroll = False
            scrollCtrl.AutoScroll = True
            Return True
        End If

        ' The search returns True as soon as any subtree applied the toggle, so later siblings are
        ' not visited.
        For Each subCtrl As Object In ctrl.Controls
            If FixAutoScroll(subCtrl) Then Return True
        Next

        Return False
    End Function

    Private Sub OnGridViewSelectionChanged(grid As DataGridView)
        Dim objects = New List(Of BacnetIPRemoteDeviceObjectInfo)

        ' Rows are walked from the last index to the first, so the list is in reverse SelectedRows
        ' order. Hidden rows, such as filtered-out ones, are skipped. The tree manager receives an
        ' empty list when no visible row is selected.
        For i = grid.SelectedRows.Count - 1 To 0 Step -1
            Dim row = grid.SelectedRows.Item(i)
            If (row.Visible = False) Then
                Continue For
            End If
            objects.Add(CType(row.Tag, BacnetIPRemoteDeviceObjectInfo))
        Next

        CType(Me.TreeManager, BacnetIPDisplayableRemoteDeviceTreeManager).SetSelectedObjects(objects)
    End Sub

    ''' <summary>
    ''' The clicked object is not used; the tree manager is asked to add whatever is currently
    ''' selected.
    ''' </summary>
    Private Sub OnGridViewItemDoubleClicked(obj As BacnetIPRemoteDeviceObjectInfo)
        CType(Me.TreeManager, BacnetIPDisplayableRemoteDeviceTreeManager).RequestSelectionAdding()
    End Sub

    Private Function IsValidRemoteObject(obj As BacnetIPRemoteDeviceObjectInfo) As Boolean
        Return BacnetIPNetworkValueResource.IsValidRemoteObjectType(obj.ObjectType.Value)
    End Function

    ''' <summary>
    ''' Actions are matched by key and any unknown key does nothing.
    ''' </summary>
    Protected Sub OnActionInvoked(action As DisplayableObjectAction, obj As IDisplayableObject)
        Select Case action.Key
            Case "Expand"
                Expand()
            Case "Refresh"
                Refresh()
        End Select
    End Sub


#End Region

#Region "Remote Device Logic"

    Public Sub Expand()
        CType(Me.TreeManager, BacnetIPDisplayableRemoteDeviceTreeManager).Expand(Me)
    End Sub

    Public Sub Refresh()
        CType(Me.TreeManager, BacnetIPDisplayableRemoteDeviceTreeManager).Refresh(Me)
    End Sub

#End Region

#Region "Tri"

    Private ReadOnly Property Comparison As Comparison(Of IDisplayableObject) Implements IDisplayableObjectSortComparisonProvider.Comparison
        Get
            Return AddressOf CompareDisplayableObjects
        End Get
    End Property

    ''' <summary>
    ''' Returning 0 makes every pair compare equal, so children are not reordered while the tree
    ''' manager is in a batch update.
    ''' </summary>
    Private Function CompareDisplayableObjects(obj1 As IDisplayableObject, obj2 As IDisplayableObject) As Integer
        If Me.TreeManager.InBatchUpdate Then
            Return 0
        End If
        Return CompareDisplayableTreeNodeObjects(obj1, obj2)
    End Function

    Private Function CompareDisplayableTreeNodeObjects(obj1 As IDisplayableObject, obj2 As IDisplayableObject) As Integer
        ' Comparer.Default compares the display names as strings using the current culture.
        Return Comparer.[Default].Compare(obj1.DisplayName, obj2.DisplayName)
    End Function

#End Region


    ''' <summary>
    ''' A scan is started only when the node has no children yet, so later expansions reuse the
    ''' loaded objects. The event is never cancelled, so the expansion goes ahead.
    ''' </summary>
    Private Sub ISelfExpansionManageable_OnExpanding(sender As Object, e As CancelEventArgs) Implements ISelfExpansionManageable.OnExpanding
        If Me.DisplayableObjects.Count = 0 Then
            Expand()
        End If
    End Sub

    Private Sub ISelfExpansionManageable_OnExpanded(sender As Object, e As EventArgs) Implements ISelfExpansionManageable.OnExpanded

    End Sub

    Private Sub ISelfExpansionManageable_OnCollapsing(sender As Object, e As CancelEventArgs) Implements ISelfExpansionManageable.OnCollapsing

    End Sub

    ''' <summary>
    ''' After collapsing, the tree manager is asked to cancel any expansion still running for this
    ''' device.
    ''' </summary>
    Private Sub ISelfExpansionManageable_OnCollapsed(sender As Object, e As EventArgs) Implements ISelfExpansionManageable.OnCollapsed
        CType(Me.TreeManager, BacnetIPDisplayableRemoteDeviceTreeManager).CancelExpand(Me)
    End Sub
End Class
