' Models one block on an editing surface as a polygon outline. The outline starts as a rounded
' rectangle from PointManager, may be reshaped into a flag or tag form, and is stored in m_Points
' alongside a GDI+ Region for exact hit tests and a cached bounding rectangle. Moves and resizes
' rewrite the polygon, then UpdateRegion rebuilds the region and the bounds, and the new location
' or size is copied to the linked model shape. Painting runs Paint, then PaintBackground,
' PaintOnBody and PaintContour, on contour paths offset from the outline by the selection border
' size. Shapes whose bottom and top edges touch are linked as neighbors, so a stack can be
' measured as one rectangle and reordered through the GlobalManager, which also supplies snapping,
' colors, sizes and the shape list.
Imports System.Drawing.Drawing2D
Imports Braretix.Gpl.Graphics.Edit.Enums
Imports Braretix.Gpl.Graphics.Edit
Imports Braretix.Gpl.Graphics.Edit.Links.Regions
Imports Braretix.Gpl.Graphics.Edit.Mouse
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Graphics.Edit.Formats
Imports Braretix.Gpl.Graphics.Utils
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Shared.Runtime

Namespace Shapes
Public Class Shape
    Implements System.IDisposable

    ''' <summary>
    ''' Shared counter that each constructor increments and then copies into m_Index, so indexes
    ''' start at 1 and grow in creation order.
    ''' </summary>
    Private Shared Count As Long = 0

    ''' <summary>
    ''' Raised for Name and Rounder changes and for whatever subclasses pass to OnPropertyChanged.
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
    ''' <summary>
    ''' Raised by Move with "Location" and by Resize with "Size"; only this class and subclasses can
    ''' handle it.
    ''' </summary>
    Protected Event InternalPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
    ''' <summary>
    ''' Defaults copied into m_MinimumWidth and m_MinimumHeight; GetModifiedRectangle clamps resizes
    ''' against those instance values, not against these constants.
    ''' </summary>
    Protected Const MinWidth As Integer = 48
    Protected Const MinHeight As Integer = 12
    ' If you want to change this value, do not forget to change for all classes
    Protected Const MinimumSize As Integer = 4
    Friend Const MoveRectangleHandleSize As Integer = 6
    ''' <summary>
    ''' Horizontal depth in pixels of the point or notch added by the flag and tag forms;
    ''' GetClientArea subtracts it again and AdjustSelectContour scales it for the selection
    ''' outline.
    ''' </summary>
    Public Const TagWidth As Integer = 9
    ''' <summary>
    ''' Shared by every instance: the BackColorStyle property reads and writes this one field, so
    ''' setting it on any shape changes the fill style of all shapes that do not override the
    ''' property.
    ''' </summary>
    Friend Shared m_BackColorStyle As BackColorStyle = BackColorStyle.Gradient

    Protected Property Logger As NLog.Logger = NLog.LogManager.GetLogger(LoggerNameProvider.Shape)
    ''' <summary>
    ''' One connection-region collection per side, reached through Regions(Sides); both constructors
    ''' fill all four slots, and Dispose clears them and then drops the array.
    ''' </summary>
    Private m_Regions() As RegionCollection = New RegionCollection(3) {}
    Private m_OutputRegionCollection As RegionCollection = New RegionCollection(False)
    Private m_InputRegionCollection As RegionCollection = New RegionCollection(False)
    Private WithEvents m_ShapeLink As Model.Shapes.Shape
    ''' <summary>
    ''' Outline polygon split into corner groups; the geometry helpers read location and size from
    ''' fixed indexes of it, and every change must be followed by UpdateRegion so m_Region and
    ''' m_Bounds match it.
    ''' </summary>
    Private m_Points As PointF()
    ''' <summary>
    ''' Copy of m_Points grown or shrunk by GetContourPath for the most recent contour built.
    ''' </summary>
    Private m_PointsZoomed As PointF()
    ''' <summary>
    ''' Hit-test region built from m_Points; UpdateRegion replaces it and disposes the previous one.
    ''' </summary>
    Private m_Region As System.Drawing.Region
    Private m_Selected As Boolean
    Private m_PointFrom As PointF
    Private m_TypeIndex As ShapeTypes
    Private m_Rounder As Integer
    Private m_Index As Long
    ''' <summary>
    ''' Set by the model-shape constructor when snapping moved the shape away from the model's
    ''' stored location; LocationUpdate writes the location back and clears it.
    ''' </summary>
    Private m_LocationNeedUpdate As Boolean = False
    Private m_LocationUpdate As Point
    Private m_HeaderHeight As Integer
    Private m_BottomHeight As Integer
    Private m_MinimumWidth As Integer = MinWidth
    Private m_MinimumHeight As Integer = MinHeight
    Private m_GlobalManager As GlobalManager
    Private m_IsMouseTouched As Boolean = False
    Private m_BackColor As Color
    Private m_LogicObject As Object = Nothing
    Private m_SelectedMaster As Boolean = False
    ''' <summary>
    ''' Polygon as it was before the last Move or Polygon assignment; it lets GetOccupiedRegion and
    ''' IntersectWithOldBounds cover the vacated area until Paint sets it back to Nothing.
    ''' </summary>
    Private m_PointsOld As PointF()
    Private m_Disposed As Boolean
    Private m_GradientColor As Color = System.Drawing.Color.White
    ''' <summary>
    ''' Decided once from the type in the model-shape constructor; the rectangle constructor leaves
    ''' it False, so PaintBackground asks m_ShapeLink for a logo only on shapes built with a model.
    ''' </summary>
    Private m_AllowPaintingLogo As Boolean
    ''' <summary>
    ''' Marks a shape already merged into a stack union by GetBoundsIncludedNeighbors or FillBounds,
    ''' so FillBoundsIncludedNeighbors adds each stack once; nothing in this class sets it back to
    ''' False.
    ''' </summary>
    Private m_Checked As Boolean = False
    ''' <summary>
    ''' TopShapes holds shapes whose bottom edge touches this shape's top, BottomShapes those whose
    ''' top touches its bottom; each link is stored on both shapes, and FreeNeighborship removes
    ''' both sides.
    ''' </summary>
    Private m_TopShapes As New List(Of Shape)
    Private m_BottomShapes As New List(Of Shape)
    Private m_UpdatingOrder As Boolean = False
    Private m_VerticallyResizable As Boolean = False
    ''' <summary>
    ''' Handler helper bound to this shape; AddHandlersPath and IsMoveHandleTouched both go through
    ''' it.
    ''' </summary>
    Private m_ShapeHandlers As New ShapeHandlers(Me)
    ''' <summary>
    ''' Cached bounds, refreshed by GetBounds and UpdateRegion; Bounds, Width, Height, Bottom and
    ''' Right read this cache instead of recomputing it from the polygon.
    ''' </summary>
    Private m_Bounds As Rectangle
    ''' <summary>
    ''' Set by the overridable GetShapeForm in both constructors before the first GetPolygon call,
    ''' because GetPolygon and AdjustSelectContour branch on it.
    ''' </summary>
    Protected m_ShapeForm As ShapeForm = ShapeForm.Rectangle
    Friend ReadOnly Property ShapeForm As ShapeForm
        Get
            Return m_ShapeForm
        End Get
    End Property

    Protected ReadOnly Property ShapeHandlers As ShapeHandlers
        Get
            Return m_ShapeHandlers
        End Get
    End Property
   
    ''' <summary>
    ''' Returns whether the shape is vertically resizable or not.  Note that this is
    ''' different than WordIsBreak which pertain to custom resizing.
    ''' </summary>
    ''' <value></value>
    ''' <returns>True if the shape can be stretch on the Y axis</returns>
    ''' <remarks></remarks>
    Public Overridable Property VerticallyResizable As Boolean
        Get
            Return m_VerticallyResizable
        End Get
        Protected Set(value As Boolean)
            m_VerticallyResizable = value
        End Set
    End Property


    ''' <summary>
    ''' Get or set if the shape is reordering
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UpdatingOrder() As Boolean
        Get
            Return m_UpdatingOrder
        End Get
        Set(ByVal value As Boolean)
            ' Each assignment of True registers the shape again with
            ' GlobalManager.AddUpdatingOrderShapes; assigning False only clears the flag.
            m_UpdatingOrder = value
            If value Then
                If Logger.IsTraceEnabled Then
                    Logger.Trace("Shape {0} (Index {1}) UpdatingOrder changed to True.", Name, Index)
                End If
                GlobalManager.AddUpdatingOrderShapes(Me)
            End If
        End Set
    End Property

    Public ReadOnly Property TopShapes() As List(Of Shape)
        Get
            Return m_TopShapes
        End Get
    End Property

    Public ReadOnly Property BottomShapes() As List(Of Shape)
        Get
            Return m_BottomShapes
        End Get
    End Property

    Public Property Checked() As Boolean
        Get
            Return m_Checked
        End Get
        Set(ByVal value As Boolean)
            m_Checked = value
        End Set
    End Property


    Public Overridable Property BackColorStyle() As BackColorStyle
        Get
            Return m_BackColorStyle
        End Get
        Set(ByVal value As BackColorStyle)
            m_BackColorStyle = value
        End Set
    End Property

    ''' <summary>
    ''' When the shape has a backcolorstyle in gradient, it gives the gradientcolor
    ''' Else it gives the same color
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Property GradientColor() As Color
        Get
            Return m_GradientColor
        End Get
        Set(ByVal value As Color)
            m_GradientColor = value
        End Set
    End Property


#Region "Dispose"
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public ReadOnly Property Disposed() As Boolean
        Get
            Return m_Disposed
        End Get
    End Property

#End Region

#Region "Draw"

    Default Protected ReadOnly Property [Color](ByVal index As Colors) As Color
        Get
            ' Default indexer: Me(Colors.X) returns the color the GlobalManager holds for that
            ' entry.
            Return GlobalManager(index)
        End Get
    End Property

    Protected ReadOnly Property Pen(ByVal index As Color) As Pen
        Get
            ' Pens and brushes come from the ColorManager and are not disposed in this class, so
            ' PaintSelectedContour puts back any width it changes.
            Return GlobalManager.ColorManager.Pen(index)
        End Get
    End Property

    Protected ReadOnly Property Brush(ByVal index As Color) As Brush
        Get
            Return GlobalManager.ColorManager.Brush(index)
        End Get
    End Property

    Protected ReadOnly Property Pen(ByVal index As Colors) As Pen
        Get
            Return GlobalManager.ColorManager.Pen(index)
        End Get
    End Property

    Protected ReadOnly Property Brush(ByVal index As Colors) As Brush
        Get
            Return GlobalManager.ColorManager.Brush(index)
        End Get
    End Property

#End Region

#Region "Connection points"

    Friend Property Regions(ByVal index As Sides) As RegionCollection
        Get
            ' The Sides value is used directly as an array index, so it must map to 0 through 3.
            Return m_Regions(index)
        End Get
        Set(ByVal value As RegionCollection)
            m_Regions(index) = value
        End Set
    End Property

    Friend ReadOnly Property OutputRegionCollection() As RegionCollection
        Get
            Return m_OutputRegionCollection
        End Get
    End Property

    Friend ReadOnly Property InputRegionCollection() As RegionCollection
        Get
            Return m_InputRegionCollection
        End Get
    End Property

#End Region

#Region "Logic"

    Public Property LogicObject() As Object
        Get
            Return m_LogicObject
        End Get
        Friend Set(ByVal value As Object)
            m_LogicObject = value
        End Set
    End Property
#End Region

#Region "Color"

    ''' <summary>
    ''' Get or set Back Color from this shape
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Property BackColor() As Color
        Get
            Return m_BackColor
        End Get
        Set(ByVal value As Color)
            m_BackColor = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Shared editing context that supplies snapping, colors, sizes, zoom, the shape list and
    ''' selection state; geometry and painting calls dereference it, so it must be set first.
    ''' </summary>
    Friend ReadOnly Property GlobalManager() As GlobalManager
        Get
            Return m_GlobalManager
        End Get
    End Property

    Protected Property MinimumWidth() As Integer
        Get
            Return m_MinimumWidth
        End Get
        Set(ByVal value As Integer)
            m_MinimumWidth = value
        End Set
    End Property

    Protected Property MinimumHeight() As Integer
        Get
            Return m_MinimumHeight
        End Get
        Set(ByVal value As Integer)
            m_MinimumHeight = value
        End Set
    End Property

    ''' <summary>
    ''' Upper limit applied by GetModifiedRectangle; subclasses may override it.
    ''' </summary>
    Protected Overridable ReadOnly Property MaximumWidth() As Integer
        Get
            Return 5000
        End Get
    End Property

    Protected ReadOnly Property IsMultipleShapeSelected() As Boolean
        Get
            Return m_GlobalManager.IsMultipleShapeSelected
        End Get
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Overridable Property Location() As Point
        Get
            ' Before a polygon exists, or after Dispose has cleared it, the location is (0,0).
            If (m_Points IsNot Nothing) Then
                Return GetLocation(m_Points)
            Else
                Return New Point
            End If

        End Get
        Set(ByVal value As Point)
            ' An equal value does nothing. Move snaps the requested point, so with snapping on the
            ' resulting Location can differ from value.
            If Not Location.Equals(value) Then
                Move(value)
            End If
        End Set
    End Property


    Friend Property LocationNeedUpdate() As Boolean
        Get
            Return m_LocationNeedUpdate
        End Get
        Set(ByVal value As Boolean)
            m_LocationNeedUpdate = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Overridable Property Size() As System.Drawing.Size
        Get
            ' Derived from the polygon on every read, unlike Width and Height, which read the
            ' cached bounds.
            Return GetSize(m_Points)
        End Get
        Set(ByVal value As System.Drawing.Size)
            If Not Size.Equals(value) Then
                ' The old bounds are taken before Resize rewrites the polygon, so the manager
                ' learns both the area left and the new area; Resize keeps Location unchanged, so
                ' reading it afterwards is valid.
                Dim oldBounds As Rectangle = GetBounds()
                Resize(value)
                GlobalManager.OnLogicRegionChanged(oldBounds, New Rectangle(Location, value))
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Name() As String
        Get
            ' Name and ProgrammaticName come from the linked model shape; a shape built from a
            ' bare rectangle has no LogicObject and reports an empty string.
            If TypeOf LogicObject Is Model.Shapes.Shape Then
                Return DirectCast(LogicObject, Model.Shapes.Shape).Name
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            Dim newName As String = CStr(value)
            Dim t As Model.Shapes.Shape = TryCast(LogicObject, Model.Shapes.Shape)
            ' Only a real change is written to the model and announced, so assigning the same name
            ' raises no PropertyChanged.
            If t IsNot Nothing AndAlso Not t.Name.Equals(newName) Then
                t.Name = newName
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Me, "Name"))
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Overridable ReadOnly Property ProgrammaticName() As String
        Get
            If TypeOf LogicObject Is Model.Shapes.Shape Then
                Return DirectCast(LogicObject, Model.Shapes.Shape).ProgrammaticName
            Else
                Return String.Empty
            End If
        End Get
    End Property


    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Left() As Integer
        Get
            Return Me.Location.X
        End Get
        Set(ByVal value As Integer)
            ' Goes through Location, so snapping, the model update and InternalPropertyChanged all
            ' apply; Top does the same.
            Me.Location = New Point(value, Me.Location.Y)
        End Set
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Top() As Integer
        Get
            Return Me.Location.Y
        End Get
        Set(ByVal value As Integer)
            Me.Location = New Point(Me.Location.X, value)
        End Set
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Selected() As Boolean
        Get
            Return m_Selected
        End Get
        Friend Set(ByVal value As Boolean)
            ' Only a change of state counts. Deselecting while neighborship is enabled flags the
            ' whole vertical stack for reordering through UpdateOrderWithNeighbors, and any change
            ' clears the mouse-touched flag.
            If Not value.Equals(m_Selected) Then
                m_Selected = value
                If Not m_Selected AndAlso GlobalManager.ShapeNeighborshipEnabled Then
                    UpdateOrderWithNeighbors()
                End If

                m_IsMouseTouched = False
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Property Polygon() As PointF()
        Get
            Return m_Points
        End Get
        Set(ByVal value As PointF())
            ' The previous polygon is cloned into m_PointsOld so the vacated area can be found
            ' later; this setter does not call UpdateRegion, so callers such as Resize must call
            ' it.
            If Not m_Points.Equals(value) Then
                m_PointsOld = m_Points.Clone()
                m_Points = value
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public ReadOnly Property TypeIndex() As ShapeTypes
        Get
            Return m_TypeIndex
        End Get
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public ReadOnly Property Index() As Long
        Get
            Return m_Index
        End Get
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Property Rounder() As Integer
        Get
            Return m_Rounder
        End Get
        Set(ByVal value As Integer)
            ' Zero and negative values are ignored. The polygon is rebuilt from the current bounds
            ' with the new rounding, so location and size stay the same while the corners change.
            If value > 0 AndAlso m_Rounder <> value Then
                Dim old As Rectangle = GetBounds()
                m_Rounder = value
                m_Points = GetPolygon(old)
                UpdateRegion()
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Me, "Rounder"))
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Property h() As Model.Shapes.Shape
        Get
            ' h exposes the same model shape that m_ShapeLink holds.
            Return m_ShapeLink
        End Get
        Protected Set(ByVal value As Model.Shapes.Shape)
            m_ShapeLink = value
        End Set
    End Property

    Friend Property HeaderHeight() As Integer
        Get
            Return m_HeaderHeight
        End Get
        Set(ByVal value As Integer)
            m_HeaderHeight = value
        End Set
    End Property

    Protected Property BottomHeight() As Integer
        Get
            Return m_BottomHeight
        End Get
        Set(ByVal value As Integer)
            m_BottomHeight = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property IsSelectedMaster As Boolean
        Get
            ' Unlike SelectedMaster, which is a stored flag, this compares the shape with the
            ' manager's current selected shape.
            If m_GlobalManager IsNot Nothing Then
                Return m_GlobalManager.SelectedShape Is Me
            Else
                Return False
            End If
        End Get
    End Property

    Friend Property IsMouseTouched() As Boolean
        Get
            Return m_IsMouseTouched
        End Get
        Set(ByVal value As Boolean)
            m_IsMouseTouched = value
        End Set
    End Property
    Public Sub New(ByVal modelShape As Model.Shapes.Shape, ByVal manager As GlobalManager, ByVal rounder As Integer, _
                                 ByVal typeIndex As ShapeTypes, backColor As Color)

        Dim rect As Rectangle


        Dim i As Integer

        ' All four side collections must exist before anything reads Regions.
        For i = 0 To 3
            m_Regions(i) = New RegionCollection(False)
        Next

        rect = modelShape.Bounds()

        m_BackColor = backColor
        ' The manager must be stored before the snap lookup below and before UpdateRegion, which
        ' flags it.
        m_GlobalManager = manager

        ' With snapping on, the model's own location is moved to the snapped point too;
        ' LocationNeedUpdate becomes True only when snapping actually changed the point.
        If manager.IsSnapOn Then
            Dim newLocation As Point = manager.PointManager.GetSnapPoint(rect.Location)
            m_LocationNeedUpdate = Not rect.Location = newLocation
            rect.Location = newLocation
            modelShape.Location = newLocation
        End If
        ' The form must be known before GetPolygon, which reshapes the rounded rectangle according
        ' to it.
        m_ShapeForm = GetShapeForm()
        ' Rounding is kept at 1 or more, so 0 or a negative argument becomes 1.
        m_Rounder = Math.Max(1, rounder)
        m_Points = GetPolygon(rect)

        m_ShapeLink = modelShape

        UpdateRegion()

        m_TypeIndex = typeIndex

        Count += 1
        m_Index = Count
        m_LogicObject = modelShape

        ' Shapes of the listed types never paint a logo; all other types built with a model may.
        Select Case typeIndex
            Case ShapeTypes.OtherDrawing, ShapeTypes.OperatorLine, ShapeTypes.Operator, ShapeTypes.OperatorWiring, ShapeTypes.RotateText, ShapeTypes.Comment, ShapeTypes.graphic
                m_AllowPaintingLogo = False
            Case Else
                m_AllowPaintingLogo = True
        End Select

    End Sub

    Protected Overridable Function GetShapeForm() As ShapeForm
        Return ShapeForm.Rectangle
    End Function


    Private Sub PrintLocation(ByVal title As String)
        Logger.Debug(title + " Location : " + GetLocation(m_Points).ToString() + " of block " + Name)
    End Sub

    ''' <summary>
    ''' Builds a shape with no model link: m_ShapeLink and LogicObject stay Nothing, so Name is
    ''' empty, Move and Resize skip the model update, and no logo is painted.
    ''' </summary>
    Public Sub New(ByVal rect As RectangleF, ByVal manager As GlobalManager, ByVal rounder As Integer, _
                           ByVal typeIndex As ShapeTypes)
        Dim i As Integer

        For i = 0 To 3
            m_Regions(i) = New RegionCollection(False)
        Next

        m_GlobalManager = manager

        m_ShapeForm = GetShapeForm()

        m_Rounder = Math.Max(1, rounder)
        m_Points = GetPolygon(rect)

        UpdateRegion()

        m_TypeIndex = typeIndex
        Count += 1
        m_Index = Count
    End Sub

    Protected Overridable Function GetLocation(ByVal ps As PointF()) As Point
        If ps IsNot Nothing Then
            ' This gives the number of points per corner group for polygons of 4n to 4n+3 points:
            ' 8 points give (7 + 1.1) / 4 = 2.025, truncated to 2; the 6-point forward tag gives
            ' (5 + 1.1) / 4 = 1.525, truncated to 1.
            Dim index As Integer = CInt(Math.Truncate((ps.GetUpperBound(0) + 1.1) / 4))
            ' X is the smaller X of the first and last points, the left edge; Y is taken from the
            ' first point of the second group, which lies on the top edge. This relies on groups
            ' ordered top-left, top-right, bottom-right, bottom-left, as AdjustSelectContour
            ' treats them.
            Return New Point(CInt(Math.Min(ps(0).X, ps(ps.Length - 1).X)), CInt(ps(index).Y))
        Else
            Return System.Drawing.Point.Empty
        End If
    End Function

    Protected Overridable Function GetLocationF(ByVal ps As PointF()) As PointF
        If ps IsNot Nothing Then
            Dim index As Integer = CInt(Math.Truncate((ps.GetUpperBound(0) + 1.1) / 4))
            ' Same points as GetLocation, but X stays fractional; Y is still rounded to a whole
            ' number by CInt.
            Return New PointF(Math.Min(ps(0).X, ps(ps.Length - 1).X), CInt(ps(index).Y))
        Else
            Return System.Drawing.Point.Empty
        End If
    End Function

    Protected Overridable Function GetSize(ByVal ps As PointF()) As Size
        If ps IsNot Nothing Then
            Dim index As Integer = CInt(Math.Truncate((ps.GetUpperBound(0) + 1.1) / 4))
            ' Width runs from the left edge to the larger X of points 2·index and 2·index+1;
            ' height runs from point index to point 3·index. For the forward tag
            ' (0,0),(91,0),(100,10),(91,20),(0,20),(9,10), index is 1, width is max(100,91) -
            ' min(0,9) = 100 and height is 20 - 0 = 20.
            Return New Size(CInt(Math.Max(ps(2 * index).X, ps(2 * index + 1).X) - Math.Min(ps(0).X, ps(ps.Length - 1).X)), _
                    CInt(ps(3 * index).Y - ps(index).Y))
        Else
            Return New Size(0, 0)
        End If
    End Function

    Protected Overridable Function GetSizeF(ByVal ps As PointF()) As SizeF
        If ps IsNot Nothing Then
            Dim index As Integer = CInt(Math.Truncate((ps.GetUpperBound(0) + 1.1) / 4))
            Return New SizeF(Math.Max(ps(2 * index).X, ps(2 * index + 1).X) - Math.Min(ps(0).X, ps(ps.Length - 1).X), _
                   (ps(3 * index).Y - ps(index).Y))
        Else
            Return New SizeF(0, 0)
        End If
    End Function

    Public Function GetBounds() As Rectangle
        ' Also refreshes the m_Bounds cache that Bounds, Width, Height, Bottom and Right read, so
        ' this call has a side effect.
        m_Bounds = GetBounds(m_Points)
        Return m_Bounds
    End Function

    Public Property Bounds As Rectangle
        Get
            Return m_Bounds
        End Get
        Set(ByVal value As Rectangle)
            m_Bounds = value
        End Set
    End Property

    Public Property Width As Integer
        Get
            Return m_Bounds.Width
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property

    Public Property Height As Integer
        Get
            Return m_Bounds.Height
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property
    Public Property Bottom As Integer
        Get
            Return m_Bounds.Bottom
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property


    Public Property Right As Integer
        Get
            Return m_Bounds.Right
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property

    Public Function GetBoundsF() As RectangleF
        Return GetBoundsF(m_Points)
    End Function

    Public Function GetBoundsF(ByVal point As PointF()) As RectangleF
        Dim marginLeftRight As Single
        ' Extra width is added only when zoomed past 100%: Percent 2.0 adds (2 - 1) × 0.05 = 0.05,
        ' while Percent 1.0 or less adds nothing.
        If GlobalManager.Percent > 1.0F Then
            marginLeftRight = CSng((GlobalManager.Percent - 1.0F) * 0.05)
        Else
            marginLeftRight = 0
        End If

        Dim size As SizeF
        size = GetSizeF(point)
        Return New RectangleF(GetLocationF(point), New SizeF(size.Width + marginLeftRight, size.Height))
    End Function
    
    Public Function GetBounds(ByVal point As PointF()) As Rectangle
        ' Uses the same corner-point rules as GetLocation and GetSize but, unlike the
        ' parameterless overload, leaves the m_Bounds cache alone.
        Return New Rectangle(GetLocation(point), GetSize(point))
    End Function

    Public Function GetBoundsForLink() As Rectangle
        Return GetBounds()
    End Function

    Public Sub FillBoundsIncludedNeighbors(items As List(Of Rectangle))
        ' Adds one rectangle per independent item. A lone shape adds its own bounds. A shape in a
        ' stack adds the union of the stack the first time any member is asked and nothing
        ' afterwards, because building that union marks every merged member Checked.
        If Not HasNeighbor() Then
            items.Add(GetBoundsForLink())
        Else
            ' Can be called by link or corner (with Up or Down link)
            If Not Checked Then
                items.Add(GetBoundsIncludedNeighbors())
            End If
        End If
    End Sub

    Protected Function GetBoundsIncludedNeighbors() As Rectangle
        ' Starts from this shape's bounds and walks up and down the stack, but only while each
        ' step has exactly one neighbor on that side; two top neighbors stop the upward walk at
        ' once.
        Dim bounds As Rectangle = GetBoundsForLink()
        Checked = True
        If TopShapes.Count = 1 Then
            TopShapes(0).FillBounds(Neighborship.Top, bounds)
        End If

        If BottomShapes.Count = 1 Then
            BottomShapes(0).FillBounds(Neighborship.Bottom, bounds)
        End If
        Return bounds

    End Function


    Protected Sub FillBounds(ByVal index As Neighborship, ByRef value As Rectangle)
        Dim rect As Rectangle = GetBoundsForLink()

        ' A neighbor joins the union only when its left and right edges equal the union's. Union
        ' (0,0,100,20) with a neighbor at (0,20,100,30) becomes (0,0,100,50); a neighbor 120 wide
        ' is left out and ends the walk in that direction.
        If rect.Left = value.Left AndAlso rect.Right = value.Right Then

            Checked = True
            value = Rectangle.Union(value, rect)

            ' The walk keeps the direction it started with, so a shape reached from below is never
            ' walked downward again.
            If index = Neighborship.Top AndAlso TopShapes.Count = 1 Then
                TopShapes(0).FillBounds(index, value)
            ElseIf index = Neighborship.Bottom AndAlso BottomShapes.Count = 1 Then
                BottomShapes(0).FillBounds(index, value)
            End If
        End If

    End Sub

    Protected Sub UpdateRegion()
        ' Must follow every change to m_Points: it rebuilds the hit-test region, refreshes the
        ' cached bounds and tells the manager that regions need updating. The old region is
        ' disposed only after its replacement is stored, so m_Region never holds a disposed
        ' object.
        Dim v As Region = m_Region
        m_Region = GetRegion(m_Points)
        m_Bounds = GetBounds()
        m_GlobalManager.IsRegionNeedUpdate = True
        If v IsNot Nothing Then
            v.Dispose()
        End If
    End Sub

    Public Sub Resize(ByVal newSize As System.Drawing.SizeF, Optional ByVal withUpdate As Boolean = True)
        If Logger.IsTraceEnabled Then
            Logger.Trace("Shape {0} resizes from {1} to {2}", Name, Size.ToString, newSize.ToString)
        End If

        ' Keeps the current location and rebuilds the polygon for the new size, so the shape grows
        ' right and down; the Polygon setter saves the previous outline in m_PointsOld.
        Polygon = GetPolygon(New RectangleF(Location, newSize))
        UpdateRegion()

        If m_ShapeLink IsNot Nothing Then
            If withUpdate Then
                ' With withUpdate, the model receives the rounded size read back from the new
                ' polygon.
                m_ShapeLink.Size = Size.Round(Size)
            End If
        End If

        RaiseEvent InternalPropertyChanged(Me, New PropertyChangedEventArgs(Me, "Size"))
    End Sub

    Protected Sub OnPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(sender, e)
    End Sub

    Private Function GetRegion(ByVal ps As PointF()) As Region

        ' The GraphicsPath is needed only to build the Region and is disposed at once; the
        ' returned Region belongs to UpdateRegion, which stores it.
        Using gp As New GraphicsPath()
            gp.AddPolygon(ps)

            GetRegion = New Region(gp)
        End Using

    End Function

    Public Overridable Sub Move(ByVal pointFrom As PointF, ByVal pointTo As PointF, ByVal manager As GlobalManager, _
                       Optional ByVal withUpdate As Boolean = True)
        ' Turns a drag from pointFrom to pointTo into a target location, snaps it and moves there.
        Move(m_GlobalManager.PointManager.GetSnapPoint(GetNewLocation(pointFrom, pointTo)), withUpdate)

    End Sub

    Public Overridable Sub Move(ByVal newLocation As Point, Optional ByVal withUpdate As Boolean = True)

        ' Translates every polygon point by one offset instead of rebuilding the polygon, so the
        ' form and the rounding are kept; moving from (10,20) to (18,18) shifts every point by
        ' (+8,-2).
        Dim currentLocation As PointF = GetLocation(m_Points)
        Dim pointTo As Point = m_GlobalManager.PointManager.GetSnapPoint(newLocation)
        ' A target that snaps onto the current location does nothing: no old polygon is saved and
        ' no event is raised.
        If currentLocation = pointTo Then Return
        ' The pre-move polygon is saved so the vacated area can still be found until the next
        ' Paint.
        m_PointsOld = m_Points.Clone()
        Dim modifiedX As Single = (pointTo.X - currentLocation.X)
        Dim modifiedY As Single = (pointTo.Y - currentLocation.Y)

        Dim i As Integer
        For i = m_Points.GetLowerBound(0) To m_Points.GetUpperBound(0)
            m_Points(i).X += modifiedX
            m_Points(i).Y += modifiedY
        Next

        UpdateRegion()

        ' With withUpdate False, the model keeps its old location until something else writes it,
        ' for example LocationUpdate.
        If withUpdate Then
            UpdateLocation()
        End If

        RaiseEvent InternalPropertyChanged(Me, New PropertyChangedEventArgs(Me, "Location"))

    End Sub

    Friend Function GetNewLocation(ByVal pointFrom As PointF, ByVal pointTo As PointF) As Point
        Dim rect As Rectangle = GetBounds()
        Dim l As Point = New Point(Me.Location.X, Me.Location.Y)

        ' Adds the rounded drag delta to the current location: location (10,20) dragged from (5,5)
        ' to (12.6,3) gives (10 + 8, 20 - 2) = (18,18). No snapping is done here.
        l.X += CInt(pointTo.X - pointFrom.X)
        l.Y += CInt(pointTo.Y - pointFrom.Y)

        GetNewLocation = l
    End Function

    Private Sub UpdateLocation()
        If m_ShapeLink IsNot Nothing Then
            m_ShapeLink.Location = Location
        End If
    End Sub

    Private Sub UpdateSize()
        If m_ShapeLink IsNot Nothing Then
            m_ShapeLink.Size = Size.Round(Size)
        End If
    End Sub

    Public Overloads Function Contains(ByVal value As Point) As Boolean
        ' A disposed shape never contains a point; otherwise the test uses m_Region, the exact
        ' polygon, not the bounding box.
        Contains = False
        If Not Disposed Then
            Contains = IsVisible(value)
        End If
    End Function

    Public Overloads Function Contains(ByVal value As Point, ByVal index As PointConvertMode, ByVal manager As GlobalManager) As Boolean
        Return Contains(value.X, value.Y, index, manager)
    End Function

    Public Overloads Function Contains(ByVal x As Integer, ByVal y As Integer) As Boolean
        Contains = False
        If Not Disposed Then
            Contains = IsVisible(New Point(x, y))
        End If
    End Function

    Public Overloads Function Contains(ByVal x As Integer, ByVal y As Integer, ByVal index As PointConvertMode, ByVal manager As GlobalManager) As Boolean
        ' The point is first converted by the PointManager with the given mode, then tested like
        ' the plain overloads.
        Dim p As Point = m_GlobalManager.PointManager.GetPoint(x, y, index)

        Contains = False
        If Not Disposed Then
            Contains = IsVisible(New Point(p.X, p.Y))
        End If
    End Function

    ''' <summary>
    ''' Check if rect intersects this shape
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IntersectWith(ByVal value As Rectangle) As Boolean
        Try
            ' Any exception from the region test is reported as no intersection.
            Return m_Region.IsVisible(value)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Check if region intersects this shape
    ''' </summary>
    ''' <param name="region"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IntersectWith(ByVal region As Region) As Boolean
        ' Tests the bounding rectangle, not the exact polygon, against the given region.
        Return region.IsVisible(GetBounds())
    End Function

    Public Overridable Function GetOccupiedRegion() As RectangleF
        ' Covers the selection margin around the current position and, if a move has happened
        ' since the last Paint, around the previous position as well, so the result spans both.
        Dim bounds As RectangleF = GetSelectionBounds()
        If m_PointsOld IsNot Nothing Then
            bounds = RectangleF.Union(bounds, GetSelectionBounds(GetBounds(m_PointsOld)))
        End If
        Return bounds
    End Function

    Friend Function IntersectWithOldBounds(ByVal value As Rectangle) As Boolean

        ' With no saved old polygon the answer is False; a rectangle with no overlap gives an
        ' empty intersection and also False.
        If m_PointsOld IsNot Nothing Then
            Dim r As Rectangle = New Rectangle(GetLocation(m_PointsOld), GetSize(m_PointsOld))
            r = Rectangle.Intersect(value, r)
            IntersectWithOldBounds = Not r.Size.IsEmpty
        Else
            IntersectWithOldBounds = False
        End If
    End Function

    Public Overridable Function MouseAtRegion(ByVal e As Point) As MouseRegionEventArgs
        Dim mouseArg As MouseRegionEventArgs
        mouseArg = New MouseRegionEventArgs(MouseInShape.OutSide, Nothing)

        ' For a selected shape the handles are tested first and any hit is returned at once, so a
        ' handle inside the body wins over the body; unselected shapes report only InSide or
        ' OutSide.
        If m_Selected Then
            mouseArg.Index = IsMoveHandleTouched(e)
            Select Case mouseArg.Index
                Case MouseInShape.OutSide
                Case Else
                    MouseAtRegion = mouseArg
                    Exit Function
            End Select
        End If

        mouseArg.Index = CType(IIf(Contains(e), MouseInShape.InSide, MouseInShape.OutSide), MouseInShape)
        MouseAtRegion = mouseArg
    End Function
    Public Overridable Sub Paint(ByVal g As System.Drawing.Graphics, ByVal paintSelectedContour As Boolean, paintShadow As Boolean, paintZoom As Boolean)

        ' In no-shadow mode the body is first added to the clip so it can be painted; at the end
        ' DisablePaintOnBody cuts it out again, so drawing done after this call does not cover the
        ' body.
        If m_GlobalManager.IsNoShadowOnShape() Then
            EnablePaintBody(g)
        End If

        ' The contour is offset by the selection border size minus 2; background, body content and
        ' outline all use this one path, in that order, so the outline lies on top.
        Using backPath As GraphicsPath = GetContourPath(-2, False)
            PaintBackground(g, backPath, paintShadow, True)

            PaintOnBody(g, paintZoom)
            ' Put here so in case of small zoom, the 3 selected (ok, source, dest) of the same type are then with Blue contour selection

            PaintContour(g, backPath, paintSelectedContour)
            If m_GlobalManager.IsNoShadowOnShape() Then
                DisablePaintOnBody(g)
            End If
        End Using
        ' After painting, the old polygon is dropped, and GetOccupiedRegion and
        ' IntersectWithOldBounds go back to covering only the current position.
        m_PointsOld = Nothing

    End Sub


    Friend Property SelectedMaster() As Boolean
        Get
            Return m_SelectedMaster
        End Get
        Set(ByVal value As Boolean)
            m_SelectedMaster = value
        End Set
    End Property

    ''' <summary>
    ''' Paint if necessary the contour
    ''' If the block is the only block selected, the contour is deeper
    ''' </summary>
    ''' <param name="g"></param>
    ''' <param name="backPath"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub PaintContour(ByVal g As System.Drawing.Graphics, ByVal backPath As GraphicsPath, paintSelectedContour As Boolean)

        ' A blinking shape that is no longer selected stops blinking; while it blinks, the master
        ' contour is drawn only on calls where BlinkingMasterColor is True.
        If Me Is GlobalManager.BlinkingShape AndAlso Not Selected Then
            GlobalManager.BlinkingShape = Nothing
        End If
        If Me Is GlobalManager.BlinkingShape Then
            If GlobalManager.BlinkingMasterColor Then
                Me.PaintSelectedContour(g, Pen(Colors.ShapeSelectMaster), Brush(Colors.ShapeSelectMaster))
            End If
        ElseIf Not m_GlobalManager.IsNoShadowOnShape() AndAlso m_Selected Then
            If paintSelectedContour Then
                Me.PaintSelectedContour(g)
            End If
        End If


        ' When the customizable PaintDarkContour property exists and the fill is not white, the
        ' border is drawn 25% darker than the back color and the default ShapeBord border is
        ' skipped.
        If CustomizablePropertyManager.Exists(GetType(Shape), "PaintDarkContour") Then
            If Not BackColor.Equals(System.Drawing.Color.White) Then
                g.DrawPath(Pen(ControlPaint.Dark(BackColor, 0.25F)), backPath)
                Exit Sub
            End If
        End If
        g.DrawPath(Pen(Colors.ShapeBord), backPath)

    End Sub

    Public Function GetContourPath(adjust As Double, withhandlers As Boolean) As GraphicsPath
        ' Works on a copy in m_PointsZoomed, so m_Points is untouched. Each corner moves outward
        ' by the ShapeSelect border size plus adjust: with border 1, adjust -2 moves points 1
        ' pixel inward and 2.6 moves them 3.6 outward. The caller owns the returned path and must
        ' dispose it.
        m_PointsZoomed = m_Points.Clone()

        AdjustSelectContour(m_PointsZoomed, CSng(adjust))

        Dim backPath As New GraphicsPath()

        Dim bounds As RectangleF = GetBoundsF(m_PointsZoomed)
        backPath.AddPolygon(m_PointsZoomed)
        If withhandlers Then
            AddHandlersPath(bounds, backPath)
        End If

        Return backPath
    End Function

    Protected Overridable Sub AddHandlersPath(ByVal rect As RectangleF, ByVal path As GraphicsPath)
        ' Register the block handler region
        With Me.ShapeHandlers
            .SetHandlerRegion(rect)

            ' add the handler region to the path
            .AddHandlerRegionToPath(path)
        End With

    End Sub

    Protected Overridable Function IsMoveHandleTouched(ByVal e As Point) As MouseInShape
        Return ShapeHandlers.IsMoveHandleTouched(e)
    End Function

    Public Overridable Function GetSelectedRegionRectangle() As RectangleF
        Using backPath As GraphicsPath = GetContourPath(2.6, True)
            ' Uses a larger offset than PaintSelectedContour (2.6 against -0.25) and includes the
            ' handlers, so the rectangle reaches past the selection outline.
            GetSelectedRegionRectangle = backPath.GetBounds()
        End Using
    End Function

    'Called by paint
    Protected Friend Overridable Sub PaintSelectedContour(ByVal g As System.Drawing.Graphics, ByVal Pen As Pen, ByVal Brush As Brush)

        Using backPath As GraphicsPath = GetContourPath(-0.25, True)
            With Pen
                ' The pen is borrowed from the ColorManager, so it is widened only for this draw
                ' and its width is set back afterwards.
                .Width += 2
                g.DrawPath(Pen, backPath)
                .Width -= 2
            End With
        End Using
    End Sub

    Public Sub PaintSelectedContour(ByVal g As System.Drawing.Graphics)
        ' The master shape uses the ShapeSelectMaster pen and brush; other selected shapes use the
        ' ShapeSelect pen with the ShapeHandle brush.
        If SelectedMaster Then
            Me.PaintSelectedContour(g, Pen(Colors.ShapeSelectMaster), Brush(Colors.ShapeSelectMaster))
        Else
            Me.PaintSelectedContour(g, Pen(Colors.ShapeSelect), Brush(Colors.ShapeHandle))
        End If
    End Sub

    Protected Overridable Sub PaintBackground(ByVal g As System.Drawing.Graphics, ByVal backPath As GraphicsPath, ByVal paintShadow As Boolean, ByVal paintLogo As Boolean)
        ' Selected shapes get no shadow. The shadow is the same path filled in grey 3 pixels right
        ' and down, and the transform is undone straight away so the body is drawn in place.
        If paintShadow AndAlso Not Selected Then
            g.TranslateTransform(3, 3)
            Using shadowBrush As Brush = New SolidBrush(System.Drawing.Color.FromArgb(255, 140, 140, 140))
                g.FillPath(shadowBrush, backPath)
            End Using
            g.TranslateTransform(-3, -3)
        End If

        Dim bounds As Rectangle = GetBounds()
        ' The gradient runs diagonally across the integer bounds from BackColor to GradientColor;
        ' the style is the shared value unless a subclass overrides BackColorStyle.
        If BackColorStyle = BackColorStyle.Gradient Then
            Using brushback As New System.Drawing.Drawing2D.LinearGradientBrush(bounds, BackColor, GradientColor, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
                g.FillPath(brushback, backPath)
            End Using
        Else
            Using brushback As New System.Drawing.SolidBrush(BackColor)
                g.FillPath(brushback, backPath)
            End Using

        End If

        If m_AllowPaintingLogo Then
            'Image painting predefined in method only if exist
            If paintLogo Then
                Dim logo As Image = m_ShapeLink.GetImage()
                If logo IsNot Nothing Then
                    ' The logo is a square of the manager's image width, inset by GetImageMargin
                    ' from the top-left corner of the bounds.
                    Dim marginHeader As Integer = GetImageMargin()
                    Dim imageSize As Integer = m_GlobalManager.Size(Sizes.Image).Width
                    g.DrawImage(logo, New Rectangle(bounds.X + marginHeader, bounds.Y + marginHeader, imageSize, imageSize))
                End If
            End If
        End If
    End Sub

    Protected Overridable Function GetPolygon(ByVal rect As RectangleF) As PointF()

        Dim p As PointF()
        ' Starts from PointManager's rounded rectangle with m_Rounder; the four flag and tag forms
        ' then add a point or notch TagWidth deep, and the Rectangle form keeps the rounded
        ' rectangle as it is.
        p = PointManager.GetRoundRectangle(rect, m_Rounder, False)
        Select Case m_ShapeForm
            Case ShapeForm.BackwardFlag
                p = GetBackwardFlagPolygon(p)
            Case ShapeForm.BackwardTag
                p = GetBackwardTagPolygon(p)
            Case ShapeForm.ForwardFlag
                p = GetForwardFlagPolygon(p)
            Case ShapeForm.ForwardTag
                p = GetForwardTagPolygon(p)
        End Select
        GetPolygon = p
    End Function

    Protected Function GetImageMargin() As Integer
        ' Centers the image vertically in the header: header 24 and image width 16 give (24 - 16)
        ' \ 2 + 1 = 5.
        Return (HeaderHeight - m_GlobalManager.Size(Sizes.Image).Width) \ 2 + 1
    End Function


    ''' <summary>
    ''' Must be called by forms or blocks which extends this class.
    ''' </summary>
    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        ' The flag is set first, so Contains and Union treat the shape as gone from here on.
        m_Disposed = True
        If m_Region IsNot Nothing Then
            m_Region.Dispose()
        End If
        ' Neighbor links are removed from the other shapes as well, so no stack keeps a reference
        ' to this one.
        FreeNeighborship()

        m_Points = Nothing
        m_PointsZoomed = Nothing
        m_BackColor = Nothing
        m_ShapeLink = Nothing
        If m_Regions IsNot Nothing Then
            ' The side collections are cleared, not disposed, before the array is dropped;
            ' DisposeRegionCollections is the method that disposes input and output regions.
            ClearRegions()
            m_Regions = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Give the new Location from the Shape 
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub LocationUpdate()
        ' Writes the current location to the model through h, the same object as m_ShapeLink, and
        ' clears LocationNeedUpdate even when there is no model.
        If h IsNot Nothing Then
            h.Location = Location
        End If
        m_LocationNeedUpdate = False
    End Sub

#Region "focus rectangle for no shadow"

    Protected Sub AdjustSelectContour(ByRef Points As PointF())
        AdjustSelectContour(Points, 0)
    End Sub

    Protected Overridable Sub AdjustSelectContour(ByRef points As PointF(), ByVal adjustValue As Single)
        ' The offset is the ShapeSelect border size plus adjustValue; the ratio relates twice
        ' TagWidth to the single-port block height, so a height of 18 gives 2 × 9 / 18 = 1.
        Dim value As Single = GlobalManager.ColorManager.GetBorderSize(Colors.ShapeSelect) + adjustValue
        Dim adjustRatio As Single = CSng(2 * TagWidth / GlobalManager.Size(Sizes.SinglePortBlock).Height)

        Select Case Me.ShapeForm
            Case ShapeForm.Rectangle
                ' For the Rectangle form each corner group moves diagonally outward, or inward for
                ' a negative offset: the first group up-left, the second up-right, the third
                ' down-right, the fourth down-left. An 8-point polygon gives pointCount 2, so the
                ' groups start at 0, 2, 4 and 6.
                Dim pointCount As Single = CSng(Math.Truncate((points.GetUpperBound(0) + 1.1) \ 4))
                Dim secondPoint As Single = pointCount
                Dim thirdPoint As Single = secondPoint + pointCount
                Dim fourthPoint As Single = thirdPoint + pointCount

                For i As Integer = 0 To pointCount - 1
                    points(i).X -= value
                    points(i).Y -= value
                    points(i + secondPoint).X += value
                    points(i + secondPoint).Y -= value
                    points(i + thirdPoint).X += value
                    points(i + thirdPoint).Y += value
                    points(i + fourthPoint).X -= value
                    points(i + fourthPoint).Y += value
                Next


            ' The flag and tag forms are rebuilt on an enlarged rectangle instead, with their tips
            ' moved by the scaled ratio so the outline keeps its shape.
            Case ShapeForm.BackwardFlag
                points = AdjustBackwardFlagPolygon(points, value, adjustRatio)
            Case ShapeForm.BackwardTag
                points = AdjustBackwardTagPolygon(points, value, adjustRatio)
            Case ShapeForm.ForwardFlag
                points = AdjustForwardFlagPolygon(points, value, adjustRatio)
            Case ShapeForm.ForwardTag
                points = AdjustForwardTagPolygon(points, value, adjustRatio)
        End Select

    End Sub
#End Region

#Region "selection rectangle for shadow"

    Public Function GetSelectionBounds() As RectangleF
        Return GetSelectionBounds(GetBounds())
    End Function


    ' focus rectangle for shadow if any
    Public Function GetSelectionBounds(ByVal rect As RectangleF) As RectangleF
        Dim borderSize As Integer = GlobalManager.ColorManager.GetBorderSize(Colors.ShapeSelect)
        ' Grows the rectangle unevenly: left and right by 5 border widths plus 2 pixels, top and
        ' bottom by 3 border widths plus 2. With border 1, (10,20,100,40) becomes (3,15,114,50).
        Return New RectangleF(New PointF(rect.Left - 5 * borderSize - 2, rect.Top - 3 * borderSize - 2), New SizeF(rect.Width + 10 * borderSize + 4, rect.Height + 6 * borderSize + 4))
    End Function
#End Region

    Public Function GetMovingSelectedPolygon(ByVal deltaEast As Single, ByVal deltaWest As Single, ByVal deltaSouth As Single, ByVal deltaNorth As Single) As PointF()
        ' Previews a resize without changing the shape. Vertical deltas are dropped unless the
        ' shape is VerticallyResizable, and the clamping and size snapping of ResizeShape apply.
        If VerticallyResizable Then
            Return GetPolygon(GetModifiedRectangle(deltaEast, deltaWest, deltaSouth, deltaNorth))
        Else
            Return GetPolygon(GetModifiedRectangle(deltaEast, deltaWest, 0, 0))
        End If
    End Function

    Private Function GetValidSize(ByVal deltaLeft As Single, ByVal deltaRight As Single) As PointF
        Return New PointF(deltaLeft, deltaRight)
    End Function

    Public Overridable Sub ResizeShape(ByVal deltaEast As Single, ByVal deltaWest As Single, ByVal deltaSouth As Single, ByVal deltaNorth As Single)
        Dim r As Rectangle

        If VerticallyResizable Then
            r = GetModifiedRectangle(deltaEast, deltaWest, deltaSouth, deltaNorth)

        Else
            r = GetModifiedRectangle(deltaEast, deltaWest, 0, 0)
        End If
        ' Location must be set before Size, because the Size setter and Resize build the new
        ' rectangle from the current Location; in the other order the shape would be resized at
        ' its old position.
        Location = r.Location
        Me.Size = r.Size

    End Sub

    Protected Overridable Function GetModifiedRectangle(ByVal deltaEast As Single, ByVal deltaWest As Single, ByVal deltaSouth As Single, ByVal deltaNorth As Single) As Rectangle

        Dim r As Size
        Dim l As Point
        ' East and south deltas move the right and bottom edges; west and north deltas move the
        ' left and top edges.
        r = New Size(Me.Size.Width - deltaWest + deltaEast, Me.Size.Height - deltaNorth + deltaSouth)
        l = New Point(Me.Location.X + deltaWest, Me.Location.Y + deltaNorth)

        Select Case r.Width

            Case Is < MinimumWidth
                ' If the width falls below the minimum while the west edge moved, the left edge is
                ' pushed back so the right edge stays put: width 100 at X 10 with deltaWest 70
                ' gives width 30 and X 80, then X 80 - 18 = 62 and width 48.
                If Math.Abs(deltaWest) > 0 Then
                    l.X += (r.Width - MinimumWidth)
                End If
                r.Width = MinimumWidth

            ' Only widths above MaximumWidth reach this branch, because smaller widths were taken
            ' by the case before; they are cut to MaximumWidth with the left edge kept.
            Case Is < MinimumWidth, Is > MaximumWidth

                r.Width = MaximumWidth

        End Select

        ' Height has only a lower limit, enforced the same way when the top edge moved.
        If r.Height < MinimumHeight Then
            If Math.Abs(deltaNorth) > 0 Then
                l.Y += (r.Height - MinimumHeight)
            End If
            r.Height = MinimumHeight
        End If

        ' Only the size is snapped here; the location is snapped later, when ResizeShape assigns
        ' Location.
        GetModifiedRectangle = New Rectangle(l, GlobalManager.PointManager.GetSnapSize(r))

    End Function

    ''' <summary>
    ''' Empties every collection without disposing the regions in it.
    ''' </summary>
    Friend Sub ClearRegions()
        Dim i As Integer
        For i = 0 To 3
            If m_Regions(i) IsNot Nothing Then
                m_Regions(i).Clear()
            End If
        Next
        If m_OutputRegionCollection IsNot Nothing Then
            m_OutputRegionCollection.Clear()
        End If
        If m_InputRegionCollection IsNot Nothing Then
            m_InputRegionCollection.Clear()
        End If
    End Sub

    Friend Sub UpdateInputRegion(ByVal region As RegionRectangle)
        m_InputRegionCollection.Add(region)
    End Sub

    Friend Sub UpdateInputRegion(ByVal list As RegionCollection)
        Dim r As Rectangle = GetBounds()
        ' Keeps only regions that meet the bounds shifted left by Ports.Link.MinDistance with the
        ' width unchanged, which selects regions on the shape or just to its left.
        r.X -= Ports.Link.MinDistance

        For Each region As RegionRectangle In list
            If region.IntersectWith(r) Then
                m_InputRegionCollection.Add(region)
            End If
        Next
    End Sub

    Friend Sub UpdateOutputRegion(ByVal region As RegionRectangle)
        m_OutputRegionCollection.Add(region)

    End Sub

    Friend Sub UpdateOutputRegion(ByVal regions As RegionCollection)
        'take only regions of shapes than are near
        Dim r As Rectangle = GetBounds()
        ' Extends the bounds to the right by Ports.Link.MinDistance, so regions up to that
        ' distance past the right edge are kept too.
        r.Width += Ports.Link.MinDistance

        For Each region As RegionRectangle In regions
            If region.IntersectWith(r) Then
                m_OutputRegionCollection.Add(region)
            End If
        Next

    End Sub


    ''' <summary>
    ''' Cover all  links that are not more connected to shapes.
    ''' </summary>
    ''' <remarks>
    ''' It uses the RegionCollections, as that of LinkStartCorner and EndCorner.
    ''' </remarks>
    Friend Sub ClearRegion()
        ' Disposed regions are gathered first and removed in a second loop so that no collection
        ' changes while it is being enumerated; the same list is emptied and reused for the input
        ' side.
        Dim removeList As RegionCollection = New RegionCollection(False)

        ' Remove regions disposed from shapes.
        ' These regions have been disposed on the shapes that have been disconnected
        For Each region As RegionRectangle In OutputRegionCollection

            If region.IsDisposed Then
                removeList.Add(region)
            End If
        Next

        For Each region As RegionRectangle In removeList
            OutputRegionCollection.Remove(region)
        Next
        removeList.Clear()

        For Each region As RegionRectangle In InputRegionCollection
            If region.IsDisposed Then
                removeList.Add(region)
            End If
        Next
        For Each region As RegionRectangle In removeList
            InputRegionCollection.Remove(region)
        Next

        removeList.Clear()
    End Sub

    Friend Sub DisposeRegionCollections()
        ' Unlike ClearRegions, this disposes each output and input region before clearing the
        ' collections.
        For Each region As RegionRectangle In Me.OutputRegionCollection
            region.Dispose()
        Next
        OutputRegionCollection.Clear()

        For Each region As RegionRectangle In Me.InputRegionCollection
            region.Dispose()
        Next
        InputRegionCollection.Clear()
    End Sub

    ''' <summary>
    ''' Hook for subclasses to draw content on the body; Paint calls it between the background and
    ''' the contour.
    ''' </summary>
    Protected Overridable Sub PaintOnBody(ByVal g As System.Drawing.Graphics, ByVal paintZoom As Boolean)

    End Sub

    Protected Sub DisablePaintOnBody(ByVal g As System.Drawing.Graphics)
        'Only used in actionstate so to be not friend only
        Using r As Region = m_Region.Clone()
            ' Cuts the shape, grown by 0.4 pixel on each side, out of the clip. The matrix scales
            ' by 1 + 0.8 / width and shifts so the left edge maps to X - 0.4 and the right edge to
            ' X + width + 0.4; for X 10 and width 100 the edges become 9.6 and 110.4.
            Dim ScreenBounds As RectangleF = r.GetBounds(g)
            ' Origine point is at 0,0 of the screen
            Dim margin As PointF = New PointF(0.8F / ScreenBounds.Width, 0.8F / ScreenBounds.Height)
            Using m As New Matrix(1.0F + margin.X, 0, 0, 1.0F + margin.Y, -(0.4F + margin.X * ScreenBounds.X), -(0.4F + margin.Y * ScreenBounds.Y))
                r.Transform(m)
                ' g.Clip returns a copy, so the edited region is assigned back and the copy
                ' disposed.
                Dim Window As Region = g.Clip()
                Window.Exclude(r)
                g.Clip = Window
                Window.Dispose()
            End Using
        End Using
    End Sub

    'Only used in actionstate so to be not friend only
    Protected Sub EnablePaintBody(ByVal g As System.Drawing.Graphics)
        Using r As Region = m_Region.Clone()
            ' Adds the shape, grown by 0.5 pixel on each side, to the clip so the body can be
            ' painted; the margin is slightly wider than the 0.4 pixel that DisablePaintOnBody
            ' later removes.
            Dim ScreenBounds As RectangleF = r.GetBounds(g)
            ' Origine point is at 0,0 of the screen
            Dim margin As PointF = New PointF(1.0F / ScreenBounds.Width, 1.0F / ScreenBounds.Height)
            Using m As New Matrix(1.0F + margin.X, 0, 0, 1.0F + margin.Y, -(0.5F + margin.X * ScreenBounds.X), -(0.5F + margin.Y * ScreenBounds.Y))
                r.Transform(m)
                Dim Window As Region = g.Clip()
                Window.Union(r)
                g.Clip = Window
                Window.Dispose()
            End Using
        End Using
    End Sub

#Region "Neighborship"

    Public Function HasNeighbor() As Boolean
        Return m_TopShapes.Count > 0 OrElse m_BottomShapes.Count > 0
    End Function

    ''' <summary>
    ''' Listed the other Shapes with which this one is the neighbour. 
    ''' </summary>
    ''' <remarks> 
    ''' When the neighbourship is set too, each other shape of the manager is verified
    ''' </remarks>
    Public Sub SetupNeighborship()

        ' Rebuilds this shape's links from scratch against every other shape in the manager. A
        ' shape at exactly the same location turns neighborship off for the whole manager and
        ' returns at once, keeping the links made so far and skipping the UpdatingOrder step.
        If GlobalManager.ShapeNeighborshipEnabled Then

            'FreeNeighborship Also cleared the neighborhood of the shape (m_TopShapes or m_BottomShapes )
            FreeNeighborship()
            Dim shape As Shape
            For Each shape In GlobalManager.Shapes
                If Not shape Is Me Then
                    Select Case GetNeighborship(shape)
                        Case Neighborship.Bottom
                            m_BottomShapes.Add(shape)
                            shape.TopShapes.Add(Me)
                        Case Neighborship.Top
                            m_TopShapes.Add(shape)
                            shape.BottomShapes.Add(Me)
                        Case Neighborship.Center
                            GlobalManager.ShapeNeighborshipEnabled = False
                            Exit Sub
                    End Select
                End If
            Next
            ' A shape that ended up in a stack is flagged for reordering.
            UpdatingOrder = HasNeighbor()
        End If
    End Sub

    ''' <summary>
    ''' Verifies if the other shapes, members of the items collection, have the neighborhood
    ''' </summary>
    ''' <param name="items"></param>
    ''' <remarks>
    ''' m_BottomShapes list gets the current Shape when it is the neighbord from the member of the items list and vice-versa
    ''' </remarks>
    Public Sub InitializeNeighborship(ByVal items As ShapeSortedCollection)
        ' Links at most one bottom neighbor, chosen from the sorted collection's entries for the
        ' key X + Y + Height and requiring an identical X. A second match, or an already existing
        ' bottom neighbor, turns neighborship off for the whole manager; existing links are not
        ' cleared first.
        If GlobalManager.ShapeNeighborshipEnabled Then
            'Return collection of item having an Y location equal to  X + Y + Height
            Dim it As List(Of Shape) = items.GetShapeIndexCollection(Me.Location.X + Me.Location.Y + Me.Size.Height)
            Dim shape As Shape
            'For Each items of the previous collection
            For Each shape In it

                ' Only a shape at the same X location is added to the neighborship:
                If shape.Location.X = Location.X Then

                    If Me.BottomShapes.Count > 0 Then
                        GlobalManager.ShapeNeighborshipEnabled = False
                        Exit Sub
                    End If

                    'and has the same X location (add to the neighborship) of the shape
                    'the Shape ensures the neighborship
                    m_BottomShapes.Add(shape)

                    'and Current Shape ensure also neighborship for the member of the items
                    shape.TopShapes.Add(Me)
                    UpdatingOrder = True

                End If
            Next
        End If

    End Sub

    Public Sub InitializeNeighborship()

        'For Each items In List(i.e Start from the current block)
        For i As Integer = GlobalManager.Shapes.IndexOf(Me) + 1 To GlobalManager.Shapes.Count - 1
            Dim shape As Shape = GlobalManager.Shapes.Item(i)
            Select Case GetNeighborship(shape)
                Case Neighborship.Bottom
                    m_BottomShapes.Add(shape)
                    shape.TopShapes.Add(Me)
                    Exit For
                Case Neighborship.Top
                    m_TopShapes.Add(shape)
                    shape.BottomShapes.Add(Me)
                    Exit For
                Case Neighborship.Center
                    GlobalManager.ShapeNeighborshipEnabled = False
                    Exit Sub
            End Select
        Next
        UpdatingOrder = HasNeighbor()

    End Sub

    Private Sub FreeNeighborship()

        ' Removes this shape from each neighbor's opposite list before clearing its own lists, so
        ' no other shape keeps a link to it.
        For Each shape As Shape In BottomShapes
            If shape.TopShapes.Contains(Me) Then
                shape.TopShapes.Remove(Me)
            End If

        Next
        For Each shape As Shape In TopShapes
            If shape.BottomShapes.Contains(Me) Then
                shape.BottomShapes.Remove(Me)
            End If

        Next
        TopShapes.Clear()
        BottomShapes.Clear()

    End Sub

    Private Function GetNeighborship(ByVal value As Shape) As Neighborship
        Dim bounds As Rectangle = GetBounds()
        Dim boundsValue As Rectangle = value.GetBounds()

        ' Bottom means the other shape lies directly below: this shape's bottom equals its top and
        ' the horizontal ranges intersect per Tool.AreRangesIntersected. For example, (0,0,100,20)
        ' against (50,20,100,20) is Bottom. Equal tops give Center only when the whole location
        ' matches, and None otherwise.
        Select Case bounds.Location.Y
            Case Is < boundsValue.Location.Y
                If bounds.Bottom = boundsValue.Top AndAlso _
                   Tool.AreRangesIntersected(bounds.Left, bounds.Right, boundsValue.Left, boundsValue.Right) Then
                    Return Neighborship.Bottom
                End If
            Case Is > boundsValue.Location.Y
                If bounds.Top = boundsValue.Bottom AndAlso _
                   Tool.AreRangesIntersected(bounds.Left, bounds.Right, boundsValue.Left, boundsValue.Right) Then
                    Return Neighborship.Top
                End If
            Case Else
                If bounds.Location.Equals(boundsValue.Location) Then
                    Return Neighborship.Center
                End If
        End Select

        Return Neighborship.None
    End Function

    ''' <summary>
    ''' Initialize the neighborhood order of the shape utilizing its SendToBack function
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub UpdateOrderWithNeighbors()
        ' Runs on deselection. Starting from the bottommost shapes of the stack, it flags each
        ' shape and every shape above it with UpdatingOrder, which registers them with the
        ' manager; SendToBack clears these flags again.
        If m_TopShapes.Count = 0 AndAlso m_BottomShapes.Count = 0 Then
            Return
        End If

        If Logger.IsDebugEnabled Then
            Logger.Debug("Shape {0} (Index {1}) selection changed from True to false, then call UpdateOrderWithNeighbors.", Name, Index)
        End If

        'Create a temporary list
        Dim it As New List(Of Shape)

        ' Fill the temporary list until the length of a shape has no top and bottom shapes, 
        ' then call the innerEnablingSendToBack take the with the send to back the neighboors of shape, staking in the tmp list
        FillMostBottomList(it)

        ' For each shape of the tmp item(since we have call the for the bottom shape, this will followed all the topshapes of the current shape), 
        ' call the EnablingSendToBack of the current shape (undered by its neighboors)
        For Each shape As Shape In it
            shape.EnablingSendToBack()
        Next

    End Sub

    ''' <summary>
    ''' Initialize the order of the shape utilizing its Send to back function and the neighborship context
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Sub UpdateOrder()
        ' Walks from each bottommost shape of the stack upward, sending every unselected shape to
        ' the back of the manager's list in that order and clearing its flag. It does nothing when
        ' neighborship is off or the shape has no neighbors.
        If m_TopShapes.Count = 0 AndAlso m_BottomShapes.Count = 0 Then
            Return
        End If

        If GlobalManager.ShapeNeighborshipEnabled Then

            Dim it As New List(Of Shape)

            ' Fill the temporary list until the length of a shape has no top and bottom shapes, 
            ' then call the innerEnablingSendToBack take the with the send to back the neighboors of shape, staking in the tmp list
            FillMostBottomList(it)

            ' For each shape of the tmp item(since we have call the for the bottom shape, this will followed all the topshapes of the current shape), 
            ' call the SendToBack of the current shape (undered by its neighboors)
            For Each shape As Shape In it
                shape.SendToBack()
            Next
        Else
            Return
        End If

    End Sub

    Protected Sub FillMostBottomList(ByVal value As List(Of Shape))
        ' Follows BottomShapes down to shapes that have none and adds each such shape once; the
        ' Contains check prevents duplicates when two branches reach the same bottom shape.
        If m_BottomShapes.Count = 0 Then
            If Not value.Contains(Me) Then
                value.Add(Me)
            End If
        Else
            For Each shape As Shape In m_BottomShapes
                shape.FillMostBottomList(value)
            Next
        End If
    End Sub

    Private Sub EnablingSendToBack()
        ' Flags this shape and then, recursively, every shape above it.
        UpdatingOrder = True
        For Each s As Shape In m_TopShapes
            s.EnablingSendToBack()
        Next
    End Sub

    ''' <summary>
    ''' Send to back the shape and its neighbors
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub SendToBack()


        ' A selected shape keeps its place in the list, but its flag is still cleared and the call
        ' still passes to its top neighbors.
        If Not Selected Then
            GlobalManager.Shapes.SendToBack(Me)
        End If
        UpdatingOrder = False
        For Each s As Shape In m_TopShapes
            s.SendToBack()
        Next

    End Sub
#End Region

#Region "ShapeForm"

    Private Function GetForwardTagPolygon(ByVal rectangle() As PointF) As PointF()

        ' For the four-point rectangle (0,0),(100,0),(100,20),(0,20) the result is
        ' (0,0),(91,0),(100,10),(91,20),(0,20),(9,10): a point TagWidth deep on the right and a
        ' notch of the same depth on the left. The first half of the input fills the front, the
        ' second half the end, leaving slots for the tip and the notch.
        Dim p(rectangle.Length + 1) As PointF

        Dim halfLength As Integer = rectangle.Length \ 2
        Dim yMiddle As Single = (rectangle(2).Y - rectangle(1).Y) / 2
        Dim i As Integer
        For i = 0 To halfLength - 1
            p(i) = rectangle(i)
            p(p.Length - i - 2) = rectangle(rectangle.Length - i - 1)
        Next i
        p(p.Length - 1) = New PointF(rectangle(0).X + TagWidth, rectangle(0).Y + yMiddle)
        p(halfLength) = New PointF(rectangle(1).X, rectangle(1).Y + yMiddle)
        p(halfLength - 1).X -= TagWidth
        p(halfLength + 1).X -= TagWidth

        Return p
    End Function

    ''' <summary>
    ''' Get the Shapepolygon in case of action of type backward flag
    ''' </summary>
    ''' <param name="rectangle"></param>
    ''' <returns>Point</returns>
    ''' <remarks></remarks>
    Private Function GetBackwardTagPolygon(ByVal rectangle() As PointF) As PointF()
        ' Mirror of the forward tag: the same rectangle gives
        ' (9,0),(100,0),(91,10),(100,20),(9,20),(0,10), a point on the left and a notch on the
        ' right.
        Dim p(rectangle.Length + 1) As PointF
        Dim halfLength As Integer = rectangle.Length \ 2
        Dim yMiddle As Single = (rectangle(2).Y - rectangle(1).Y) / 2
        Dim i As Integer
        For i = 0 To halfLength - 1
            p(i) = rectangle(i)
            p(p.Length - i - 2) = rectangle(rectangle.Length - i - 1)
        Next
        p(p.Length - 1) = New PointF(rectangle(0).X, rectangle(0).Y + yMiddle)
        p(0).X += TagWidth
        p(p.Length - 2).X += TagWidth
        p(halfLength) = New PointF(rectangle(halfLength - 1).X - TagWidth, rectangle(halfLength - 1).Y + yMiddle)
        Return p
    End Function

    ''' <summary>
    ''' Get the Shapepolygon in case of action of type backward flag
    ''' </summary>
    ''' <param name="rectangle"></param>
    ''' <returns>Point</returns>
    ''' <remarks></remarks>
    Private Function GetBackwardFlagPolygon(ByVal rectangle() As PointF) As PointF()
        ' Adds one point: the same rectangle gives (9,0),(100,0),(100,20),(9,20),(0,10), a point
        ' on the left with the right side straight; the corners at indexes 0 and 3 move right by
        ' TagWidth.
        Dim p(rectangle.Length) As PointF
        Dim yMiddle As Single = (rectangle(2).Y - rectangle(1).Y) / 2
        Dim i As Integer
        For i = 0 To rectangle.Length - 1
            p(i) = rectangle(i)
        Next
        p(p.Length - 1) = New PointF(rectangle(0).X, rectangle(0).Y + yMiddle)
        p(0).X += TagWidth
        p(3).X += TagWidth
        Return p
    End Function
    ''' <summary>
    ''' Get the Shapepolygon in case of action of type ForWardFlag
    ''' </summary>
    ''' <param name="rectangle"></param>
    ''' <returns>Point</returns>
    ''' <remarks></remarks>
    Private Function GetForwardFlagPolygon(ByVal rectangle() As PointF) As PointF()

        ' The same rectangle gives (0,0),(91,0),(100,10),(91,20),(0,20): the right side becomes a
        ' point and the left side stays straight.
        Dim p(rectangle.Length) As PointF

        Dim halfLength As Integer = rectangle.Length \ 2
        Dim yMiddle As Single = (rectangle(2).Y - rectangle(1).Y) / 2

        Dim i As Integer
        For i = 0 To halfLength - 1
            p(i) = rectangle(i)
            p(p.Length - i - 1) = rectangle(rectangle.Length - i - 1)
        Next i
        p(halfLength) = New PointF(rectangle(halfLength - 1).X, rectangle(halfLength - 1).Y + yMiddle)
        p(halfLength - 1).X -= TagWidth
        p(halfLength + 1).X -= TagWidth

        Return p
    End Function

    Private Function AdjustBackwardTagPolygon(ByVal ps As PointF(), ByVal value As Single, ByVal triangleRatio As Single) As PointF()

        ' Rebuilds the tag on the base rectangle, widened by the scaled offset and shifted right
        ' by half of it. It then moves the left tip (the last point) and the right notch (the
        ' middle point) left by that same offset.
        Dim r As RectangleF = GetBaseRectangle(ps, value)
        triangleRatio *= value

        r.X += CSng(0.5 * triangleRatio)
        r.Width += triangleRatio

        Dim p As PointF() = GetPolygon(r)
        p(p.Length - 1).X -= triangleRatio
        p((p.Length - 1) \ 2).X -= triangleRatio
        Return p

    End Function

    Private Function AdjustForwardTagPolygon(ByVal ps As PointF(), ByVal value As Single, ByVal triangleRatio As Single) As PointF()


        ' Widens the base rectangle by the scaled offset and shifts it left by one and a half
        ' offsets; the left notch (the last point) and the right tip (the middle point) then move
        ' right by the offset.
        Dim r As RectangleF = GetBaseRectangle(ps, value)
        triangleRatio *= value
        r.Width += triangleRatio
        r.X -= CSng(1.5 * triangleRatio)

        Dim p As PointF() = GetPolygon(r)
        p(p.Length - 1).X += triangleRatio
        p((p.Length - 1) \ 2).X += triangleRatio
        Return p

    End Function

    Private Function AdjustBackwardFlagPolygon(ByVal ps As PointF(), ByVal value As Single, ByVal triangleRatio As Single) As PointF()

        ' Only the left tip, the last point, moves further left by the scaled offset.
        Dim p As PointF() = GetPolygon(GetBaseRectangle(ps, value))
        triangleRatio *= value
        p(p.Length - 1).X -= triangleRatio
        Return p

    End Function

    Private Function GetBaseRectangle(ByVal ps As PointF(), ByVal value As Single) As RectangleF
        ' Grows the bounds by value on every side; GetBoundsF includes its zoom width margin.
        Dim r As RectangleF = GetBoundsF(ps)
        Return New RectangleF(r.X - value, r.Y - value, r.Width + 2 * value, r.Height + 2 * value)
    End Function

    Private Function AdjustForwardFlagPolygon(ByVal ps As PointF(), ByVal value As Single, ByVal triangleRatio As Single) As PointF()
        Dim p As PointF() = GetPolygon(GetBaseRectangle(ps, value))
        triangleRatio *= value
        ' For the five-point forward flag the middle index (5 - 1) \ 2 = 2 is the right tip, which
        ' moves right by the scaled offset.
        p((p.Length - 1) \ 2).X += triangleRatio
        Return p
    End Function

#End Region

#Region "ShapeForm"
    Protected Function GetClientArea() As Rectangle
        ' Returns the bounds minus the tag points and notches: a forward tag at X 0 with width 100
        ' gives X 9 and width 82.
        Dim r As Rectangle = GetBounds()
        Select Case Me.ShapeForm
            Case ShapeForm.ForwardFlag
                r.Width -= TagWidth
            Case ShapeForm.ForwardTag, ShapeForm.BackwardTag
                r.Width -= 2 * TagWidth
                r.X += TagWidth
            Case ShapeForm.BackwardFlag
                r.Width -= TagWidth
                r.X += TagWidth
        End Select

        Return r
    End Function

#End Region

    Public Sub Union(ByVal value As Region)
        If Not Disposed Then
            ' Adds this shape's exact region into value; a disposed shape adds nothing.
            value.Union(m_Region)
        End If
    End Sub

    Private Function IsVisible(ByVal p As Point) As Boolean
        Try
            ' Any exception from the region test counts as outside.
            Return m_Region.IsVisible(p)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Overridable Sub Refresh()
    End Sub

End Class
End Namespace
