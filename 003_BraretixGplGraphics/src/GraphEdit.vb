Imports System.ComponentModel
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Flows
Imports Braretix.Gpl.Graphics.Edit

Public Partial Class GraphEdit
    Inherits UserControl

#Region "Windows APIs"
    'Specify get double click elapsed time Windows function.
    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="GetDoubleClickTime", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Public Shared Function GetDoubleClickTime() As Integer
    End Function

#End Region

#Region "Events"
    'Specific events

    'Description missing
    Public Event PropertyChanged(sender As Object, e As Braretix.Gpl.Model.PropertyChangedEventArgs)

    ''' <summary>
    ''' This event is triggered when the user changes a parameter of an item.
    ''' </summary>
    ''' <param name="sender">The graph editor instance that has fired the event.</param><param name="e">The changing parameter arguments.</param>
    ''' <remarks>This event occurs only when a logical value changes and a
    ''' the property is setable. Champs that are read, invisibleProperty or not
    ''' browsable does not trigger this event.</remarks>
    Public Event PropertyChanging(sender As Object, e As Braretix.Gpl.Graphics.Edit.Events.PropertyChangingEventArgs)

    'Description missing
    Public Event LinkCreating(sender As Object, e As Braretix.Gpl.Graphics.Edit.Events.LinksCreatingEventArgs)

    'Description missing
    Public Event ObjectsPropertyChanged(sender As Object, e As Braretix.Gpl.Graphics.Edit.Events.ObjectsPropertyChangedEventArgs)

    'Description missing
    Public Event ShapeCopy(sender As Object, e As Braretix.Gpl.Graphics.Edit.Events.ShapeCopyCollectionEventArgs)

    ''' <summary>
    ''' This event is triggered when the user changes the selected objects.
    ''' </summary>
    ''' <param name="sender">The graph editor instance that as fired the event.</param><param name="e">The selected shape arguments.</param>
    ''' <remarks>This event is raised once when multiple parameters change.
    ''' </remarks>
    Public Event SelectedShapesChanged(sender As Object, e As Braretix.Gpl.Graphics.Edit.Events.SelectionChangedEventArgs)

    'Description missing
    Public Event SelectedLinksChanged(sender As Object, e As Braretix.Gpl.Graphics.Edit.Events.SelectionChangedEventArgs)

    'Description missing
    Public Event SelectedMasterChanged(sender As Object, e As Braretix.Gpl.Graphics.Edit.Events.SelectMasterChangedEventArgs)

    'Description missing
    Public Event SelectedRegionChanged(sender As Object, e As Braretix.Gpl.Graphics.Edit.Events.SelectionRegionChangedEventArgs)

    ''' <summary>
    ''' Event raised when the link has been reconnected by a new input or output port.
    ''' </summary>
    Public Event LinkReconnected(sender As Object, e As Braretix.Gpl.Graphics.Edit.Events.LinkReconnectedEventArgs)

    ''' <summary>
    ''' Event raised when the page has been fully loaded.
    ''' </summary>
    Public Event PageLoaded(sender As Object, e As EventArgs)

#End Region

    ''' <summary>
    ''' Because the field is WithEvents, each assignment through GlobalManager moves every
    ''' Handles m_GlobalManager handler below from the old instance to the new one. Setting it
    ''' to Nothing, as Dispose does, leaves those handlers attached to nothing.
    ''' </summary>
    Dim WithEvents m_GlobalManager As Braretix.Gpl.Graphics.Edit.GlobalManager
    Dim m_TimerResizeCount As Integer = 0

