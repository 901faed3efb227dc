Imports System.ComponentModel
Imports Braretix.Gpl.Graphics.Edit
Imports Braretix.Gpl.Graphics.Shapes.Ports
Imports Braretix.Gpl.Graphics.Utils

Namespace Shapes.Blocks
Public Class CollapsedBlock
    Inherits Block

    ''' <summary>
    ''' Model-side view of the block, cast from the original block's LogicObject; it supplies the
    ''' text drawn on the collapsed body.
    ''' </summary>
    Private m_CollapsibleBlock As Model.Shapes.Blocks.ICollapsibleBlock

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property CollapsibleBlock As Model.Shapes.Blocks.ICollapsibleBlock
        Get
            Return m_CollapsibleBlock
        End Get
        Protected Set(value As Model.Shapes.Blocks.ICollapsibleBlock)
            m_CollapsibleBlock = value
        End Set
    End Property

    Public Sub New(block As Block,
                   port As Port,
                   manager As GlobalManager,
                   rounder As Integer)
        ' Starts from the original block's bounds with rounding capped at 2, so the width matches
        ' the original and only the height is shrunk later.
        MyBase.New(block.GetBounds(), manager, Math.Min(2, rounder), Enums.ShapeTypes.CompressedBlock)
        CollapsibleBlock = CType(block.LogicObject, Model.Shapes.Blocks.ICollapsibleBlock)

        If TypeOf port Is InputPort Then
            Location = port.Location
            InputPorts.Add(port)
        ElseIf TypeOf port Is OutputPort Then
            Location = New Drawing.Point(Location.X, port.Location.Y)
            OutputPorts.Add(port)
        Else
            Location = block.Location + CType(New Drawing.Point(0, block.HeaderHeight), Drawing.Size)
        End If

        ' The offset is taken before snapping: with the original at (100,50), a header of 20 and
        ' no port, Location is (100,70) and DeltaLocation is (0,-20), so UpdateBounds later
        ' computes (100,50)-(0,-20) = (100,70).
        DeltaLocation = block.Location - CType(Location, Drawing.Size)
        HeaderHeight = 0
        BottomHeight = 0
        Location = manager.PointManager.GetSnapPoint(Location)
        Size = New Drawing.Size(Size.Width, manager.Size(Enums.Sizes.SinglePortBlock).Height)
        UpdatePortLocation()
        MinimumWidth = 48
        ReferencedBlock = block
        BackColor = block.BackColor
        block.ReferencedBlock = Me
        ReferencedBlock = block
        LogicObject = block.LogicObject
        UpdateRegion()
    End Sub

    Public Overrides Sub Paint(g As Drawing.Graphics, paintSelectedContour As Boolean, paintShadow As Boolean, paintZoom As Boolean)
        MyBase.Paint(g, paintSelectedContour, paintShadow, paintZoom)
    End Sub

    Protected Overrides Sub PaintOnBody(g As Drawing.Graphics, paintZoom As Boolean)
        MyBase.PaintOnBody(g, paintZoom)

        If Not paintZoom Then
            g.DrawString(CStr(GetDisplayText()),
                         GlobalManager.FormatManager.Font(Enums.Fonts.Normal),
                         GlobalManager.ColorManager.Brush(Enums.Colors.ShapeFore),
                         GetBounds(),
                         GlobalManager.FormatManager(Enums.Formats.SingleField))
        End If
    End Sub

    Private Function GetTextFormat(input As Model.Shapes.Blocks.IFormattedSingleInput) As String
        Dim format As String = input.TextFormat

        If String.IsNullOrEmpty(format) OrElse
           Not format.Contains("{0}") Then

            Return "{0}"
        Else
            Return format
        End If
    End Function

    Private Function GetDisplayText() As Object
        Return CollapsibleBlock.GetCollapsedPortText()
    End Function

    ''' <summary>
    ''' Position is the original's Location minus DeltaLocation and the width is the original's
    ''' width, while the collapsed row height is kept; ports are laid out again after either change.
    ''' </summary>
    Public Overrides Sub UpdateBounds()
        Dim newLocation As Drawing.Point = ReferencedBlock.Location - CType(DeltaLocation, Drawing.Size)
        Dim newSize As Drawing.Size = New Drawing.Size(ReferencedBlock.Size.Width, Size.Height)

        If Not Location.Equals(newLocation) Then
            Location = newLocation
        End If

        If Not Size.Equals(newSize) Then
            Size = newSize
        End If

        UpdatePortLocation()
    End Sub

    ''' <summary>
    ''' Only Location and Size changes are forwarded. The original updates its bounds before the
    ''' change is re-raised, and nothing happens before a block is linked or once this shape is
    ''' disposed.
    ''' </summary>
    Private Sub CompressedBlock_InternalPropertyChanged(sender As Object, e As Model.PropertyChangedEventArgs) Handles Me.InternalPropertyChanged
        If ReferencedBlock IsNot Nothing AndAlso Not Disposed Then
            Dim propertyName As String = e.PropertyName

            If propertyName = "Location" OrElse propertyName = "Size" Then
                ReferencedBlock.UpdateBounds()
                OnPropertyChanged(Me, e)
            End If
        End If
    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()

        ' The Disposed check keeps an original that is already disposed from being disposed a
        ' second time.
        If ReferencedBlock IsNot Nothing AndAlso Not ReferencedBlock.Disposed Then
            ReferencedBlock.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Marks the original as Manual only for the duration of the port rebuild.
    ''' </summary>
    Public Sub Update()
        ReferencedBlock.Manual = True
        UpdatePorts(CType(LogicObject, Model.Shapes.Blocks.Block), GlobalManager)
        ReferencedBlock.Manual = False
    End Sub

    ''' <summary>
    ''' Both port lists are emptied first; if the original has no collapsed port, they stay empty
    ''' and the position and size are left unchanged.
    ''' </summary>
    Protected Overrides Sub UpdatePorts(block As Model.Shapes.Blocks.Block, gManager As GlobalManager)
        Me.InputPorts.Clear()
        Me.OutputPorts.Clear()

        Dim collapsedPort As Port = GetCollapsedPort()

        If collapsedPort IsNot Nothing Then
            If Not Manual Then
                Location = GlobalManager.PointManager.GetSnapPoint(ReferencedBlock.Location + CType(New Drawing.Point(0, ReferencedBlock.HeaderHeight), Drawing.Size))
                Size = New Drawing.Size(ReferencedBlock.Size.Width, GlobalManager.Size(Enums.Sizes.SinglePortBlock).Height)
            End If

            If TypeOf collapsedPort Is InputPort Then
                InputPorts.Add(collapsedPort)
            ElseIf TypeOf collapsedPort Is OutputPort Then
                OutputPorts.Add(collapsedPort)
            End If

            UpdatePortLocation()
            UpdateRegion()
            ' DeltaLocation is recomputed after any repositioning so that UpdateBounds keeps the
            ' new offset.
            DeltaLocation = ReferencedBlock.Location - CType(Location, Drawing.Size)
        End If
    End Sub

    Public Overrides Function GetCollapsedPort() As Port
        Return ReferencedBlock.GetCollapsedPort()
    End Function

    Public Overrides Sub Refresh()
        Update()
    End Sub
End Class
End Namespace
