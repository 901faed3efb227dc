' Groups tree objects under a display name and supplies the sort comparison used for its children.
' Children are ordered by DisplayName with the default comparer, and the order is reversed when
' the resource manager's sort order is descending. While the tree manager is in a batch update,
' every pair compares as equal.
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win.ObjectTree

Namespace UIPlatforms.IP.NLight
    Public Class NLightDisplayableDeviceModelGroup
        Inherits DisplayableObjectGroup
        Implements IDisplayableObjectSortComparisonProvider

        ' In the tree manager, disable sorting during "InBatchUpdate"
        Public Sub New(parent As IDisplayableObject, displayName As String)
            MyBase.New(parent, displayName)
        End Sub
        Private ReadOnly Property IDisplayableTreeNodeSortComparisonProvider_Comparison As Comparison(Of IDisplayableObject) Implements IDisplayableObjectSortComparisonProvider.Comparison
            Get
                Return AddressOf CompareDisplayableObjects
            End Get
        End Property
        Private Function CompareDisplayableObjects(obj1 As IDisplayableObject, obj2 As IDisplayableObject) As Integer
            ' Returning 0 during a batch update treats all children as equal, so sorting does not
            ' reorder them while many changes are applied.
            If TreeManager.InBatchUpdate Then
                Return 0
            Else
                Return CompareDisplayableTreeNodeObjects(obj1, obj2)
            End If
        End Function
        Private Function CompareDisplayableTreeNodeObjects(obj1 As IDisplayableObject, obj2 As IDisplayableObject) As Integer
            ' For strings, Comparer.Default uses a culture-sensitive comparison; for example, "A"
            ' against "B" gives a negative result.
            Dim result As Integer = System.Collections.Comparer.Default.Compare(obj1.DisplayName, obj2.DisplayName)
            ' The tree manager must be a DisplayableResourceManager here. When descending, the
            ' sign flips, so "A" against "B" becomes positive.
            If DirectCast(TreeManager, DisplayableResourceManager).SortOrder = SortOrder.Descending Then
                result *= -1
            End If

            Return result
        End Function

    End Class
End Namespace