#Region "Update control parameters"
    ''' <summary>
    ''' Indicates whether to draw the grid on the page.
    ''' </summary>
    <Category("Braretix"), DefaultValue(True), Description("Indicates whether to draw the grid on the page.")> _
    Public Property GridVisible() As Boolean
        Get
            ' Like almost every member here, this reads GlobalManager without a Nothing test.
            ' It may only be used after the constructor has finished and before Dispose clears
            ' the field.
            Return GlobalManager.GridVisible
        End Get
        Set(value As Boolean)
            GlobalManager.GridVisible = value
        End Set
    End Property

    ''' <summary>
    ''' Displays Far (input port) Debug Values
    ''' </summary>
    <Category("Braretix"), Description("Displays Far (input port) Debug Values")> _
    Public Property DisplayFarDebugValues() As Boolean
        Get
            Return GlobalManager.DisplayFarDebugValues
        End Get
        Set(value As Boolean)
            GlobalManager.DisplayFarDebugValues = value
        End Set
    End Property

    ''' <summary>
    ''' The scrollbar large change ratio to total value
    ''' </summary>
    <Category("Braretix"), DefaultValue(0.3), Description("The scrollbar large change ratio to total value")> _
    Public Property ScrollBarLargeChangeRatio() As Single
        Get
            Return GlobalManager.ScrollBarLargeChangeRatio
        End Get
        Set(value As Single)
            ' Only ratios strictly between 0 and 1 are stored. For example 0.3 is kept, while
            ' 0, 1.0 or -2 are ignored and the previous ratio stays.
            If Not (value <= 0 OrElse value >= 1) Then
                GlobalManager.ScrollBarLargeChangeRatio = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Displays rounded debug values
    ''' </summary>
    ''' <remarks>The default state is "on"</remarks>
    <Category("Braretix"), DefaultValue(True), Description("Displays rounded debug values")> _
    Public Property PrintRoundValue() As Boolean
        Get
            Return GlobalManager.PrintRoundValue
        End Get
        Set(value As Boolean)
            GlobalManager.PrintRoundValue = value
        End Set
    End Property

    ''' <summary>
    ''' Precision about rounded value
    ''' </summary>
    <Category("Braretix"), DefaultValue(4), Description("Precision about rounded value")> _
    Public Property RoundValuePrecision() As Integer
        Get
            Return GlobalManager.RoundValuePrecision
        End Get
        Set(value As Integer)
            GlobalManager.RoundValuePrecision = value
        End Set
    End Property

    ''' <summary>
    ''' The scrollbar small change ratio to large change value
    ''' </summary>
    <Category("Braretix"), DefaultValue(0.5), Description("The scrollbar small change ratio to large change value")> _
    Public Property ScrollBarSmallChangeRatio() As Single
        Get
            Return GlobalManager.ScrollBarSmallChangeRatio
        End Get
        Set(value As Single)
            ' Same range rule as the large change ratio: strictly between 0 and 1, otherwise
            ' the value is ignored and the old one kept.
            If Not (value <= 0 OrElse value >= 1) Then
                GlobalManager.ScrollBarSmallChangeRatio = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The font used in graph.
    ''' </summary>
    Public Overrides Property Font() As Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(value As Drawing.Font)
            MyBase.Font = value
            ' This setter also runs from InitializeComponent, before the constructor has
            ' created GlobalManager, so it must accept Nothing. The base Font is still stored
            ' and is later passed to the GlobalManager constructor.
            If GlobalManager IsNot Nothing Then
                GlobalManager.Font = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is the document to be displayed.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Property Document() As IDrawingDocument
        Get
            ' Assigning to the property name sets the getter's return value.
            Document = GlobalManager.Document
        End Get
        Set(value As IDrawingDocument)
            GlobalManager.Document = value
        End Set
    End Property

    ''' <summary>
    ''' Zoom the region that is displayed.
    ''' </summary>
    <Category("Braretix"), Description("Zoom the graphic region"), DefaultValue(100)>
    Public Property Zoom() As Integer
        Get
            ' CInt rounds to the nearest integer, so a Percent of 0.333 reads back as a Zoom
            ' of 33.
            Zoom = CInt(GlobalManager.Percent * 100)
        End Get
        Set(value As Integer)
            If value > 0 Then
                ' The / operator divides in floating point, so 150 becomes Percent 1.5 and 33
                ' becomes 0.33. Values of zero or below are ignored and the zoom stays as it
                ' was.
                GlobalManager.Percent = value / 100
            End If
        End Set
    End Property

    ''' <summary>
    ''' Determine whether a link is displayed horizontally. (The default setting is true)
    ''' </summary>
    <Category("Braretix"), Description("Link Mode")> _
    Public Property IsBasicLinkMode() As Boolean
        Get
            IsBasicLinkMode = GlobalManager.IsBasicLinkMode
        End Get
        Set(value As Boolean)
            GlobalManager.IsBasicLinkMode = value
        End Set
    End Property

    ''' <summary>
    ''' The editor page size.
    ''' </summary>
    <Category("Braretix"), Description("The page size")> _
    Public Property PageSize() As Drawing.Size
        Get
            PageSize = GlobalManager.Size(Enums.Sizes.Page)
        End Get
        Set(value As Drawing.Size)
            ' GlobalManager is Nothing after Dispose. A page size assigned then is ignored
            ' rather than failing.
            If GlobalManager Is Nothing Then
                Exit Property
            End If

            ' The layout is recomputed only when the size really changes, so assigning the
            ' same page size again does nothing.
            If Not GlobalManager.Size(Enums.Sizes.Page).Equals(value) Then
                GlobalManager.Size(Enums.Sizes.Page) = value
                GlobalManager.WindowResize(Me.ClientSize, Me.Size, True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The grid size displayed in the editor method.
    ''' </summary>
    <Category("Braretix"), Description("The grid size in the background")> _
    Public Property GridSize() As Drawing.Size
        Get
            GridSize = GlobalManager.Size(Enums.Sizes.Grid)
        End Get
        Set(value As Drawing.Size)
            GlobalManager.Size(Enums.Sizes.Grid) = value
        End Set
    End Property

    ''' <summary>
    ''' The selection color.
    ''' </summary>
    <Category("Braretix"), Description("The color with alpha component for selected region followed mouse move event.")> _
    Public Property MouseSelectColor() As Drawing.Color
        Get
            MouseSelectColor = GlobalManager.Color(Enums.Colors.MouseSelect)
        End Get
        Set(value As Drawing.Color)
            GlobalManager.Color(Enums.Colors.MouseSelect) = value
        End Set
    End Property

    ''' <summary>
    ''' The foreground color(text) of block.
    ''' </summary>
    <Category("Braretix"), Description("The shape foreground (text) color")> _
    Public Property ShapeForeColor() As Drawing.Color
        Get
            ShapeForeColor = GlobalManager.Color(Enums.Colors.ShapeFore)
        End Get
        Set(value As Drawing.Color)
            GlobalManager.Color(Enums.Colors.ShapeFore) = value
        End Set
    End Property

    ''' <summary>
    ''' The foreground color of grid.
    ''' </summary>
    <Category("Braretix"), Description("The grid color")> _
    Public Property GridColor() As Drawing.Color
        Get
            GridColor = GlobalManager.Color(Enums.Colors.GridFore)
        End Get
        Set(value As Drawing.Color)
            GlobalManager.Color(Enums.Colors.GridFore) = value
        End Set
    End Property

    ''' <summary>
    ''' The background color of grid.
    ''' </summary>
    <Category("Braretix"), Description("The grid back color")> _
    Public Property GridBackColor() As Drawing.Color
        Get
            GridBackColor = GlobalManager.Color(Enums.Colors.GridBack)
        End Get
        Set(value As Drawing.Color)
            GlobalManager.Color(Enums.Colors.GridBack) = value
        End Set
    End Property

    ''' <summary>
    ''' The background color of block.
    ''' </summary>
    <Category("Braretix"), Description("The block background color")> _
    Public Property ShapeBackColor() As Drawing.Color
        Get
            ShapeBackColor = GlobalManager.Color(Enums.Colors.ShapeBack)
        End Get
        Set(value As Drawing.Color)
            GlobalManager.Color(Enums.Colors.ShapeBack) = value
        End Set
    End Property

    ''' <summary>
    ''' The rectangle background color that defines a block.
    ''' </summary>
    <Category("Braretix"), Description("The block border color")> _
    Public Property ShapeBordeColor() As Drawing.Color
        Get
            ShapeBordeColor = GlobalManager.Color(Enums.Colors.ShapeBord)
        End Get
        Set(value As Drawing.Color)
            GlobalManager.Color(Enums.Colors.ShapeBord) = value
        End Set
    End Property

    ''' <summary>
    ''' The background color of shape field.
    ''' </summary>
    <Category("Braretix"), Description("The shape select color")> _
    Public Property ShapeSelectColor() As Drawing.Color
        Get
            ShapeSelectColor = GlobalManager.Color(Enums.Colors.ShapeSelect)
        End Get
        Set(value As Drawing.Color)
            GlobalManager.Color(Enums.Colors.ShapeSelect) = value
        End Set
    End Property

    ''' <summary>
    ''' The background color of master shape.
    ''' </summary>
    <Category("Braretix"), Description("The shape select color")> _
    Public Property ShapeSelectMasterColor() As System.Drawing.Color
        Get
            Return GlobalManager.Color(Enums.Colors.ShapeSelectMaster)
        End Get

        Set(value As System.Drawing.Color)
            GlobalManager.Color(Enums.Colors.ShapeSelectMaster) = value
        End Set
    End Property

    ''' <summary>
    ''' The background color of shape field.
    ''' </summary>
    <Category("Braretix"), Description("The block field background color")> _
    Public Property ShapeFieldBackColor() As Drawing.Color
        Get
            ShapeFieldBackColor = GlobalManager.Color(Enums.Colors.ShapeFieldBack)
        End Get
        Set(value As Drawing.Color)
            GlobalManager.Color(Enums.Colors.ShapeFieldBack) = value
        End Set
    End Property

    ''' <summary>
    ''' The number of points that define the edge of shape.
    ''' </summary>
    ''' <remarks>Refers to the number of points that define the edge of shape.
    ''' 4 for rectangle, 8 for a rectangle with rounded corners.
    ''' </remarks>
    <Category("Braretix"), DefaultValue(9), Description("The number of points that defines round-edged of the block rectangle")> _
    Public Property BlockRounder() As Integer
        Get
            Return GlobalManager.BlockRounder
        End Get
        Set(value As Integer)
            GlobalManager.BlockRounder = value
        End Set
    End Property

    ''' <summary>
    ''' Determine whether a shape's location aligns to grid points.
    ''' </summary>
    <Category("Braretix"), DefaultValue(True), Description("Detrmine whether a shape's location is aligned to grided points")> _
    Public Property IsSnapOn() As Boolean
        Get
            IsSnapOn = GlobalManager.IsSnapOn
        End Get
        Set(value As Boolean)
            GlobalManager.IsSnapOn = value
        End Set
    End Property

    ''' <summary>
    ''' The last selected Shape.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property SelectedShape() As Braretix.Gpl.Graphics.Shapes.Shape
        Get
            Return GlobalManager.SelectedShape
        End Get
    End Property

    ''' <summary>
    ''' The selected shape collection.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property SelectedShapes() As Braretix.Gpl.Graphics.Shapes.ShapeSelectCollection
        Get
            Return GlobalManager.SelectedShapes
        End Get
    End Property


    ''' <summary>
    ''' All shape. (Shape contains, block, input and output port)
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Shapes() As Braretix.Gpl.Graphics.Shapes.ShapeCollection
        Get
            Return GlobalManager.Shapes
        End Get
    End Property

    ''' <summary>
    ''' All links.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Links() As Braretix.Gpl.Graphics.Edit.Links.LinkDictionary
        Get
            Return GlobalManager.Links
        End Get
    End Property

    ''' <summary>
    ''' The selected link collection.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property SelectedLinks() As Braretix.Gpl.Graphics.Edit.Links.LinkDictionary
        Get
            Return GlobalManager.SelectedLinks
        End Get
    End Property

    ''' <summary>
    ''' Update the page when delay update is ended.
    ''' </summary>
    ''' <remarks>Use this when update was disabled with a call to BeginUpdate.</remarks>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Sub EndUpdate()
        GlobalManager.EndUpdate()
    End Sub

    ''' <summary>
    ''' Turn repaint on the page to off and delay updating.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Sub BeginUpdate()
        ' Pair each call with EndUpdate.
        GlobalManager.BeginUpdate()
    End Sub

    ''' <summary>
    ''' The link background color.
    ''' </summary>
    <Category("Braretix"), Description("The link background color")> _
    Public Property LinkBackColor() As Drawing.Color
        Get
            LinkBackColor = GlobalManager.Color(Enums.Colors.LinkBack)
        End Get
        Set(value As Drawing.Color)
            GlobalManager.Color(Enums.Colors.LinkBack) = value
        End Set
    End Property

    ''' <summary>
    ''' The background color of the selected link.
    ''' </summary>
    <Category("Braretix"), Description("The selected link background color")> _
    Public Property LinkSelectColor() As Drawing.Color
        Get
            LinkSelectColor = GlobalManager.Color(Enums.Colors.LinkSelect)
        End Get
        Set(value As Drawing.Color)
            GlobalManager.Color(Enums.Colors.LinkSelect) = value
        End Set
    End Property

    ''' <summary>
    ''' The port field background color.
    ''' </summary>
    <Category("Braretix"), Description("The port field background color")> _
    Public Property PortFieldBackColor() As Drawing.Color
        Get
            PortFieldBackColor = GlobalManager.Color(Enums.Colors.PortFieldBack)
        End Get
        Set(value As Drawing.Color)
            GlobalManager.Color(Enums.Colors.PortFieldBack) = value
        End Set
    End Property

    ''' <summary>
    ''' The field border color of port.
    ''' </summary>
    <Category("Braretix"), Description("The port borde color")> _
    Public Property PortBordeColor() As Drawing.Color
        Get
            PortBordeColor = GlobalManager.Color(Enums.Colors.PortFieldBorde)
        End Get
        Set(value As Drawing.Color)
            GlobalManager.Color(Enums.Colors.PortFieldBorde) = value
        End Set
    End Property

    ''' <summary>
    ''' The background color of port.
    ''' </summary>
    <Category("Braretix"), Description("The port background color")> _
    Public Property PortBackColor() As Drawing.Color
        Get
            PortBackColor = GlobalManager.Color(Enums.Colors.PortBack)
        End Get
        Set(value As Drawing.Color)
            GlobalManager.Color(Enums.Colors.PortBack) = value
        End Set
    End Property

#End Region

#Region "Shared Private variables"

    'Define the ticks that are elapsed within a double click.
    Private m_MouseClickTicks As Long
    ''' <summary>
    ''' GetDoubleClickTime returns milliseconds, and a DateTime tick is 100 nanoseconds, so one
    ''' millisecond is 10,000 ticks. With a 500 ms system setting this field holds 5,000,000
    ''' ticks. It is read once, when the instance is built, so a later change of the system
    ''' setting is not seen by this control.
    ''' </summary>
    Private m_MouseDoubleClickTicks As Long = SystemInformation.DoubleClickTime * 10000L

    Friend Property GlobalManager() As Braretix.Gpl.Graphics.Edit.GlobalManager
        Get
            GlobalManager = m_GlobalManager
        End Get
        Set(value As Braretix.Gpl.Graphics.Edit.GlobalManager)
            ' Assigning here writes the WithEvents field, so the event wiring follows the new
            ' instance.
            m_GlobalManager = value
        End Set
    End Property

#End Region

#Region "Property methods and functions for serialization"

    ''' <summary>
    ''' Determine scrollbars move speed
    ''' </summary>
    <Category("Braretix"), Description("Determine scrollbars move speed")> _
    Public Property ScrollbarSpeed() As Single
        Get
            ScrollbarSpeed = GlobalManager.ScrollbarSpeed
        End Get
        Set(value As Single)
            GlobalManager.ScrollbarSpeed = value
        End Set
    End Property

    ''' <summary>
    ''' Specifies which actions are locked in the editor.
    ''' </summary>
    <Category("Braretix"), Description("Specifies which actions are locked in the editor.")> _
    Public Property LockType() As EditorLockType
        Get
            Return GlobalManager.LockType
        End Get
        Set(value As EditorLockType)
            GlobalManager.LockType = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
        ' Editor1 fills the whole control, so it is given this control's BackColor here and
        ' again on every later change in GraphEdit_BackColorChanged.
        Editor1.BackColor = BackColor
        ' GlobalManager is built after InitializeComponent because it is handed the child
        ' controls created there. It is built before InitializeButtons, which reads
        ' DeveloppingComponent from it. InitializeComponent assigns Font before this line
        ' runs, which is why the Font setter tests for Nothing.
        GlobalManager = New Braretix.Gpl.Graphics.Edit.GlobalManager(Font, Editor1, Corner, HScrollBar1, VScrollBar1)
        InitializeButtons()
    End Sub


    'You can call this to initiation each proterty with its
    ' default value.
    ''' <summary>
    ''' Indicates whether the PageSize has been set to a value different that the default value.
    ''' </summary>
    ''' <remarks>PageSize can be serialized.</remarks>
    Public Function ShouldSerializeWorkSpaceSize() As Boolean
        Return Not GlobalManager.Size(Enums.Sizes.Page).Equals(GlobalManager.DefaultSize(Enums.Sizes.Page))
    End Function

    ''' <summary>
    ''' Reset to factory default value of PageSize
    ''' </summary>
    Public Sub ResetWorkSpaceSize()
        GlobalManager.Size(Enums.Sizes.Page) = GlobalManager.DefaultSize(Enums.Sizes.Page)
    End Sub

    ''' <summary>
    ''' Indicates whether the ScrollbarSpeed has been set to a value different that the default value.
    ''' </summary>
    ''' <remarks>ScrollbarSpeed can be serialized.</remarks>
    Public Function ShouldSerializeScrollbarSpeed() As Boolean
        ' The Windows Forms designer pairs ShouldSerialize and Reset methods with a property
        ' by name. ScrollbarSpeed has no DefaultValue attribute, so this method alone decides
        ' whether its value is written into designer code. ResetScrollbarSpeed backs the
        ' property grid's Reset command.
        Return Not GlobalManager.ScrollbarSpeed.Equals(GlobalManager.DefaultScrollbarSpeed)
    End Function

    ''' <summary>
    ''' Reset to factory default value of ScrollbarSpeed
    ''' </summary>
    Public Sub ResetScrollbarSpeed()
        GlobalManager.ScrollbarSpeed = GlobalManager.DefaultScrollbarSpeed
    End Sub

    ''' <summary>
    ''' Indicates whether the GridSize has been set to a value different that the default value.
    ''' </summary>
    ''' <remarks>GridSize can be serialized.</remarks>
    Public Function ShouldSerializeGridSize() As Boolean
        ' Size.Equals compares both width and height, so a change in either one causes the
        ' grid size to be serialized.
        Return Not GlobalManager.Size(Enums.Sizes.Grid).Equals( _
                                                GlobalManager.DefaultSize(Enums.Sizes.Grid))
    End Function

    ''' <summary>
    ''' Reset to factory default value of GridSize
    ''' </summary>
    Public Sub ResetGridSize()
        GlobalManager.Size(Enums.Sizes.Grid) = GlobalManager.DefaultSize(Enums.Sizes.Grid)
    End Sub

    ''' <summary>
    ''' Indicates whether the MouseSelectColor has been set to a value different that the default value.
    ''' </summary>
    ''' <remarks>MouseSelectColor can be serialized.</remarks>
    Public Function ShouldSerializeMouseSelectColor() As Boolean
        Return Not GlobalManager.Color(Enums.Colors.MouseSelect).Equals( _
                                                GlobalManager.DefaultColor(Enums.Colors.MouseSelect))
    End Function

    ''' <summary>
    ''' Reset to factory default value of MouseSelectColor
    ''' </summary>
    Public Sub ResetMouseSelectionColor()
        GlobalManager.Color(Enums.Colors.MouseSelect) = GlobalManager.DefaultColor(Enums.Colors.MouseSelect)
    End Sub

    ''' <summary>
    ''' Indicates whether the GridBackColor has been set to a value different that the default value.
    ''' </summary>
    ''' <remarks>GridBackColor can be serialized.</remarks>
    Public Function ShouldSerializeGridBackColor() As Boolean
        Return Not GlobalManager.Color(Enums.Colors.GridBack).Equals( _
                                                GlobalManager.DefaultColor(Enums.Colors.GridBack))
    End Function

    ''' <summary>
    ''' Reset to factory default value of GridBackColor
    ''' </summary>
    Public Sub ResetGridBackColor()
        GlobalManager.Color(Enums.Colors.GridBack) = GlobalManager.DefaultColor(Enums.Colors.GridBack)
    End Sub

    ''' <summary>
    ''' Indicates whether the GridColor has been set to a value different that the default value.
    ''' </summary>
    ''' <remarks>GridColor can be serialized.</remarks>
    Public Function ShouldSerializeGridColor() As Boolean
        Return Not GlobalManager.Color(Enums.Colors.GridFore).Equals( _
                                                GlobalManager.DefaultColor(Enums.Colors.GridFore))
    End Function

    ''' <summary>
    ''' Reset to factory default value of GridColor
    ''' </summary>
    Public Sub ResetGridColor()
        GlobalManager.Color(Enums.Colors.GridFore) = GlobalManager.DefaultColor(Enums.Colors.GridFore)
    End Sub

    ''' <summary>
    ''' Indicates whether the ShapeBackColor has been set to a value different that the default value.
    ''' </summary>
    ''' <remarks>ShapeBackColor can be serialized.</remarks>
    Public Function ShouldSerializeShapeBackColor() As Boolean
        Return Not GlobalManager.Color(Enums.Colors.ShapeBack).Equals( _
                                                GlobalManager.DefaultColor(Enums.Colors.ShapeBack))
    End Function

    ''' <summary>
    ''' Reset to factory default value of ShapeBackColor
    ''' </summary>
    Public Sub ResetShapeBackColor()
        GlobalManager.Color(Enums.Colors.ShapeBack) = GlobalManager.DefaultColor(Enums.Colors.ShapeBack)
    End Sub

    ''' <summary>
    ''' Indicates whether the BlockFieldBackColor has been set to a value different that the default value.
    ''' </summary>
    ''' <remarks>BlockFieldBackColor can be serialized.</remarks>
    Public Function ShouldSerializeBlockFieldBackColor() As Boolean
        Return Not GlobalManager.Color(Enums.Colors.ShapeFieldBack).Equals( _
                                                GlobalManager.DefaultColor(Enums.Colors.ShapeFieldBack))
    End Function

    ''' <summary>
    ''' Reset to factory default value of BlockFieldBackColor
    ''' </summary>
    Public Sub ResetBlockFieldBackColor()
        GlobalManager.Color(Enums.Colors.ShapeFieldBack) = GlobalManager.DefaultColor(Enums.Colors.ShapeFieldBack)
    End Sub

    ''' <summary>
    ''' Indicates whether the BlockBordeColor has been set to a value different that the default value.
    ''' </summary>
    ''' <remarks>BlockBordeColor can be serialized.</remarks>
    Public Function ShouldSerializeShapeBordeColor() As Boolean
        Return Not GlobalManager.Color(Enums.Colors.ShapeBord).Equals( _
                                                GlobalManager.DefaultColor(Enums.Colors.ShapeBord))
    End Function

    ''' <summary>
    ''' Reset to factory default value of BlockBordeColor
    ''' </summary>
    Public Sub ResetBlockBordeColor()
        GlobalManager.Color(Enums.Colors.ShapeBord) = GlobalManager.DefaultColor(Enums.Colors.ShapeBord)
    End Sub

    ''' <summary>
    ''' Indicates whether the BlockRounder has been set to a value different that the default value.
    ''' </summary>
    ''' <remarks>BlockRounder can be serialized.</remarks>
    Public Function ShouldSerializeBlockRounder() As Boolean
        Return Not GlobalManager.BlockRounder.Equals( _
                                                GlobalManager.DefaultBlockRounder)
    End Function

    ''' <summary>
    ''' Reset to factory default value of BlockRounder
    ''' </summary>
    Public Sub ResetBlockRounder()
        GlobalManager.BlockRounder = GlobalManager.DefaultBlockRounder
    End Sub

    ''' <summary>
    ''' Indicates whether the DisplayFarDebugValues has been set to a value different that the default value.
    ''' </summary>
    ''' <remarks>DisplayFarDebugValues can be serialized.</remarks>
    Public Function ShouldSerializeDisplayFarDebugValues() As Boolean
        ' DisplayFarDebugValues treats False as its default, so the designer writes the value
        ' only when it is True.
        Return Not GlobalManager.DisplayFarDebugValues.Equals(False)
    End Function

    ''' <summary>
    ''' Reset to factory default value of DisplayFarDebugValues
    ''' </summary>
    Public Sub ResetDisplayFarDebugValues()
        GlobalManager.DisplayFarDebugValues = False
    End Sub

    ''' <summary>
    ''' Indicates whether the IsBasicLinkMode has been set to a value different that the default value.
    ''' </summary>
    ''' <remarks>IsBasicLinkMode can be serialized.</remarks>
    Public Function ShouldSerializeIsBasicLinkMode() As Boolean
        ' IsBasicLinkMode treats True as its default, so the designer writes the value only
        ' when it is False.
        Return Not GlobalManager.IsBasicLinkMode.Equals(True)
    End Function

    ''' <summary>
    ''' Reset to factory default value of IsBasicLinkMode
    ''' </summary>
    Public Sub ResetIsBasicLinkMode()
        GlobalManager.IsBasicLinkMode = True
    End Sub

    ''' <summary>
    ''' Indicates whether the BlockForeColor has been set to a value different that the default value.
    ''' </summary>
    ''' <remarks>BlockForeColor can be serialized.</remarks>
    Public Function ShouldSerializeShapeForeColor() As Boolean
        Return Not GlobalManager.Color(Enums.Colors.ShapeFore).Equals( _
                                                GlobalManager.DefaultColor(Enums.Colors.ShapeFore))
    End Function

    ''' <summary>
    ''' Reset to factory default value of BlockForeColor
    ''' </summary>
    Public Sub ResetShapeForeColor()
        GlobalManager.Color(Enums.Colors.ShapeFore) = GlobalManager.DefaultColor(Enums.Colors.ShapeFore)
    End Sub

    ''' <summary>
    ''' Indicates whether the BlockSelectColor has been set to a value different that the default value.
    ''' </summary>
    ''' <remarks>BlockSelectColor can be serialized.</remarks>
    Public Function ShouldSerializeShapeSelectColor() As Boolean
        Return Not GlobalManager.Color(Enums.Colors.ShapeSelect).Equals( _
                                                GlobalManager.DefaultColor(Enums.Colors.ShapeSelect))
    End Function

    ''' <summary>
    ''' Reset to factory default value of BlockSelectColor
    ''' </summary>
    Public Sub ResetShapeSelectColor()
        GlobalManager.Color(Enums.Colors.ShapeSelect) = GlobalManager.DefaultColor(Enums.Colors.ShapeSelect)
    End Sub

    ''' <summary>
    ''' Indicates whether the LinkBackColor has been set to a value different that the default value.
    ''' </summary>
    ''' <remarks>LinkBackColor can be serialized.</remarks>
    Public Function ShouldSerializeLinkBackColor() As Boolean
        Return Not GlobalManager.Color(Enums.Colors.LinkBack).Equals( _
                                                GlobalManager.DefaultColor(Enums.Colors.LinkBack))
    End Function

    ''' <summary>
    ''' Reset to factory default value of LinkBackColor
    ''' </summary>
    Public Sub ResetLinkBackColor()
        GlobalManager.Color(Enums.Colors.LinkBack) = GlobalManager.DefaultColor(Enums.Colors.LinkBack)
    End Sub

    ''' <summary>
    ''' Indicates whether the LinkSelectColor has been set to a value different that the default value.
    ''' </summary>
    ''' <remarks>LinkSelectColor can be serialized.</remarks>
    Public Function ShouldSerializeLinkSelectColor() As Boolean
        Return Not GlobalManager.Color(Enums.Colors.LinkSelect).Equals( _
                                                GlobalManager.DefaultColor(Enums.Colors.LinkSelect))
    End Function

    ''' <summary>
    ''' Reset to factory default value of LinkSelectColor
    ''' </summary>
    Public Sub ResetLinkSelectColor()
        GlobalManager.Color(Enums.Colors.LinkSelect) = GlobalManager.DefaultColor(Enums.Colors.LinkSelect)
    End Sub

    ''' <summary>
    ''' Indicates whether the ShapeSelectMasterColor has been set to a value different that the default value.
    ''' </summary>
    ''' <remarks>ShapeSelectMasterColor can be serialized.</remarks>
    Public Function ShouldSerializeShapeSelectMasterColor() As Boolean
        Return Not GlobalManager.Color(Enums.Colors.ShapeSelectMaster).Equals( _
                                                GlobalManager.DefaultColor(Enums.Colors.ShapeSelectMaster))
    End Function

    ''' <summary>
    ''' Reset to factory default value of ShapeSelectMasterColor
    ''' </summary>
    Public Sub ResetShapeSelectMasterColor()
        GlobalManager.Color(Enums.Colors.ShapeSelectMaster) = GlobalManager.DefaultColor(Enums.Colors.ShapeSelectMaster)
    End Sub

    ''' <summary>
    ''' Indicates whether the PortFieldBackColor has been set to a value different that the default value.
    ''' </summary>
    ''' <remarks>PortFieldBackColor can be serialized.</remarks>
    Public Function ShouldSerializePortFieldBackColor() As Boolean
        Return Not GlobalManager.Color(Enums.Colors.PortFieldBack).Equals( _
                                                GlobalManager.DefaultColor(Enums.Colors.PortFieldBack))
    End Function

    ''' <summary>
    ''' Reset to factory default value of PortFieldBackColor
    ''' </summary>
    Public Sub ResetPortFieldBackColor()
        GlobalManager.Color(Enums.Colors.PortFieldBack) = GlobalManager.DefaultColor(Enums.Colors.PortFieldBack)
    End Sub

    ''' <summary>
    ''' Indicates whether the PortBordeColor has been set to a value different that the default value.
    ''' </summary>
    ''' <remarks>PortBordeColor can be serialized.</remarks>
    Public Function ShouldSerializePortBordeColor() As Boolean
        Return Not GlobalManager.Color(Enums.Colors.PortFieldBorde).Equals( _
                                                GlobalManager.DefaultColor(Enums.Colors.PortFieldBorde))
    End Function

    ''' <summary>
    ''' Reset to factory default value of PortBordeColor
    ''' </summary>
    Public Sub ResetPortBordeColor()
        GlobalManager.Color(Enums.Colors.PortFieldBorde) = GlobalManager.DefaultColor(Enums.Colors.PortFieldBorde)
    End Sub

    ''' <summary>
    ''' Indicates whether the PortBackColor has been set to a value different that the default value.
    ''' </summary>
    ''' <remarks>PortBackColor can be serialized.</remarks>
    Public Function ShouldSerializePortBackColor() As Boolean
        Return Not GlobalManager.Color(Enums.Colors.PortBack).Equals( _
                                                GlobalManager.DefaultColor(Enums.Colors.PortBack))
    End Function

    ''' <summary>
    ''' Reset to factory default value of PortBackColor
    ''' </summary>
    Public Sub ResetPortBackColor()
        GlobalManager.Color(Enums.Colors.PortBack) = GlobalManager.DefaultColor(Enums.Colors.PortBack)
    End Sub

#End Region

#Region "Scrollbars event handlers"
    Private Sub HScrollBar1_MouseWheel(sender As Object, e As MouseEventArgs) Handles HScrollBar1.MouseWheel, VScrollBar1.MouseWheel
        ' Wheel input on a scrollbar moves focus to the editor, so later wheel input reaches
        ' the editor rather than the bar. This wheel event itself is not forwarded.
        Editor1.Focus()
    End Sub

    Private Sub HScrollBar1_KeyDown(sender As Object, e As KeyEventArgs) Handles HScrollBar1.KeyDown, VScrollBar1.KeyDown
        ' OnKeyDown raises this control's KeyDown, which GraphEdit_KeyDown also handles. A key
        ' pressed on a scrollbar therefore reaches both the host's KeyDown handlers and
        ' GlobalManager.KeyDown.
        OnKeyDown(e)
    End Sub

    Private Sub HScrollBar1_VisibleChanged(sender As Object, e As EventArgs) Handles HScrollBar1.VisibleChanged
        If (GlobalManager IsNot Nothing) Then
            ' Scrollbar sizes are recomputed from the current ClientSize whenever a bar is
            ' shown or hidden. The Nothing test covers the time before the constructor creates
            ' GlobalManager and after Dispose clears it.
            GlobalManager.AdjustScrollbarsSize(ClientSize)
        End If
    End Sub

    Private Sub VScrollBar1_KeyDown(sender As Object, e As KeyEventArgs) Handles VScrollBar1.KeyDown
        OnKeyDown(e)
    End Sub

    Private Sub VScrollBar1_VisibleChanged(sender As Object, e As EventArgs) Handles VScrollBar1.VisibleChanged
        If (GlobalManager IsNot Nothing) Then
            GlobalManager.AdjustScrollbarsSize(ClientSize)
        End If
    End Sub

#End Region

#Region "Handle Control Container events"
    ''' <summary>
    ''' Key downs in Editor1 go straight to GlobalManager and are not raised again as this
    ''' control's KeyDown. Key presses and key ups from Editor1, by contrast, are re-raised
    ''' below through OnKeyPress and OnKeyUp.
    ''' </summary>
    Private Sub GraphEdit_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown, Editor1.KeyDown
        GlobalManager.KeyDown(Me, e)
    End Sub

    Private Sub GraphEdit_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Editor1.KeyPress
        OnKeyPress(e)
    End Sub

    Private Sub GraphEdit_KeyUp(sender As Object, e As KeyEventArgs) Handles Editor1.KeyUp
        OnKeyUp(e)
    End Sub

    Private Sub GraphEdit_BackColorChanged(sender As Object, e As EventArgs) Handles Me.BackColorChanged
        Editor1.BackColor = BackColor
    End Sub

    ''' <summary>
    ''' Load runs after the constructor, so GlobalManager exists here. The first scrollbar
    ''' placement uses the ClientSize the control has at this point.
    ''' </summary>
    Private Sub GraphEdit_Load(sender As Object, e As EventArgs) Handles Me.Load
        'We set the first scroll bars location about the current
        'editor size.
        GlobalManager.AdjustScrollbarLocation(ClientSize)

        'We set the focus inside the editor to be able to scroll
        'with roll button on the mouse.
        Editor1.Select()
    End Sub

    Private Sub GraphEdit_MouseWheel(sender As Object, e As MouseEventArgs) Handles Me.MouseWheel
        GlobalManager.WheelOn(e)
    End Sub

    Private Sub GraphEdit_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Resize is ignored while GlobalManager is Nothing or reports itself disposed. The
        ' same WindowResize call, with True as its third argument, is made when PageSize
        ' changes.
        If GlobalManager IsNot Nothing AndAlso Not GlobalManager.Disposed Then
            GlobalManager.WindowResize(Me.ClientSize, Me.Size, True)
        End If
    End Sub

