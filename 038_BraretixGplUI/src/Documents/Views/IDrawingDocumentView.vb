' Extends the document view for graphical drawings: page size and screen bounds, locking, debug
' value display, selection and port queries, coordinate conversion, scrolling objects into view,
' zooming, image export, thumbnail and gridline toggles, and linking ports to blocks.
Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Commands
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Graphics

Namespace Documents.Views
Public Interface IDrawingDocumentView : Inherits IDocumentView
    Property PageSize As Size
    ReadOnly Property ScreenBounds As Rectangle
    Property Locked As Boolean
    Property DisabledCodeIndicatorVisible As Boolean
    ReadOnly Property LastCursorPositionBeforeRightClick As Point
    Sub DrawToBitmap(ByVal bitmap As Bitmap, ByVal targetBounds As Rectangle)
    Sub Lock()
    Sub Unlock()
    Function GetSelectedLinks() As List(Of Link)
    Sub ClearDebugValues()
    Sub RoundDebugValues(ByVal roundOn As Boolean)
    Sub SelectAll()
    Function PointToClient(ByVal point As Point) As Point
    Sub EnsureGraphicalObjectVisible(ByVal obj As IGraphicalObject, ByVal blink As Boolean)
    Sub EnsureGraphicalObjectsVisible(ByVal items As List(Of IGraphicalObject), ByVal alwaysCenter As Boolean)
    Function GetPortUnderMouse() As IPort
    ''' <summary>
    ''' A CompositeCommand is passed in so the link work can join a command that the caller is
    ''' already building.
    ''' </summary>
    Sub LinkPortToBlock(ByVal port As IPort, ByVal newBlock As Block, ByVal compositeCommand As CompositeCommand)
    ''' <summary>
    ''' fitType is a WindowFitType flag set: Width 1, Height 2, Both 3 (their Or), and CenterScreen
    ''' 4, which can be combined with the others.
    ''' </summary>
    Sub ZoomToRectangle(ByVal rect As Rectangle, ByVal fitType As WindowFitType)
    Function GetImageFromSelection() As Image
    Function GetGraphicalObjectScreenBounds(ByVal obj As Object) As Rectangle
    Sub SetThumbnailVisible(ByVal visible As Boolean)
    Sub SetGrilinesVisible(ByVal visible As Boolean)
    Sub AutoLinkSelectedBlocks()
End Interface
End Namespace
