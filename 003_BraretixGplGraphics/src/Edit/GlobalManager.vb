' Declares the events and the instance state of a partial editor manager class that implements
' IDisposable, plus a few public constants and shared fields. Each event is a hook that
' subscribers can attach handlers to. Every non-constant field starts at its type's default value
' except m_Percent, m_MouseEventHolder and SystemPDI, which have initializers. Instance and
' m_Count are Shared, so each holds one value for every GlobalManager object in the process.
Imports System.Drawing
Imports System.Windows.Forms
Imports Braretix.Gpl.Graphics.Edit.Enums
Imports Braretix.Gpl.Graphics.Edit.Formats
Imports Braretix.Gpl.Graphics.Edit.Mouse
Imports Braretix.Gpl.Graphics.Shapes
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Graphics.Edit.Links
Imports Braretix.Gpl.Graphics.Edit.Links.Regions
Imports RALNEZO.Gpl.Resources
Imports Braretix.Gpl.Graphics.Edit.Images
Imports Braretix.Gpl.Graphics.Edit.Colors
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Graphics.Shapes.Ports
Imports InputPort = Braretix.Gpl.Graphics.Shapes.Ports.InputPort
Imports Link = Braretix.Gpl.Graphics.Shapes.Ports.Link
Imports OutputPort = Braretix.Gpl.Graphics.Shapes.Ports.OutputPort

Namespace Edit
    Partial Public Class GlobalManager
        Implements IDisposable

#Region " Events "
        Public Event PropertyChanged As PropertyChangedEventHandler
        Public Event PropertyChanging As PropertyChangingEventHandler
        ''' <summary>
        ''' CursorChange and KeyBoardChanged are Friend, so only code in this assembly can subscribe
        ''' to them; the other events are Public and any consumer can handle them.
        ''' </summary>
        Friend Event CursorChange As CursorChangeEventHandler
        Friend Event KeyBoardChanged As KeyBoardChangedEventHandler
        Public Event ShapeCopy As ShapeCopyEventHandler
        Public Event SelectedShapesChanged As SelectedShapesChangedEventHandler
        Public Event SelectedLinksChanged As SelectedLinksChangedEventHandler
        Public Event SelectedRegionChanged As SelectedRegionChangedEventHandler
        Public Event SelectedMasterChanged As SelectedMasterChangedEventHandler
        Public Event MouseDown As MouseDownEventHandler
        Public Event MouseMove As MouseMoveEventHandler
        Public Event MouseUp As MouseUpEventHandler
        Public Event ImageRedrawn As ImageRedrawnEventHandler
        Public Event LinkCreating As LinkCreatingEventHandler
        Public Event LinkReconnected As LinkReconnectedEventHandler

