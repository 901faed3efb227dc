' Holds the controls, collections and helper managers that a GlobalManager uses to tie a drawing
' document to an editor surface, its scrollbars, corner box and thumbnail, and exposes them as
' properties. Most properties are thin accessors over private m_ fields. Scroll, snap and size
' settings are forwarded to the PointManager, and colors to the ColorManager, so those managers
' must be assigned before these properties are used. Several setters compare first and then
' redraw, raise PropertyChanged or a cancelable PropertyChanging event, or release a deferred
' selection notification, so setting the same value again does nothing.
#Region "Imports"

Imports System.Drawing
Imports System.Windows.Forms
Imports Braretix.Gpl.Graphics.Edit.Actions
Imports Braretix.Gpl.Graphics.Shapes
Imports Braretix.Gpl.Graphics.Shapes.Enums
Imports Braretix.Gpl.Graphics.Shapes.Links
Imports Braretix.Gpl.Graphics.Shapes.Ports
Imports Braretix.Gpl.Model
Imports Braretix.Shared.Collections

#End Region

Namespace Edit
   Partial Public Class GlobalManager
      Implements IDisposable

#Region "Shared"

#Region "Events"

#Region "Property Changed"

      ''' <summary>
      ''' Occurs when a property is changed.
      ''' </summary>
      ''' <param name="sender">The source of the event.</param>
      ''' <param name="e">A <see cref="PropertyChangedEventArgs" /> that contains the event data.</param>
      Public Event ObjectsPropertyChanged As ObjectsPropertyChangedEventHandler

#End Region

#End Region

#End Region

#Region "Class"

#Region "Fields"

      ''' <summary>
      ''' Because these fields are declared WithEvents, any handler in the class bound with a
      ''' Handles clause to one of them is detached from the old object and attached to the new one
      ''' each time the field is reassigned.
      ''' </summary>
      Private WithEvents m_Thumbnail As ThumbnailBox
      Private WithEvents m_GraphEditor As Editor
      Private WithEvents m_HScrollbar As HScrollBar
      Private WithEvents m_VScrollbar As VScrollBar
      Private WithEvents m_Corner As PictureBox
      Private WithEvents m_Document As IDrawingDocument
      Private WithEvents m_SelectedShapes As ShapeSelectCollection
      Private WithEvents m_SelectedLinks As Links.LinkSelectDictionary
      Private WithEvents m_CombinedBlock As Model.Shapes.Blocks.Block
      Private WithEvents m_ImageManager As Images.ImageManager
      Private WithEvents m_PointManager As Formats.PointManager

#End Region

#Region "Properties"

