Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree

''' <summary>
''' Creation filter for full-row-select trees with no lines. It shifts each node's child
''' elements right by one indent, and for root nodes it fills the freed space with an element
''' that acts as the expansion indicator.
''' </summary>
Public Class UltraTreeRootExpansionIndicatorPatcher : Implements IUIElementCreationFilter

#Region "Private Methods"
    Private Function ShouldPatchRootEpansionIndicator(ByVal tree As UltraTree) As Boolean
        Dim returnValue As Boolean = False

        If tree IsNot Nothing Then
            ' All three conditions are required. Any other tree configuration leaves the
            ' created elements untouched.
            returnValue = tree.FullRowSelect AndAlso Not tree.ShowLines AndAlso Not tree.ShowRootLines
        End If

        Return returnValue

    End Function

    Private Sub PatchRootEpansionIndicator(ByVal element As UIElement)
        ' grab the item that we're concern about
        Dim treeNodeElement As TreeNodeUIElement = TryCast(element, TreeNodeUIElement)
        Dim columnHeaderElement As ColumnHeaderAreaUIElement = TryCast(element, ColumnHeaderAreaUIElement)

        If treeNodeElement Is Nothing AndAlso columnHeaderElement Is Nothing Then Return
        Dim ultraNode As UltraTreeNode = If(treeNodeElement IsNot Nothing, treeNodeElement.Node, columnHeaderElement.Node)

        If ultraNode Is Nothing Then Return

        ' make sure we have a tree to get properties
        Dim ultraTree As UltraTree = ultraNode.Control
        If ultraTree Is Nothing OrElse Not ShouldPatchRootEpansionIndicator(ultraTree) Then Return

        Dim offsetAmount As Integer = ultraTree.IndentResolved


        ' first, offset all the children rect by the offset amount so they will not overlap to the
        ' next node that behind the parent node (We are reserving one indent width space for the
        ' expansion indicator of the parent node).
        For i As Integer = 0 To element.ChildElements.Count - 1
            Dim childElement As UIElement = element.ChildElements(i)
            Dim childRect As Rectangle = childElement.Rect
            childRect.Offset(offsetAmount, 0)
            ' Clip to the node's rect so shifted children near the right edge stay inside it.
            ' For example, with an indent of 16, a child at x 190 of a node ending at 200
            ' becomes 206 and is clipped away.
            childRect.Intersect(element.Rect)

            ' Elements already of the non-selectable type are only shifted, not recreated.
            If TypeOf childElement Is PreNodeAreaUIElement AndAlso TypeOf childElement IsNot NonSelectablePreNodeAreaUIElement Then
                ' need to alter the child element type to NonSelectablePreNodeAreaUIElement for the hit test
                ' on the expansion indicator to work so we do not have pre selection render effect and idle tooltip
                ' when mouse moving pon it. 
                element.ChildElements.Remove(childElement)
                childElement.Dispose()
                childElement = New NonSelectablePreNodeAreaUIElement(element) With { _
                    .Rect = childRect _
                }
                ' Removing and then inserting at the same index keeps the child count and
                ' order unchanged, so the index loop stays valid.
                element.ChildElements.Insert(i, childElement)
            Else
                childElement.Rect = childRect
            End If

        Next i

        ' if the parent node is the root level node, we will add it our custom element, which meant
        ' to be the expansion indicator for the root node
        If ultraNode.IsRootLevelNode Then
            ' make the rect of the custom element the same as the active element parent rect
            Dim customRect As Rectangle = element.Rect
            ' but the width is set to the indent width so it will not overlap with other cell
            customRect.Width = offsetAmount
            ' create the element and insert it at the appropriate position so it can get ahead of other cell element
            ' so the render will done before other cell element
            Dim customElement As UIElement = New NonSelectablePreNodeAreaUIElement(element) With { _
                .Rect = customRect _
            }
            ' Index 0 puts the indicator first among the children, and it is not shifted
            ' because the offset loop has already run.
            element.ChildElements.Insert(0, customElement)
        End If
    End Sub
#End Region

#Region "IUIElementCreationFilter Members"

    Private Function BeforeCreateChildElements(ByVal parent As UIElement) As Boolean Implements IUIElementCreationFilter.BeforeCreateChildElements
        ' Returning False keeps the default child creation; the patch works on its result
        ' afterwards.
        Return False
    End Function

    Private Sub AfterCreateChildElements(ByVal parent As UIElement) Implements IUIElementCreationFilter.AfterCreateChildElements
        PatchRootEpansionIndicator(parent)
    End Sub

#End Region

End Class