#End Region

    Private Sub GlobalManager_CursorChange(sender As Object, e As Braretix.Gpl.Graphics.Edit.Events.CursorChangeEventArgs) Handles m_GlobalManager.CursorChange

        'Specify the links being modified, then specify this has a special cursor.

        If (GlobalManager.LockType And EditorLockType.LockShapeMove) <> 0 Then
            Cursor = Cursors.Default
            Exit Sub
        End If

        If (e.Index And Enums.MouseInShape.ConnectorPart) > 0 Then
            ' ConnectorPart is a flag bit. It is masked off so the cases compare only the
            ' remaining bits. Every case is an exact match, so a value with extra bits set
            ' falls to Case Else and gets SizeAll.
            Select Case e.Index And Not (Enums.MouseInShape.ConnectorPart)

                Case Enums.MouseInShape.InputPort
                    Cursor = Cursors.PanWest

                Case Enums.MouseInShape.OutputPort
                    Cursor = Cursors.PanEast

                Case Enums.MouseInShape.MoveWest, Enums.MouseInShape.MoveEast
                    Cursor = Cursors.SizeWE

                Case Enums.MouseInShape.MoveNorth, Enums.MouseInShape.MoveSouth
                    Cursor = Cursors.SizeNS

                Case Enums.MouseInShape.MoveNorthWest, Enums.MouseInShape.MoveSouthEast
                    Cursor = Cursors.SizeNWSE

                Case Enums.MouseInShape.MoveNorthEast, Enums.MouseInShape.MoveSouthWest
                    Cursor = Cursors.SizeNESW

                ' A link body combined with a moving side gives SizeAll, while the bare link
                ' body further down gives Hand. Because the cases are exact matches, the
                ' combined values have to be listed as whole OR-ed values.
                Case Enums.MouseInShape.HorizontalLinkBody Or Enums.MouseInShape.LinkMovingSideInput, Enums.MouseInShape.HorizontalLinkBody Or Enums.MouseInShape.LinkMovingSideOutput
                    Cursor = Cursors.SizeAll

                Case Enums.MouseInShape.VerticalLinkBody Or Enums.MouseInShape.LinkMovingSideInput, Enums.MouseInShape.VerticalLinkBody Or Enums.MouseInShape.LinkMovingSideOutput
                    Cursor = Cursors.SizeAll

                ' Only a bare link body, with no moving-side bit, shows the hand cursor.
                Case Enums.MouseInShape.VerticalLinkBody, Enums.MouseInShape.HorizontalLinkBody
                    Cursor = Cursors.Hand
                Case Else
                    Cursor = Cursors.SizeAll

            End Select
        ElseIf e.Index = Enums.MouseInShape.LinkMovingSideOutput OrElse e.Index = Enums.MouseInShape.LinkMovingSideInput Then
            Cursor = Cursors.SizeAll
        Else
            'Return cursor to default one.
            Cursor = Cursors.Default
        End If


    End Sub

    Private Sub GlobalManagerPageLoadFinished(sender As Object, e As System.EventArgs) Handles m_GlobalManager.PageLoadFinished
        'Transmit perpetuating the page load event.
        RaiseEvent PageLoaded(Me, e)
    End Sub

    Private Sub GlobalManagerLinkCreating(sender As Object, e As Braretix.Gpl.Graphics.Edit.Events.LinksCreatingEventArgs) Handles m_GlobalManager.LinkCreating
        'Transmit perpetuating the link creating event.
        RaiseEvent LinkCreating(Me, e)
    End Sub

    Private Sub GlobalManagerLinkReconnected(sender As Object, e As Braretix.Gpl.Graphics.Edit.Events.LinkReconnectedEventArgs) Handles m_GlobalManager.LinkReconnected
        'Transmit perpetuating the link reconnected event.
        RaiseEvent LinkReconnected(Me, e)
    End Sub

    Private Sub GlobalManager_MouseDown(sender As Object, e As MouseEventArgs) Handles m_GlobalManager.MouseDown
        ' GlobalManager's mouse events are re-raised as this control's own MouseDown,
        ' MouseMove and MouseUp, with the event arguments exactly as GlobalManager built them.
        OnMouseDown(e)
    End Sub

    Private Sub GlobalManager_MouseMove(sender As Object, e As MouseEventArgs) Handles m_GlobalManager.MouseMove
        OnMouseMove(e)
    End Sub

    Private Sub GlobalManager_MouseUp(sender As Object, e As MouseEventArgs) Handles m_GlobalManager.MouseUp
        OnMouseUp(e)
    End Sub

    Private Sub GlobalManagerObjectsPropertyChanged(sender As Object, e As Braretix.Gpl.Graphics.Edit.Events.ObjectsPropertyChangedEventArgs) Handles m_GlobalManager.ObjectsPropertyChanged

        ' Batches with an empty event list are dropped, so host handlers never receive an
        ' empty ObjectsPropertyChanged.
        If e.EventList.Count > 0 Then
            'Transmit the expected event.
            RaiseEvent ObjectsPropertyChanged(Me, e)
        End If

    End Sub

    Private Sub GlobalManager_PropertyChanged(sender As Object, e As Braretix.Gpl.Model.PropertyChangedEventArgs) Handles m_GlobalManager.PropertyChanged
        'Uniform property.

        RaiseEvent PropertyChanged(Me, e)

        Select Case e.PropertyName
            Case "Percent"
                ' The host's PropertyChanged is raised first, and only then does a zoom change
                ' re-run the window layout. Unlike the Resize handler and the PageSize setter,
                ' this call passes False as the third argument.
                GlobalManager.WindowResize(ClientSize, Size, False)
        End Select
    End Sub

    Private Sub GlobalManagerSelectionLinkChanged(sender As Object, e As Braretix.Gpl.Graphics.Edit.Events.SelectionChangedEventArgs) Handles m_GlobalManager.SelectedLinksChanged
        ' The sender is passed on as GlobalManager gave it; it is not replaced by Me as most
        ' forwarded events here are. Host handlers for this event cannot assume the sender is
        ' this GraphEdit.
        RaiseEvent SelectedLinksChanged(sender, e)
    End Sub

    'Specify selection region changed event.
    Private Sub GlobalManager_SelectionRegionChanged(sender As Object, e As Braretix.Gpl.Graphics.Edit.Events.SelectionRegionChangedEventArgs) Handles m_GlobalManager.SelectedRegionChanged
        RaiseEvent SelectedRegionChanged(Me, e)
    End Sub

    Private Sub GlobalManagerr_SelectedShapesChanged(sender As Object, e As Braretix.Gpl.Graphics.Edit.Events.SelectionChangedEventArgs) Handles m_GlobalManager.SelectedShapesChanged
        ' As for link selection, the sender is the one from GlobalManager, not this control.
        RaiseEvent SelectedShapesChanged(sender, e)
    End Sub

    Private Sub GlobalManager_SelectedMasterChanged(sender As Object, e As Braretix.Gpl.Graphics.Edit.Events.SelectMasterChangedEventArgs) Handles m_GlobalManager.SelectedMasterChanged
        RaiseEvent SelectedMasterChanged(Me, e)
    End Sub

    Private Sub GlobalManager_ShapeCopy(sender As Object, e As Braretix.Gpl.Graphics.Edit.Events.ShapeCopyCollectionEventArgs) Handles m_GlobalManager.ShapeCopy
        RaiseEvent ShapeCopy(Me, e)
    End Sub
