' Draws drop feedback for a drag over an UltraTree as an Infragistics draw filter. The owner calls
' SetDropHighlightNode while the drag is over a node and ClearDropHighlight when it leaves or
' ends. Both methods store the node and the position, and raise Invalidate only when these change.
' The tree then asks GetPhasesToFilter about each element, and for the highlighted node's element
' DrawElement paints a line or a frame over the normal drawing.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree

Namespace Utils

    ''' <summary>
    ''' Shows where a dragged node will drop in an UltraTree: a line above or below the node under
    ''' the mouse, or the node highlighted when the drop goes onto it. The owner says which places a
    ''' node accepts through QueryStateAllowedForNode and repaints the tree on Invalidate.
    ''' </summary>
    Public Class TreeViewDrawFilter
        Implements IUIElementDrawFilter

        Public Class QueryStateAllowedForNodeEventArgs
            Inherits EventArgs

            Private m_Node As UltraTreeNode
            ''' <summary>
            ''' Every place is allowed by default, so a node keeps all drop places when no handler
            ''' narrows them.
            ''' </summary>
            Private m_StatesAllowed As DropLinePosition = DropLinePosition.All

            Public Sub New(ByVal node As UltraTreeNode)
                m_Node = node
            End Sub

            Public ReadOnly Property Node() As UltraTreeNode
                Get
                    Return m_Node
                End Get
            End Property

            Public Property StatesAllowed() As DropLinePosition
                Get
                    Return m_StatesAllowed
                End Get
                Set(ByVal value As DropLinePosition)
                    m_StatesAllowed = value
                End Set
            End Property
        End Class

        Private m_DropHighLightNode As UltraTreeNode
        Private m_DropLinePosition As DropLinePosition = DropLinePosition.None
        ''' <summary>
        ''' With the default of 0 the above zone is empty, so points inside a node drop onto it.
        ''' </summary>
        Private m_EdgeSensitivity As Integer

        Public Event Invalidate(ByVal sender As Object, ByVal e As EventArgs)
        Public Event QueryStateAllowedForNode(ByVal sender As Object, ByVal e As QueryStateAllowedForNodeEventArgs)

        Public ReadOnly Property DropHightLightNode() As UltraTreeNode
            Get
                Return m_DropHighLightNode
            End Get
        End Property

        Public ReadOnly Property DropLinePosition() As DropLinePosition
            Get
                Return m_DropLinePosition
            End Get
        End Property

        ''' <summary>
        ''' Height in pixels, from the node's top and bottom edges, where the drop goes above or below it.
        ''' </summary>
        Public Property EdgeSensitivity() As Integer
            Get
                Return m_EdgeSensitivity
            End Get
            Set(ByVal value As Integer)
                m_EdgeSensitivity = value
            End Set
        End Property

        ''' <summary>
        ''' Works out the drop place for the point (in tree coordinates) over the node, among the
        ''' places the owner allows for it.
        ''' </summary>
        Public Sub SetDropHighlightNode(ByVal node As UltraTreeNode, ByVal pointInTree As Point)
            Dim args As New QueryStateAllowedForNodeEventArgs(node)
            RaiseEvent QueryStateAllowedForNode(Me, args)
            ' The node must not be Nothing, since its Bounds is read here.
            Dim bounds As Rectangle = node.Bounds
            Dim position As DropLinePosition = DropLinePosition.None
            ' Example with EdgeSensitivity 4 and a node from Top 100 to Bottom 118: Y 102 gives
            ' AboveNode, Y 115 gives BelowNode (115 >= 114) and Y 110 gives OnNode. A disallowed
            ' edge place falls through to the next test, so Y 102 with only OnNode allowed still
            ' drops onto the node.
            If pointInTree.Y < bounds.Top + m_EdgeSensitivity AndAlso (args.StatesAllowed And DropLinePosition.AboveNode) <> 0 Then
                position = DropLinePosition.AboveNode
            ElseIf pointInTree.Y >= bounds.Bottom - m_EdgeSensitivity AndAlso (args.StatesAllowed And DropLinePosition.BelowNode) <> 0 Then
                position = DropLinePosition.BelowNode
            ElseIf (args.StatesAllowed And DropLinePosition.OnNode) <> 0 Then
                position = DropLinePosition.OnNode
            End If
            ' When no place is allowed, the highlight is cleared rather than kept on the node.
            Dim newNode As UltraTreeNode = If(position = DropLinePosition.None, Nothing, node)
            ' Drag-over is reported over and over; returning when nothing changed avoids
            ' repainting the tree each time.
            If newNode Is m_DropHighLightNode AndAlso position = m_DropLinePosition Then Return
            m_DropHighLightNode = newNode
            m_DropLinePosition = position
            RaiseEvent Invalidate(Me, EventArgs.Empty)
        End Sub

        Public Sub ClearDropHighlight()
            If m_DropHighLightNode Is Nothing AndAlso m_DropLinePosition = DropLinePosition.None Then Return
            m_DropHighLightNode = Nothing
            m_DropLinePosition = DropLinePosition.None
            RaiseEvent Invalidate(Me, EventArgs.Empty)
        End Sub

        Public Function GetPhasesToFilter(ByRef drawParams As UIElementDrawParams) As DrawPhase Implements IUIElementDrawFilter.GetPhasesToFilter
            ' Filtering only tree node elements, and only while a highlight exists, lets every
            ' other element draw without any call to DrawElement.
            If m_DropHighLightNode IsNot Nothing AndAlso TypeOf drawParams.Element Is TreeNodeUIElement Then
                Return DrawPhase.AfterDrawElement
            End If
            Return DrawPhase.None
        End Function

        Public Function DrawElement(ByVal drawPhase As DrawPhase, ByRef drawParams As UIElementDrawParams) As Boolean Implements IUIElementDrawFilter.DrawElement
            ' This runs for every node element, and only the highlighted node's element gets
            ' marks.
            If drawParams.Element.GetContext(GetType(UltraTreeNode)) IsNot m_DropHighLightNode Then Return False
            Dim rect As Rectangle = drawParams.Element.Rect
            Using pen As New Pen(SystemColors.ControlText, 2)
                Select Case m_DropLinePosition
                    Case DropLinePosition.AboveNode
                        ' The line sits one pixel inside the element so the 2-pixel pen stays
                        ' within the node's rectangle; the frame below is inset the same way.
                        drawParams.Graphics.DrawLine(pen, rect.Left, rect.Top + 1, rect.Right, rect.Top + 1)
                    Case DropLinePosition.BelowNode
                        drawParams.Graphics.DrawLine(pen, rect.Left, rect.Bottom - 1, rect.Right, rect.Bottom - 1)
                    Case DropLinePosition.OnNode
                        drawParams.Graphics.DrawRectangle(pen, rect.Left + 1, rect.Top + 1, rect.Width - 2, rect.Height - 2)
                End Select
            End Using
            ' The marks are added after the node's own drawing, which stays as it was.
            Return False
        End Function

    End Class

End Namespace