#Region "Public"

      ''' <summary>
      ''' Each manager instance gets the logger registered under the Edit logger name from
      ''' LoggerNameProvider, so all editing code logs under one name.
      ''' </summary>
      Protected Property Logger As NLog.Logger = NLog.LogManager.GetLogger(Utils.LoggerNameProvider.Edit)

      Public ReadOnly Property PaintPort() As Boolean
         Get
            Return m_PaintPort
         End Get
      End Property

      Public Property BackGroundBorderColor() As Color
         Get
            Return m_BackGroundBorderColor
         End Get
         Set(ByVal value As Color)
            m_BackGroundBorderColor = value
         End Set
      End Property

      ''' <summary>
      ''' The value is not kept in this manager but in the m_BackColorStyle member reached through
      ''' Shape, so reading or writing it here acts on that member directly.
      ''' </summary>
      Public Property BackColorStyle() As Model.Shapes.BackColorStyle
         Get
            Return Shape.m_BackColorStyle
         End Get
         Set(ByVal value As Model.Shapes.BackColorStyle)
            Shape.m_BackColorStyle = value
         End Set
      End Property

      Public Property PaintShadow() As Boolean
         Get
            Return m_PaintShadow
         End Get
         Set(ByVal value As Boolean)
            m_PaintShadow = value
         End Set
      End Property

      Public ReadOnly Property AutoLinkManager() As Links.AutoLinkManager
         Get
            Return m_AutoLinkManager
         End Get
      End Property

      Public Property MovingShapeImageOpacity() As Single
         Get
            Return m_MovingShapeImageOpacity
         End Get
         Set(ByVal value As Single)
            m_MovingShapeImageOpacity = value
         End Set
      End Property

      Friend Property AddingShapeToGetImageOnly As Boolean

      Public Property MouseMovingForeImageMode() As Enums.ForeImageMode
         Get
            Return m_MouseMovingForeImageMode
         End Get
         Set(ByVal value As Enums.ForeImageMode)
            m_MouseMovingForeImageMode = value
         End Set
      End Property

      Friend Property BlinkingShape As Shape

      Friend Property BlinkingMasterColor As Boolean

      Friend Property GraphicsInitialized() As Boolean
         Get
            Return m_GraphicsInitialized
         End Get
         Set(ByVal value As Boolean)
            m_GraphicsInitialized = value
         End Set
      End Property

      Public Property ShapeNeighborshipEnabled() As Boolean
         Get
            Return m_ShapeNeighborshipEnabled
         End Get
         Set(ByVal value As Boolean)
            m_ShapeNeighborshipEnabled = value
         End Set
      End Property

      Public Property ThumnailMode() As Boolean
         Get
            Return m_ThumnailMode
         End Get
         Set(ByVal value As Boolean)
            m_ThumnailMode = value
         End Set
      End Property

      ''' <summary>
      ''' Returns the list object itself, so callers that add or remove links change the manager's
      ''' own RelinkItems list.
      ''' </summary>
      Public ReadOnly Property RelinkItems() As List(Of Link)
         Get
            Return m_RelinkItems
         End Get
      End Property

      Public Property PaintMode() As Enums.PaintMode
         Get
            Return m_PaintMode
         End Get
         Set(ByVal value As Enums.PaintMode)
            m_PaintMode = value
         End Set
      End Property

#Region "Page Load"

      Public Event PageLoadFinished As PageLoadFinishedEventHandler

      ''' <summary>
      ''' The setter is Friend, so only code in this assembly can mark a page as loaded. Assigning
      ''' the current value returns at once, and the event fires only on a change to True. For
      ''' example, False to True raises PageLoadFinished once, a second True does nothing, and True
      ''' to False just clears the flag.
      ''' </summary>
      Public Property PageLoaded() As Boolean
         Get
            Return m_PageLoaded
         End Get
         Friend Set(ByVal value As Boolean)
            If m_PageLoaded = value Then Return

            m_PageLoaded = value

            If Not m_PageLoaded Then Return

            RaiseEvent PageLoadFinished(Me, EventArgs.Empty)
         End Set
      End Property

#End Region

      Public Property MouseAction() As Enums.MouseActions
         Get
            Return m_MouseAction
         End Get
         Set(ByVal value As Enums.MouseActions)
            m_MouseAction = value
         End Set
      End Property

      Public Property ThumbnailBox() As ThumbnailBox
         Get
            Return m_ThumbnailBox
         End Get
         Set(ByVal value As ThumbnailBox)
            m_ThumbnailBox = value
         End Set
      End Property

      ''' <summary>
      ''' The whole page is redrawn only when the flag actually changes. The page rectangle starts
      ''' at the origin with PointManager.Page.Size and is converted to window coordinates before
      ''' RedrawGraphEditorImage, so the grid is repainted or erased over the full page and not only
      ''' over the visible area.
      ''' </summary>
      Public Property GridVisible() As Boolean
         Get
            Return m_GridVisible
         End Get
         Set(ByVal value As Boolean)
            If m_GridVisible <> value Then
               m_GridVisible = value
               RedrawGraphEditorImage(ClientRectangleFToWindow(New RectangleF(Point.Empty, PointManager.Page.Size)))
            End If
         End Set
      End Property

      Public ReadOnly Property DeveloppingComponent() As Boolean
         Get
            Return m_DeveloppingComponent
         End Get
      End Property

      Public Property LinkManager() As Links.LinkManager
         Get
            Return m_LinkManager
         End Get
         Private Set(ByVal value As Links.LinkManager)
            m_LinkManager = value
         End Set
      End Property

      Public Property IsMouseDown() As Boolean
         Get
            Return m_IsMouseDown
         End Get
         Private Set(ByVal value As Boolean)
            m_IsMouseDown = value
         End Set
      End Property

      ''' <summary>
      ''' ForcingShowValue is called only on a real change, so displayed values are refreshed once
      ''' per toggle and not on every assignment.
      ''' </summary>
      Public Property PrintRoundValue() As Boolean
         Get
            Return m_PrintRoundValue
         End Get
         Set(ByVal value As Boolean)
            If value <> m_PrintRoundValue Then
               m_PrintRoundValue = value
               ForcingShowValue()
            End If
         End Set
      End Property

      Public Property DisplayFarDebugValues() As Boolean
         Get
            Return m_DisplayFarDebugValues
         End Get
         Set(ByVal value As Boolean)
            m_DisplayFarDebugValues = value
         End Set
      End Property