#Region "Handling control events"

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles Editor1.Click
        ' A click in the editor is raised as this control's Click through the base method,
        ' with no filtering.
        MyBase.OnClick(e)
    End Sub

    Private Sub PictureBox1_DoubleClick(sender As Object, e As EventArgs) Handles Editor1.DoubleClick
        ' This goes through the overridden OnDoubleClick, so the editor's double clicks pass
        ' the double-click time filter before the host sees them.
        OnDoubleClick(e)
    End Sub

    Private Sub PictureBox1_GotFocus(sender As Object, e As EventArgs) Handles Editor1.GotFocus
        ' The editor getting focus is reported as this control's GotFocus.
        MyBase.OnGotFocus(e)
    End Sub

    Private Sub PictureBox1_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Editor1.MouseClick
        ' This goes through the overridden OnMouseClick, which stores the time used by the
        ' double-click filter.
        OnMouseClick(e)
    End Sub

    Private Sub PictureBox1_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Editor1.MouseDoubleClick
        OnMouseDoubleClick(e)
    End Sub

    Protected Overrides Sub OnDoubleClick(e As System.EventArgs)
        ' A double click is passed on only if it comes within the system double-click time of
        ' the last click stored by OnMouseClick. For example, with a 500 ms setting, a click
        ' at tick 100,000,000 and a double click at tick 103,000,000 are 300 ms apart and
        ' pass. If no click has been stored yet, m_MouseClickTicks is zero, the difference is
        ' huge, and the double click is dropped.
        If DateTime.Now.Ticks - m_MouseClickTicks <= m_MouseDoubleClickTicks Then
            MyBase.OnDoubleClick(e)
        End If
    End Sub

    Protected Overrides Sub OnMouseClick(e As System.Windows.Forms.MouseEventArgs)
        ' This timestamp is the only input to the filter in OnDoubleClick. Without it
        ' m_MouseClickTicks stays zero and every double click is discarded.
        m_MouseClickTicks = DateTime.Now.Ticks
        MyBase.OnMouseClick(e)
    End Sub

    ''' <summary>
    ''' Find whether the window can be fit into the selected window zone.
    ''' </summary>
    ''' <param name="windowRegion">the size to be adjusted.</param><param name="index">The adjust method</param>
    ''' <returns>True if set the new percent value, else false.</returns>
    Public Function FitWindowToWindowRegion(windowRegion As Drawing.Rectangle, index As Enums.ZoomFits) As Boolean
        Return GlobalManager.FitWindowToWindowRegion(windowRegion, index)
    End Function

    ''' <summary>
    ''' Find whether the window can be fit into the selected logical zone.
    ''' </summary>
    ''' <param name="logicRegion"> the logical region to be adjusted.</param><param name="index">The adjust method</param>
    ''' <returns>True if set the new percent value, else false.</returns>
    Public Function FitWindowToLogicRegion(logicRegion As Drawing.Rectangle, index As Enums.ZoomFits) As Boolean
        Return GlobalManager.FitWindowToLogicRegion(logicRegion, index)
    End Function

    Public Sub AutoLinksGenerationForSelectedBlocks()
        GlobalManager.AutoLinksGenerationForSelectedBlocks()
    End Sub

    Private Sub InitializeButtons()
        ' The designer creates these buttons hidden. They become visible only when
        ' GlobalManager reports DeveloppingComponent. Only controls of type Button are
        ' touched, so the scrollbars, Corner and Editor1 keep their visibility.
        If GlobalManager.DeveloppingComponent Then

            For Each [Control] As Control In Controls
                If TypeOf [Control] Is Button Then
                    [Control].Visible = True
                End If
            Next
        End If
    End Sub

    Public Function GetImageFromSelection() As Drawing.Image
        ' Before the page has loaded there is no selection image, and callers get Nothing.
        If Not GlobalManager.PageLoaded Then
            Return Nothing
        End If
        Return GlobalManager.GetImageFromSelection
    End Function

    Public Function IsReadyToDraw() As Boolean
        IsReadyToDraw = GlobalManager.IsReadyToDraw
    End Function

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Overloads Sub SelectShapes(index As Enums.Selects)
        GlobalManager.SelectShapes(index)
    End Sub