#End Region
#Region "Class Variables"

        Private m_IsMouseDown As Boolean
        ''' <summary>
        ''' The values of Public Const members are copied into calling assemblies at compile time,
        ''' so after changing this or the constants below, those callers must be rebuilt to see the
        ''' new value.
        ''' </summary>
        Public Const DefaultBlockRounderNumber As Int32 = 9
        Private Const MinDistanceBlock As Int32 = 8
        Public Const DefaultBasicLinkMode As Boolean = True
        Public Const LineRectangleSize As Integer = 3
        Private m_MovingShapeImageOpacity As Single

        ''' <summary>
        ''' This field has no initializer, and neither do the other collection, dictionary and list
        ''' fields below, so each stays Nothing until it is assigned and must not be read before
        ''' then.
        ''' </summary>
        Private m_Shapes As ShapeCollection

        Private m_Links As LinkDictionary

        Private m_LinkManager As LinkManager

        Private m_KeyDownHandler As KeyEventHandler

        Private m_KeyUpHandler As KeyEventHandler

        ''' <summary>
        ''' Starts at 1 rather than the Single default of 0.
        ''' </summary>
        Private m_Percent As Single = 1

        Private m_IsMouseMoveSelectedOn As Boolean 'True if the mouse move action is down

        Private m_Font As Font

        Private m_IsMouseMoveOn As Boolean

        ''' <summary>
        ''' Built with MouseInShape.OutSide and no shape, so this holder is already an object right
        ''' after construction instead of Nothing.
        ''' </summary>
        Private m_MouseEventHolder As New MouseRegionEventArgs(MouseInShape.OutSide, Nothing)
        Private m_MouseAction As MouseActions
        Private m_BlockRounder As Int32

        Private m_SelectedShape As Shape
        Private m_ShapeTouched As Shape
        Private m_LinkTouched As Link

        Private m_ShapeTouchedSelected As Boolean
        Private m_LinkTouchedSelected As Boolean

        Private m_Updating As Boolean
        Private m_IsManual As Boolean

        Private m_ShowLinkValue As Boolean

        Private m_ColorManager As ColorManager

        Private m_FormatManager As FormatManager

        Private m_RegionManager As RegionManager
        Private m_MousePoints As MousePoints
        Private m_IsSelectionChanged As Boolean

        Private m_Switch As Boolean

        ''' <summary>
        ''' Shared and Protected, so one counter serves every instance and derived classes can also
        ''' read and change it.
        ''' </summary>
        Protected Shared m_Count As Integer

        Private m_Index As Integer

        Private m_InputPorts As InputPortDictionary
        Private m_OutputPorts As OutputPortDictionary
        Private m_IsReadOnly As Boolean
        Private m_LockType As EditorLockType
        Private m_Regions As RegionCollection
        Private m_IsRegionNeedUpdate As Boolean
        Private m_IsLinkNeedUpdate As Boolean
        Private m_IsBasicLinkMode As Integer
        Private m_Fields As Fields
        Private m_PrintOn As Boolean
        ''' <summary>
        ''' These lists start as Nothing, like the other lists declared below them.
        ''' </summary>
        Private m_ShapeChangedBound As List(Of Shape)
        Private m_IsInputBased As Boolean
        Private m_TouchedInputPort As InputPort
        Private m_TouchedOutputPort As OutputPort
        Private m_Disposed As Boolean
        Private m_Variable As Integer
        Private m_TouchedPortBounds As Rectangle
        Private m_WorkingRectangle As Rectangle
        Private m_PrintDocument As PrintDocument
        Private m_DisplayFarDebugValues As Boolean
        Private m_PrintRoundValue As Boolean
        Private m_RoundValuePrecision As Integer
        Private m_MouseDownRegion As MouseActions
        Private m_MouseTouchedLinks As List(Of Link)
        Private m_DeveloppingComponent As Boolean
        Private m_MouseMove As MouseEventArgs
        Private m_BackGroundBorderColor As Color
        Private m_ThumbnailBox As ThumbnailBox
        Private m_GridVisible As Boolean
        Protected m_PageLoaded As Boolean
        Private m_PaintMode As PaintMode
        Private m_UpdatingOrderShapes As List(Of Shape)
        Private m_InvalideCount As Integer
        Private m_RelinkItems As List(Of Link)
        Private m_ThumnailMode As Boolean
        Private m_ShapeNeighborshipEnabled As Boolean
        Private m_GraphicsInitialized As Boolean
        Private m_MouseMovingForeImageMode As ForeImageMode

        ''' <summary>
        ''' A single Public Shared slot for all instances, so whichever code assigns it last decides
        ''' what it holds; it is Nothing until it is first assigned.
        ''' </summary>
        Public Shared Instance As GlobalManager
        Private m_AutoLinkManager As AutoLinkManager
        ''' <summary>
        ''' Friend Shared, so one value is shared by all instances and is visible only within this
        ''' assembly; it starts at PointF.Empty, which is (0, 0).
        ''' </summary>
        Friend Shared SystemPDI As PointF = PointF.Empty
        Private m_PaintShadow As Boolean
        Private m_PaintPort As Boolean

#End Region

    End Class

End Namespace