#End Region

#Region "Friend"

      ''' <summary>
      ''' Anyone inside the assembly can read the rectangle, but only this class can replace it.
      ''' </summary>
      Friend Property WorkingRectangle() As Rectangle
         Get
            Return m_WorkingRectangle
         End Get
         Private Set(ByVal value As Rectangle)
            m_WorkingRectangle = value
         End Set
      End Property

#End Region

      ''' <summary>
      ''' Reads and writes the same m_BlockRounder field as BlockRounder, but assigns it directly,
      ''' without raising PropertyChanging and without a chance to cancel.
      ''' </summary>
      Public Property DefaultBlockRounder() As Integer
         Get
            Return m_BlockRounder
         End Get
         Set(ByVal value As Integer)
            m_BlockRounder = value
         End Set
      End Property

      Public ReadOnly Property Disposed() As Boolean
         Get
            Return m_Disposed
         End Get
      End Property

      Friend ReadOnly Property TouchedInputPort() As InputPort
         Get
            Return m_TouchedInputPort
         End Get
      End Property

      Friend ReadOnly Property TouchedOutputPort() As OutputPort
         Get
            Return m_TouchedOutputPort
         End Get
      End Property

      Friend Property IsInputBased() As Boolean
         Get
            Return m_IsInputBased
         End Get
         Set(ByVal value As Boolean)
            m_IsInputBased = value
         End Set
      End Property

      ''' <summary>
      ''' Forwards to m_PointManager, so it throws NullReferenceException if no PointManager has
      ''' been assigned yet. The small- and large-change ratio properties below follow the same
      ''' rule.
      ''' </summary>
      Public Property ScrollbarSpeed() As Single
         Get
            Return m_PointManager.ScrollbarSpeed
         End Get
         Set(ByVal value As Single)
            m_PointManager.ScrollbarSpeed = value
         End Set
      End Property

      Friend ReadOnly Property DefaultScrollbarSpeed() As Single
         Get
            Return m_PointManager.DefaultScrollbarSpeed
         End Get
      End Property

      Public Property ScrollBarLargeChangeRatio() As Single
         Get
            Return m_PointManager.ScrollBarLargeChangeRatio
         End Get
         Set(ByVal value As Single)
            m_PointManager.ScrollBarLargeChangeRatio = value
         End Set
      End Property

      Public Property Shapes() As ShapeCollection
         Get
            Return m_Shapes
         End Get
         Set(ByVal value As ShapeCollection)
            m_Shapes = value
         End Set
      End Property

      Public Property ScrollBarSmallChangeRatio() As Single
         Get
            Return m_PointManager.ScrollBarSmallChangeRatio
         End Get
         Set(ByVal value As Single)
            m_PointManager.ScrollBarSmallChangeRatio = value
         End Set
      End Property

      ''' <summary>
      ''' Returns the live list rather than a copy, so entries added or removed by callers are seen
      ''' by the manager.
      ''' </summary>
      Friend ReadOnly Property ShapeChangedBound() As List(Of Shape)
         Get
            Return m_ShapeChangedBound
         End Get
      End Property

      Friend Property PrintOn() As Boolean
         Get
            Return m_PrintOn
         End Get
         Set(ByVal value As Boolean)
            m_PrintOn = value
         End Set
      End Property

      ''' <summary>
      ''' The flag is stored as an Integer. VB's CInt(True) is -1 and CInt(False) is 0, and CBool
      ''' maps any nonzero value back to True. The setter compares in that integer form, and only on
      ''' a change does it flag the regions for recomputation and redraw the editor image.
      ''' </summary>
      Public Property IsBasicLinkMode() As Boolean
         Get
            Return CBool(m_IsBasicLinkMode)
         End Get
         Set(ByVal value As Boolean)
            If m_IsBasicLinkMode <> CInt(value) Then
               m_IsBasicLinkMode = CInt(value)
               m_IsRegionNeedUpdate = True
               RedrawGraphEditorImage()
            End If
         End Set
      End Property

      Friend Property IsRegionNeedUpdate() As Boolean
         Get
            Return m_IsRegionNeedUpdate
         End Get
         Set(ByVal value As Boolean)
            m_IsRegionNeedUpdate = value
         End Set
      End Property

      Friend Property IsLinkNeedUpdate() As Boolean
         Get
            Return m_IsLinkNeedUpdate
         End Get
         Set(ByVal value As Boolean)
            m_IsLinkNeedUpdate = value
         End Set
      End Property

      Public Property LockType() As EditorLockType
         Get
            Return m_LockType
         End Get
         Set(ByVal value As EditorLockType)
            m_LockType = value
         End Set
      End Property

      Friend Property IsReadOnly() As Boolean
         Get
            Return m_IsReadOnly
         End Get
         Set(ByVal value As Boolean)
            m_IsReadOnly = value
         End Set
      End Property

      Friend ReadOnly Property InputPorts() As InputPortDictionary
         Get
            Return m_InputPorts
         End Get
      End Property

      Friend ReadOnly Property OutputPorts() As OutputPortDictionary
         Get
            Return m_OutputPorts
         End Get
      End Property

      Friend ReadOnly Property Index() As Integer
         Get
            Return m_Index
         End Get
      End Property

      ''' <summary>
      ''' Setting IsManual to False releases a selection notification that was held back while it
      ''' was True. If m_IsSelectionChanged is set at that moment, the flag is cleared and one
      ''' SelectedShapesChanged event is raised with the current selected count. For example, three
      ''' selection changes made in manual mode end in a single event reporting the final count. The
      ''' non-short-circuit And still evaluates both operands, which is harmless here because both
      ''' are plain fields.
      ''' </summary>
      Private Property IsManual() As Boolean
         Get
            Return m_IsManual
         End Get
         Set(ByVal value As Boolean)
            m_IsManual = value
            If Not m_IsManual And m_IsSelectionChanged Then
               m_IsSelectionChanged = False
               RaiseEvent SelectedShapesChanged(Me, New Events.SelectionChangedEventArgs(True, True, m_SelectedShapes.Count))
            End If
         End Set
      End Property

      Public ReadOnly Property MousePoints() As Formats.MousePoints
         Get
            Return m_MousePoints
         End Get
      End Property

      Public Property ColorManager() As Colors.ColorManager
         Get
            Return m_ColorManager
         End Get
         Protected Set(ByVal value As Colors.ColorManager)
            m_ColorManager = value
         End Set
      End Property

      Public Property ImageManager() As Images.ImageManager
         Get
            Return m_ImageManager
         End Get
         Protected Set(ByVal value As Images.ImageManager)
            m_ImageManager = value
         End Set
      End Property

      Public Property FormatManager() As Formats.FormatManager
         Get
            Return m_FormatManager
         End Get
         Protected Set(ByVal value As Formats.FormatManager)
            m_FormatManager = value
         End Set
      End Property

      Public Property PointManager() As Formats.PointManager
         Get
            Return m_PointManager
         End Get
         Protected Set(ByVal value As Formats.PointManager)
            m_PointManager = value
         End Set
      End Property

      Public Property RegionManager() As Links.Regions.RegionManager
         Get
            Return m_RegionManager
         End Get
         Protected Set(ByVal value As Links.Regions.RegionManager)
            m_RegionManager = value
         End Set
      End Property

      Public Property IsSnapOn() As Boolean
         Get
            Return m_PointManager.IsSnapOn
         End Get
         Set(ByVal value As Boolean)
            m_PointManager.IsSnapOn = value
         End Set
      End Property

      ''' <summary>
      ''' As the Default property, it lets callers write manager(Enums.Colors.X) instead of
      ''' manager.Color(Enums.Colors.X). Both reads and writes go to ColorManager.Color.
      ''' </summary>
      Default Public Property Color(ByVal index As Enums.Colors) As Color
         Get
            Return m_ColorManager.Color(index)
         End Get
         Set(ByVal value As Color)
            m_ColorManager.Color(index) = value
         End Set
      End Property

      ''' <summary>
      ''' Reads through ColorManager's own default indexer rather than its Color member, and has no
      ''' setter.
      ''' </summary>
      Public ReadOnly Property DefaultColor(ByVal index As Enums.Colors) As Color
         Get
            Return m_ColorManager(index)
         End Get
      End Property

      ''' <summary>
      ''' The PointManager is written, and PropertyChanged raised, only when the new Size differs
      ''' from the stored one. The property name in the event arguments is the enum member's name
      ''' from index.ToString(), so listeners tell sizes apart by that name.
      ''' </summary>
      Public Property Size(ByVal index As Enums.Sizes) As Size
         Get
            Return m_PointManager.Size(index)
         End Get
         Set(ByVal value As Size)
            If m_PointManager.Size(index) <> value Then
               m_PointManager.Size(index) = value
               RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Me, index.ToString()))
            End If
         End Set
      End Property

      Public ReadOnly Property DefaultSize(ByVal index As Enums.Sizes) As Size
         Get
            Return m_PointManager.DefaultSize(index)
         End Get
      End Property

      ''' <summary>
      ''' Returns the single held m_MouseEventHolder object, so every reader gets the same instance.
      ''' </summary>
      Public ReadOnly Property MouseRegionEventArgs() As Mouse.MouseRegionEventArgs
         Get
            Return m_MouseEventHolder
         End Get
      End Property

      ''' <summary>
      ''' The getter returns the stored field, but the setter delegates all work to
      ''' SetPercentProperty, so any checking or redrawing for a new percent happens there and not
      ''' here.
      ''' </summary>
      Public Property Percent() As Single
         Get
            Return m_Percent
         End Get
         Set(ByVal value As Single)
            SetPercentProperty(value)
         End Set
      End Property

      Public Property GraphicEditor() As Editor
         Get
            Return m_GraphEditor
         End Get
         Set(ByVal value As Editor)
            m_GraphEditor = value
         End Set
      End Property

      ''' <summary>
      ''' The box is stored here and also pushed into the ImageManager, which must already be
      ''' assigned or the setter throws. This property uses m_Thumbnail, a different field from the
      ''' m_ThumbnailBox behind the ThumbnailBox property, and setting one does not change the
      ''' other.
      ''' </summary>
      Public Property Thumbnail() As ThumbnailBox
         Get
            Return m_Thumbnail
         End Get
         Set(ByVal value As ThumbnailBox)
            m_Thumbnail = value
            m_ImageManager.Thumbnail = value
         End Set
      End Property

      Public ReadOnly Property Corner() As PictureBox
         Get
            Return m_Corner
         End Get
      End Property

      Public ReadOnly Property HScrollbar1() As HScrollBar
         Get
            Return m_HScrollbar
         End Get
      End Property

      Public ReadOnly Property VScrollbar1() As VScrollBar
         Get
            Return m_VScrollbar
         End Get
      End Property

      ''' <summary>
      ''' Returns the constant 8 for every instance, because it is Shared and has no backing field.
      ''' </summary>
      Public Shared ReadOnly Property MinDistance() As Integer
         Get
            Return 8
         End Get
      End Property

      ''' <summary>
      ''' Besides storing the font, it makes it the FormatManager's Prototype font, so FormatManager
      ''' must be assigned first.
      ''' </summary>
      Public Property Font() As Font
         Get
            Return m_Font
         End Get
         Set(ByVal value As Font)
            m_Font = value
            m_FormatManager.Font(Enums.Fonts.Prototype) = value
         End Set
      End Property

      ''' <summary>
      ''' A change first raises a cancelable PropertyChanging event carrying the new value, the old
      ''' value and the name "BlockRounder". The field is updated only if no listener sets Cancel.
      ''' For example, going from 4 to 6 with a cancelling listener leaves it at 4. Assigning the
      ''' current value raises nothing.
      ''' </summary>
      Public Property BlockRounder() As Integer
         Get
            Return m_BlockRounder
         End Get
         Set(ByVal value As Integer)
            If m_BlockRounder <> value Then
               Dim args As New Events.PropertyChangingEventArgs(value, m_BlockRounder, "BlockRounder")
               RaiseEvent PropertyChanging(Me, args)
               If Not args.Cancel Then
                  m_BlockRounder = value
               End If
            End If
         End Set
      End Property

      Friend ReadOnly Property Fields() As Links.Fields
         Get
            Return m_Fields
         End Get
      End Property

      ''' <summary>
      ''' The setter never assigns m_SelectedShape itself. All selection changes go through
      ''' ChangeSelectedMasterShape, so reading back the value returns whatever that method left in
      ''' the field.
      ''' </summary>
      Public Property SelectedShape() As Shape
         Get
            Return m_SelectedShape
         End Get
         Set(ByVal value As Shape)
            ChangeSelectedMasterShape(value)
         End Set
      End Property

      Public Property SelectedShapes() As ShapeSelectCollection
         Get
            Return m_SelectedShapes
         End Get
         Protected Set(ByVal value As ShapeSelectCollection)
            m_SelectedShapes = value
         End Set
      End Property

      ''' <summary>
      ''' Documents are compared by reference with IsNot, so reassigning the same instance does
      ''' nothing. On a change, a cancelable PropertyChanging is raised first. If it is not
      ''' cancelled, Load receives the new document and the editor image is then redrawn in full.
      ''' The setter does not write m_Document itself.
      ''' </summary>
      Public Property Document() As IDrawingDocument
         Get
            Return m_Document
         End Get
         Set(ByVal value As IDrawingDocument)
            If m_Document IsNot value Then
               Dim args As New Events.PropertyChangingEventArgs(value, m_Document, "Document")
               RaiseEvent PropertyChanging(Me, args)
               If Not args.Cancel Then
                  Load(value)
                  RedrawGraphEditorImage()
               End If
            End If
         End Set
      End Property

      Public Property Links() As Links.LinkDictionary
         Get
            Return m_Links
         End Get
         Protected Set(ByVal value As Links.LinkDictionary)
            m_Links = value
         End Set
      End Property

      Friend ReadOnly Property Regions() As Links.Regions.RegionCollection
         Get
            Return m_Regions
         End Get
      End Property

      Public Property SelectedLinks() As Links.LinkSelectDictionary
         Get
            Return m_SelectedLinks
         End Get
         Protected Set(ByVal value As Links.LinkSelectDictionary)
            m_SelectedLinks = value
         End Set
      End Property

      ''' <summary>
      ''' True only for two or more selected shapes. An empty selection or a single shape both
      ''' return False. The selection collection must exist, or this throws.
      ''' </summary>
      Friend ReadOnly Property IsMultipleShapeSelected() As Boolean
         Get
            Return m_SelectedShapes.Count > 1
         End Get
      End Property

      Public Property RoundValuePrecision() As Integer
         Get
            Return m_RoundValuePrecision
         End Get
         Set(ByVal value As Integer)
            m_RoundValuePrecision = value
         End Set
      End Property

#End Region

#End Region
   End Class
End Namespace