#End Region

#Region "Debugger information"
    Public Overloads Sub ShowValue(outputPort As Blocks.IOutputPort, numericValue As Single, formattedValue As String)
        ' Debug values sent before the page has loaded are ignored, not queued for later.
        If Not GlobalManager.PageLoaded Then
            Exit Sub
        End If
        GlobalManager.ShowValue(outputPort, numericValue, formattedValue)
    End Sub

    ''' <summary>
    ''' The screen point is first made relative to this control by PointToClient, and only then
    ''' passed to GlobalManager.WindowToClient. The two steps must stay in this order.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Function ScreenToClient(e As System.Drawing.Point) As System.Drawing.Point
        ' We use this trick to intercept the logical position converted to a window position.  
        Return GlobalManager.WindowToClient(PointToClient(e))
    End Function

    ''' <summary>
    ''' This reverses ScreenToClient: GlobalManager.ClientToWindow runs first, then
    ''' PointToScreen of this control.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Function ClientToScreen(e As System.Drawing.Point) As System.Drawing.Point
        ' We use this trick to intercept the window position converted to a logical position.  
        Return PointToScreen(GlobalManager.ClientToWindow(e))
    End Function

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Overloads Sub ClearValues()
        GlobalManager.ClearValues()
    End Sub

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Overloads Sub ClearValues(list As List(Of Blocks.IOutputPort))
        ' Clearing the values of specific ports does nothing until the page has loaded.
        If Not GlobalManager.PageLoaded Then
            Exit Sub
        End If

        GlobalManager.ClearValues(list)
    End Sub

    Public Overloads Sub EnsureVisible(item As Braretix.Gpl.Model.Shapes.IGraphicalObject)

        ' A request to bring an item into view before the page has loaded is ignored.
        If Not GlobalManager.PageLoaded Then
            Exit Sub
        End If

        GlobalManager.EnsureVisible(item)
    End Sub

    Public Overloads Sub EnsureVisible(items As List(Of Braretix.Gpl.Model.Shapes.IGraphicalObject), alwaysCenter As Boolean)
        GlobalManager.EnsureVisible(items, alwaysCenter)
    End Sub

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Sub BlinkShape(shape As Braretix.Gpl.Model.Shapes.IGraphicalObject)
        ' Blinking is ignored before the page has loaded. Otherwise it is driven by
        ' TimerBlink, whose designer interval is 200 ms.
        If Not GlobalManager.PageLoaded Then
            Exit Sub
        End If
        GlobalManager.BlinkShape(shape, TimerBlink)
    End Sub
