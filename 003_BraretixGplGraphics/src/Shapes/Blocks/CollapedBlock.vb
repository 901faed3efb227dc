' A collapsed block stands in for a full block and shows it as a single port row. The constructor
' links the two shapes both ways through ReferencedBlock, shares the block's logic object, and
' records DeltaLocation, the offset between them. Whenever this shape's Location or Size changes,
' it asks the referenced block to update its bounds. UpdateBounds places this shape at the
' referenced block's location minus that offset. Disposing this shape also disposes the referenced
' block.
Imports System.ComponentModel
Imports Braretix.Gpl.Graphics.Edit
Imports Braretix.Gpl.Graphics.Shapes.Ports

Namespace Shapes.Blocks
    Public Class CollapedBlock
        Inherits Block

        Private m_CollapsibleBlock As Model.Shapes.Blocks.ICollapsibleBlock

        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property CollapsibleBlock As Model.Shapes.Blocks.ICollapsibleBlock
            Get
                Return m_CollapsibleBlock
            End Get
            Protected Set(ByVal value As Model.Shapes.Blocks.ICollapsibleBlock)
                m_CollapsibleBlock = value
            End Set
        End Property

        Public Sub New(ByVal block As Block, ByVal port As Shapes.Ports.Port, ByVal manager As GlobalManager, ByVal rounder As Integer)
            ' The rounder argument is capped at 2, so 5 becomes 2 while 1 stays 1.
            MyBase.New(block.GetBounds(), manager, Math.Min(2, rounder), Enums.ShapeTypes.CompressedBlock)
            Me.CollapsibleBlock = block.LogicObject
            ' An input port puts the shape at the port's own location. An output port keeps the
            ' current X but takes the port's Y. With neither, the shape sits just below the block
            ' header.
            If TypeOf (port) Is InputPort Then
                Me.Location = port.Location
                Me.InputPorts.Add(port)
            ElseIf TypeOf (port) Is OutputPort Then
                Me.Location = New Point(Me.Location.X, port.Location.Y)
                Me.OutputPorts.Add(port)
            Else
                Me.Location = block.Location + New Point(0, block.HeaderHeight)
            End If
            ' For example, a block at (100,50) with a header of 20 gives a location of (100,70)
            ' and a delta of (0,-20). The delta is taken before the location is snapped.
            Me.DeltaLocation = block.Location - Me.Location
            Me.HeaderHeight = 0
            Me.BottomHeight = 0
            Me.Location = manager.PointManager.GetSnapPoint(Me.Location)
            Me.Size = New Size(Me.Size.Width, manager.Size(Enums.Sizes.SinglePortBlock).Height)
            Me.UpdatePortLocation()
            Me.MinimumWidth = 48
            Me.ReferencedBlock = block
            Me.BackColor = block.BackColor
            ' The two-way link lets either shape reach the other. The property-change handler and
            ' Dispose both depend on it.
            block.ReferencedBlock = Me
            Me.ReferencedBlock = block
            Me.LogicObject = block.LogicObject
            Me.UpdateRegion()
        End Sub

        Public Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal paintSelectedContour As Boolean, ByVal paintShadow As Boolean, paintZoom As Boolean)
            MyBase.Paint(g, paintSelectedContour, paintShadow, paintZoom)
        End Sub

        Protected Overloads Overrides Sub PaintOnBody(ByVal g As System.Drawing.Graphics, paintZoom As Boolean)
            MyBase.PaintOnBody(g, paintZoom)
            If Not paintZoom Then
                g.DrawString(GetDisplayText(), GlobalManager.FormatManager.Font(Enums.Fonts.Normal), _
                        GlobalManager.ColorManager.Brush(Enums.Colors.ShapeFore), GetBounds(), GlobalManager.FormatManager.Format(Enums.Formats.SingleField))
            End If
        End Sub

        Private Function GetTextFormat(ByVal input As Model.Shapes.Blocks.IFormattedSingleInput) As String
            Dim format As String = input.TextFormat
            ' A format without the {0} placeholder would drop the value, so "{0}" is returned
            ' instead, and an empty format gets the same fallback.
            If String.IsNullOrEmpty(format) OrElse (Not format.Contains("{0}")) Then
                Return "{0}"
            End If
            Return format
        End Function

        Private Function GetDisplayText() As Object
            Return CollapsibleBlock.GetCollapsedPortText()
        End Function

        Public Overrides Sub UpdateBounds()
            ' With the referenced block at (100,50) and a delta of (0,-20), this gives (100,70).
            ' The width follows the referenced block and the height stays as it is. Location and
            ' Size are assigned only when they differ.
            Dim loc As Point = ReferencedBlock.Location - DeltaLocation
            Dim si As New Drawing.Size(ReferencedBlock.Size.Width, Me.Size.Height)
            If Not Me.Location.Equals(loc) Then Me.Location = loc
            If Not Me.Size.Equals(si) Then Me.Size = si
            Me.UpdatePortLocation()
        End Sub

        Private Sub CompressedBlock_InternalPropertyChanged(sender As Object, e As Model.PropertyChangedEventArgs) Handles MyBase.InternalPropertyChanged
            ' A move or resize of this shape makes the referenced block re-sync its bounds.
            ' Nothing is done once this shape is disposed.
            If (Me.ReferencedBlock IsNot Nothing) Then
                If Me.Disposed Then Exit Sub
                Select Case e.PropertyName
                    Case "Location", "Size"
                        Me.ReferencedBlock.UpdateBounds()
                End Select
            End If
        End Sub

        Public Overrides Sub Dispose()
            MyBase.Dispose()
            ' The Disposed check keeps a referenced block that is already disposed from being
            ' disposed again.
            If (Me.ReferencedBlock IsNot Nothing) AndAlso (Not Me.ReferencedBlock.Disposed) Then Me.ReferencedBlock.Dispose()
        End Sub

        Public Sub Update()
            Me.ReferencedBlock.Manual = True
            Me.UpdatePorts(Me.LogicObject, Me.GlobalManager)
            Me.ReferencedBlock.Manual = False
        End Sub

        Protected Overrides Sub UpdatePorts(ByVal block As Model.Shapes.Blocks.Block, ByVal gManager As GlobalManager)
            ' Both port lists are cleared first. If the referenced block reports no collapsed
            ' port, the shape is left with no ports and its position unchanged.
            Me.InputPorts.Clear()
            Me.OutputPorts.Clear()
            Dim p As Shapes.Ports.Port = Me.GetCollapedPort
            If p Is Nothing Then Exit Sub
            ' Outside manual mode, the shape is re-snapped below the referenced block's header and
            ' sized to that block's width and the single-port height.
            If Not Me.Manual Then
                Me.Location = Me.GlobalManager.PointManager.GetSnapPoint(Me.ReferencedBlock.Location + New Point(0, Me.ReferencedBlock.HeaderHeight))
                Me.Size = New Drawing.Size(Me.ReferencedBlock.Size.Width, Me.GlobalManager.Size(Enums.Sizes.SinglePortBlock).Height)
            End If
            If TypeOf (p) Is InputPort Then
                Me.InputPorts.Add(p)
            ElseIf TypeOf (p) Is OutputPort Then
                Me.OutputPorts.Add(p)
            End If
            Me.UpdatePortLocation()
            Me.UpdateRegion()
            ' The delta is recomputed after repositioning so that UpdateBounds keeps the new
            ' offset.
            Me.DeltaLocation = Me.ReferencedBlock.Location - Me.Location
        End Sub

        Public Overrides Function GetCollapedPort() As Shapes.Ports.Port
            ' The collapsed port always comes from the referenced block.
            Return Me.ReferencedBlock.GetCollapedPort
        End Function

    End Class

End Namespace
