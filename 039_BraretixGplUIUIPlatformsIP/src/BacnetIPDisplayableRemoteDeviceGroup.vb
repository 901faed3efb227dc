' Shows a folder node whose children mirror the group's RemoteDevices list. The list's Inserted
' and Removed events add and remove child nodes; handlers are attached in the constructor and
' detached in Dispose. The detail view is a grid of devices that sorts IP addresses numerically,
' and double-clicking a row expands and selects the matching node. An inserted device whose
' instance number equals the tree manager's InitialDeviceInstanceSelection is scanned and selected
' at once.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Network.Win.Runtime
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Public Class BacnetIPDisplayableRemoteDeviceGroup
    Inherits PropertyContainerDisplayableObject
    Implements IDisplayableObjectSortComparisonProvider

    Private m_RemoteDevices As BacnetIPRemoteDeviceGroupInfo


#Region "Constructor"

    Public Sub New(parent As IDisplayableObject, container As IObjectPropertyContainer)
        MyBase.New(parent, container, False)

        ' The container must be a BacnetIPRemoteDeviceGroupInfo; the cast result is kept so
        ' Dispose can detach from the same list.
        m_RemoteDevices = DirectCast(container, BacnetIPRemoteDeviceGroupInfo)
        AddHandler m_RemoteDevices.RemoteDevices.Value.Inserted, AddressOf OnInserted
        AddHandler m_RemoteDevices.RemoteDevices.Value.Removed, AddressOf OnRemoved
    End Sub

    Public Overrides Sub Dispose()
        ' Removing both handlers stops the device list from calling into this node after it is
        ' disposed.
        RemoveHandler m_RemoteDevices.RemoteDevices.Value.Inserted, AddressOf OnInserted
        RemoveHandler m_RemoteDevices.RemoteDevices.Value.Removed, AddressOf OnRemoved
        MyBase.Dispose()
    End Sub

#End Region

#Region "DisplayControl"
    Public Overrides Function GetDisplayControl() As Control
        Dim grid = New ObjectPropertyContainerSelector(Of BacnetIPRemoteDeviceInfo)(DirectCast(Me.Container, BacnetIPRemoteDeviceGroupInfo).RemoteDevices.Value)
        grid.NoDataMessage = "No remote device found"
        ' The grid's default sort for the "IPAddress" column is replaced by CompareIPAddress.
        grid.RegisterPropertySorter("IPAddress", AddressOf CompareIPAddress)
        AddHandler grid.ObjectPropertyContainerDoubleClicked, AddressOf OnObjectPropertyContainerDoubleClicked
        SetCurrentDisplayControl(grid)
        Return grid
    End Function

    Private Sub CompareIPAddress(e As DataGridViewSortCompareEventArgs)
        'Should contains the IP ex:192.168.2.2
        Dim ip1 As String() = e.CellValue1.ToString().Split("."c)
        Dim ip2 As String() = e.CellValue2.ToString().Split("."c)

        ' Only values that split into exactly four parts on both sides take the numeric path.
        If (ip1.Length = 4 AndAlso ip1.Length = ip2.Length) Then
            Dim ip1Padded = String.Format("{0:X2}{1:X2}{2:X2}{3:X2}", CInt(ip1(0)), CInt(ip1(1)), CInt(ip1(2)), CInt(ip1(3)))
            Dim ip2Padded = String.Format("{0:X2}{1:X2}{2:X2}{3:X2}", CInt(ip2(0)), CInt(ip2(1)), CInt(ip2(2)), CInt(ip2(3)))

            e.SortResult = String.Compare(ip1Padded, ip2Padded)
        Else
            ' Any other value falls back to a plain string comparison of the two cell values.
            e.SortResult = String.Compare(CStr(e.CellValue1), CStr(e.CellValue2))
        End If

        ' Setting Handled makes the grid use SortResult instead of its own comparison.
        e.Handled = True
    End Sub


#End Region

    ''' <summary>
    '''     Propose l'image ayant un folder
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function InternalGetImage() As Image
        ' The group always shows the "Folder" resource image.
        Return ResourceImageManager.GetResourceImage("Folder")
    End Function

#Region "Remote Devices (add/remove)"

    Private Sub OnInserted(sender As Object, e As PowerListEventArgs(Of BacnetIPRemoteDeviceInfo))
        ' Each inserted device info gets its own child node with this group as parent.
        Dim remoteDevice = New BacnetIPDisplayableRemoteDevice(Me, e.Element)
        Me.DisplayableObjects.Add(remoteDevice)

        Dim tm = CType(Me.TreeManager, BacnetIPDisplayableRemoteDeviceTreeManager)

        ' Suite à l'ajout d'une remote dans la grid, on compare avec l'instance qui doit être automatiquement scanné
        If tm.InitialDeviceInstanceSelection >= 0 AndAlso tm.InitialDeviceInstanceSelection = e.Element.InstanceNumber.Value Then
            ' Reached only when InitialDeviceInstanceSelection is not negative and equals the
            ' device's instance number. Scanning is started before the node is selected.
            remoteDevice.Expand()
            tm.RequestSelection(remoteDevice)
        End If
    End Sub

    Private Sub OnRemoved(sender As Object, e As PowerListEventArgs(Of BacnetIPRemoteDeviceInfo))
        ' The node is found by reference identity of its container with the removed element.
        Dim remoteDevice = Me.TreeManager.FindObject(Of BacnetIPDisplayableRemoteDevice)(Function(obj) obj.Container Is e.Element)
        Me.DisplayableObjects.Remove(remoteDevice)
    End Sub

#End Region

    Private Sub OnObjectPropertyContainerDoubleClicked(sender As Object, e As ObjectPropertyContainerDoubleClickedEventArgs(Of BacnetIPRemoteDeviceInfo))
        Dim objectToFind = Me.TreeManager.FindObject(Of BacnetIPDisplayableRemoteDevice)(Function(objToFind) objToFind.Container Is e.ObjectPropertyContainer)
        If objectToFind IsNot Nothing Then
            ' A scan starts only when the node has no children yet, and the node is selected
            ' either way.
            If objectToFind.DisplayableObjects.Count = 0 Then
                objectToFind.Expand()
            End If
            Me.TreeManager.RequestSelection(objectToFind)
        End If
    End Sub

    Private ReadOnly Property Comparison As Comparison(Of IDisplayableObject) Implements IDisplayableObjectSortComparisonProvider.Comparison
        Get
            Return AddressOf CompareDisplayableObjects
        End Get
    End Property

    Private Function CompareDisplayableObjects(obj1 As IDisplayableObject, obj2 As IDisplayableObject) As Integer
        ' Returning 0 makes every pair compare equal, so children are not reordered while the tree
        ' manager is in a batch update.
        If Me.TreeManager.InBatchUpdate Then
            Return 0
        End If
        Return CompareDisplayableTreeNodeObjects(obj1, obj2)
    End Function

    Private Function CompareDisplayableTreeNodeObjects(obj1 As IDisplayableObject, obj2 As IDisplayableObject) As Integer
        Return Comparer.[Default].Compare(obj1.DisplayName, obj2.DisplayName)
    End Function

End Class