#End Region

#Region "New functions to manipulate PortShape"
    ''' <summary>
    ''' Return any port at the location.
    ''' </summary>
    ''' <param name="location">The location in window.</param><returns>Any port instance at location.</returns>
    ''' <remarks>return Nothing when no port at location.</remarks>
    Public Function GetPortAt(location As Drawing.Point) As IPort
        Return GlobalManager.GetPortAt(location)
    End Function

    ''' <summary>
    ''' Returns the Graphed shape from the logical shape.
    ''' </summary>
    ''' <param name="logicalShape">The logical shape for that we whant to retrieve the graph shape.</param>
    ''' <returns>the graph shape</returns>
    Public Function GetShapeFromLogicalShape(logicalShape As Braretix.Gpl.Model.Shapes.Shape) _
        As Braretix.Gpl.Graphics.Shapes.Shape
        Return GlobalManager.GetGraphicShape(logicalShape)
    End Function

    Public Function GetPortFromLogicalPort(logicalPort As Blocks.IPort) As Braretix.Gpl.Graphics.Shapes.Ports.Port
        Return GlobalManager.GetPort(logicalPort)
    End Function

    ''' <summary>
    ''' Print control contents onto specific graphics.
    ''' </summary>
    ''' <param name="g">The target graphics.</param>
    ''' <param name="logicRegion">Area to be drawing. The graphery will reside in the upper left corner of the target graphics.</param>
    ''' <param name="percent">Zoom factor.</param>
    ''' <param name="drawGrid">True to draw the grid, else false.</param>
    ''' <param name="translateLocation">offset to be printing.</param>
    Public Overloads Sub Print(g As System.Drawing.Graphics, logicRegion As System.Drawing.Rectangle, percent As Single, drawGrid As Boolean, translateLocation As System.Drawing.PointF)
        GlobalManager.Print(g, logicRegion, percent, drawGrid, translateLocation)
    End Sub

    Public Overloads Sub Print(document As Drawing.Printing.PrintDocument)
        GlobalManager.Print(document)
    End Sub

    Public Overloads Sub Print(document As Drawing.Printing.PrintDocument, drawingGrid As Boolean)
        GlobalManager.Print(document, drawingGrid)
    End Sub

