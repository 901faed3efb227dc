' Builds the popup-menu item for a CustomStateButtonTool, with a check box placed over the item.
' Releasing the mouse anywhere on the item, or clicking the box, cycles the tool's Checked value
' and then raises the tool's click. On each layout pass, PositionChildElements reads the tool from
' the element context and creates a new check box from its current state. After each toggle, the
' children are marked dirty so the next layout shows the new value.
Imports Braretix.Win.Controls
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars

Namespace CustomTools
    Public Class CustomPopupMenuItemUIElement
        Inherits PopupMenuItemUIElement

        Public Sub New(ByVal parent As UIElement, ByVal menuItemContext As Object)
            MyBase.New(parent, menuItemContext)

        End Sub

#Region "Position elements"
        Protected Overrides Sub PositionChildElements()
            MyBase.PositionChildElements()
            ' The context is cast to CustomStateButtonTool. This holds when the element comes from
            ' that tool's GetMenuUIElement.
            Dim tool As CustomStateButtonTool = CType(GetContext(GetType(CustomStateButtonTool), False), CustomStateButtonTool)

            Dim checkBoxElement As New CheckBoxUIElement(Me)
            checkBoxElement.CheckState = tool.Checked
            Dim bounds As Rectangle = Me.Rect
            ' Shifting the rectangle right by 10 and then clipping it to the item trims the item's
            ' left 10 pixels. For example, an item at X=0 with width 200 gives a box at X=10 with
            ' width 190.
            bounds.Offset(10, 0)
            bounds.Intersect(Me.Rect)
            checkBoxElement.Rect = bounds

            AddHandler checkBoxElement.ElementClick, AddressOf HandleCheckBoxClicks
            ' Index 0 places the box ahead of the child elements the base class has just
            ' positioned.
            Me.ChildElements.Insert(0, checkBoxElement)
        End Sub
#End Region

#Region "When mouse is on the elements"
        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            ' The base mouse-down handling is skipped entirely, and the toggle happens on mouse-up
            ' instead.
            Return False
        End Function

        Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean
            ManageContextCheckStateStates()
            Return False
        End Function

        Private Sub HandleCheckBoxClicks(ByVal sender As Object, ByVal e As UIElementEventArgs)
            ManageContextCheckStateStates()
        End Sub

        Private Sub ManageContextCheckStateStates()
            Dim tool As CustomStateButtonTool = CType(GetContext(GetType(CustomStateButtonTool), False), CustomStateButtonTool)

            ' A disabled tool ignores the click completely: its state does not change, nothing is
            ' redrawn, and no tool click is raised.
            If tool.SharedProps.Enabled = True Then
                ' The cycle is Checked→Unchecked, Indeterminate→Unchecked, Unchecked→Checked, so a
                ' click never produces Indeterminate.
                If tool.Checked = CheckState.Checked Then
                    tool.Checked = CheckState.Unchecked
                ElseIf tool.Checked = CheckState.Indeterminate Then
                    tool.Checked = CheckState.Unchecked
                Else
                    tool.Checked = CheckState.Checked
                End If

                ' Dirtying the children makes PositionChildElements run again, which rebuilds the
                ' check box with the new state before the tool's click handlers run.
                Me.DirtyChildElements(True)
                tool.OnToolClick()
            End If
        End Sub
#End Region
    End Class
End Namespace
