' Groups remote device objects under a fixed display name that cannot be renamed. Children are
' sorted by ObjectInstance when they are remote device objects and by display name otherwise.
' While the tree manager is in a batch update every pair compares equal, so nothing is reordered.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Collections

Public Class BacnetIPDisplayableRemoteDeviceObjectType
    Inherits DisplayableObjectGroup
    Implements IDisplayableObjectSortComparisonProvider

    ''' <summary>
    ''' Always False, and the setter discards any value.
    ''' </summary>
    Public Overrides Property AllowRename As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Public Sub New(parent As IDisplayableObject, displayName As String)
        MyBase.New(parent, displayName)
    End Sub

#Region "Tri"

    Private ReadOnly Property Comparison As Comparison(Of IDisplayableObject) Implements IDisplayableObjectSortComparisonProvider.Comparison
        Get
            Return AddressOf CompareDisplayableObjects
        End Get
    End Property

    Private Function CompareDisplayableObjects(obj1 As IDisplayableObject, obj2 As IDisplayableObject) As Integer
        If Me.TreeManager.InBatchUpdate Then
            Return 0
        End If
        Return CompareDisplayableTreeNodeObjects(obj1, obj2)
    End Function

    Private Function CompareDisplayableTreeNodeObjects(obj1 As IDisplayableObject, obj2 As IDisplayableObject) As Integer
        ' The type test is made on obj1 only, and obj2 is cast to the same node type.
        If TypeOf obj1 Is BacnetIPDisplayableRemoteDeviceObject Then

            Dim obj1RemoteObject = DirectCast(DirectCast(obj1, BacnetIPDisplayableRemoteDeviceObject).Container, BacnetIPRemoteDeviceObjectInfo)
            Dim obj2RemoteObject = DirectCast(DirectCast(obj2, BacnetIPDisplayableRemoteDeviceObject).Container, BacnetIPRemoteDeviceObjectInfo)

            ' Sorting by instance number puts 2 before 10, where sorting their names as text would
            ' not.
            Return Comparer.[Default].Compare(obj1RemoteObject.ObjectInstance.Value, obj2RemoteObject.ObjectInstance.Value)
        End If

        Return Comparer.[Default].Compare(obj1.DisplayName, obj2.DisplayName)
    End Function

#End Region

End Class