#End Region

#Region "Various test botton functions "

    Public Overloads Function IsVisible(item As Braretix.Gpl.Model.Shapes.Shape) As Boolean
        Return GlobalManager.IsVisible(item)
    End Function

    Public Overloads Function IsVisible(items As List(Of Braretix.Gpl.Model.Shapes.Shape)) As Boolean
        Return GlobalManager.IsVisible(items)
    End Function

    Public Sub SelfResizeBlocksInCollection(items As List(Of Braretix.Gpl.Graphics.Shapes.Blocks.Block))
        GlobalManager.SelfResize(items)
    End Sub

    Public Sub SelfResizeSelectedBlocks()
        GlobalManager.SelfResize()
    End Sub

    Public Function GetVerticalScrollbarWidth() As Integer
        ' This is the vertical bar's current width; the designer lays it out at 20 pixels.
        Return VScrollBar1.Width
    End Function

    ''' <summary>
    ''' These handlers serve the debug buttons that InitializeButtons shows only in development
    ''' mode.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        GlobalManager.DrawRegion()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        GlobalManager.PrintFields()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' An array with upper bound 0 holds one element, the point (0, 0). Every link is given
        ' that one-point path before the redraw.
        Dim point As Drawing.PointF() = New System.Drawing.PointF(0) {}
        Dim link As Braretix.Gpl.Graphics.Shapes.Ports.Link
        For Each link In GlobalManager.Links
            link.Path = point
        Next
        ' The flag is set before RedrawGraphEditorImage so that the redraw sees it.
        GlobalManager.IsLinkNeedUpdate = True
        GlobalManager.RedrawGraphEditorImage()
    End Sub

    Private Sub PictureBox1_MouseUp(sender As Object, e As MouseEventArgs) Handles Editor1.MouseUp

    End Sub

    Private Sub TimerEnsureVisible_Tick(sender As Object, e As EventArgs) Handles TimerEnsureVisible.Tick
        ' The value is built as text: the seconds since the start of the hour, a dot, then the
        ' milliseconds, and that text is converted to Single. For minute 2, second 3 and
        ' millisecond 450 the text is "123.450", giving 123.45.
        Dim val As Single = CStr((Now.Minute * 60 + Now.Second)) + "." + CStr(Now.Millisecond)
        Dim port As Braretix.Gpl.Graphics.Shapes.Ports.Port
        ' Every output port gets the same value, both as the number and as the displayed text.
        For Each port In GlobalManager.OutputPorts.Values
            ShowValue(port.LogicPort, val, val)
        Next
    End Sub
#End Region

    Private Sub Label1_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub Button4_Click(sender As Object, e As System.EventArgs)

    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        GlobalManager.SelfResize()
    End Sub

    Private Sub Button5_Click(sender As Object, e As System.EventArgs)
    End Sub

    Private Sub Button6_Click(sender As System.Object, e As System.EventArgs) Handles Button8.Click
        ' This sets the same flag and redraws like the Relink button, but it leaves the
        ' existing link paths as they are.
        GlobalManager.IsLinkNeedUpdate = True
        GlobalManager.RedrawGraphEditorImage()
    End Sub

    Private Sub Button4_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

    End Sub

    Private Sub Button5_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        GlobalManager.SelectAllLinks()
    End Sub
End Class
