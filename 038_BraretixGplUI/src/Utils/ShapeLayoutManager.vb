' Aligns, resizes and evenly spaces the shapes selected in a drawing document. Each batch method
' reads the controller's selection and makes its moves between BeginBatchUpdate and
' FinishBatchUpdate. For every shape whose Bounds actually changed, it records a
' ChangeShapeProperty in one CompositeCommand, which goes to the document only if it is non-empty.
' Alignment and width adjustment use a master shape that is never changed itself: the controller's
' SelectedMasterShape, or else the first selected shape. Spacing sorts the selection by position
' and keeps the outermost edges in place.
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Commands
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Network.Data
Imports Braretix.Shared.Collections
Imports Braretix.Gpl.Model
Imports System.Drawing

Namespace Utils
Public Class ShapeLayoutManager
    Private m_ProjectManager As Braretix.Gpl.UI.Documents.ProjectManager
    Public Property ProjectManager As Braretix.Gpl.UI.Documents.ProjectManager
        Get
            Return m_ProjectManager
        End Get
        Set(value As Braretix.Gpl.UI.Documents.ProjectManager)
            m_ProjectManager = value
        End Set
    End Property
  
    ''' <summary>
    ''' Only Left or Top of shapeToAlign is set, never its size. Right and Bottom line up the far
    ''' edges. For example, a master right edge at 300 and a shape width of 80 give Left 220.
    ''' </summary>
    Public Sub AlignShapeToMaster(ByVal masterShape As IGraphicalObject, ByVal shapeToAlign As IGraphicalObject, ByVal mode As ShapeAlignMode)
        Select Case mode
            Case ShapeAlignMode.Left
                shapeToAlign.Left = masterShape.Left

            Case ShapeAlignMode.Top
                shapeToAlign.Top = masterShape.Top

            Case ShapeAlignMode.Right
                shapeToAlign.Left = masterShape.Bounds.Right - shapeToAlign.Bounds.Width

            Case ShapeAlignMode.Bottom
                shapeToAlign.Top = masterShape.Bounds.Bottom - shapeToAlign.Bounds.Height

            Case ShapeAlignMode.Center
                ' VB's / divides in floating point, and assigning the result to Integer rounds
                ' halves to even. For example, Left 10 and width 45 give 32.5, which becomes 32.
                Dim centerpos As Integer = masterShape.Left + masterShape.Bounds.Width / 2
                shapeToAlign.Left = centerpos - shapeToAlign.Bounds.Width / 2

            Case ShapeAlignMode.Middle
                Dim middlepos As Integer = masterShape.Top + masterShape.Bounds.Height / 2
                shapeToAlign.Top = middlepos - shapeToAlign.Bounds.Height / 2

        End Select
    End Sub

    Public Sub AlignSelectedShapes(ByVal fromDocument As DrawingDocumentController, ByVal mode As ShapeAlignMode)
        Dim selectedShapes() As IGraphicalObject = fromDocument.SelectedShapes
        ' An empty selection does nothing: no batch starts and no command is recorded.
        If selectedShapes.Length = 0 Then Exit Sub

        Dim cmd As New CompositeCommand
        fromDocument.BeginBatchUpdate()
        Dim oldBounds As Rectangle, newBounds As Rectangle
        Dim shape As IGraphicalObject

        Dim masterShape As IGraphicalObject
        If fromDocument.SelectedMasterShape Is Nothing Then
            masterShape = selectedShapes(0)
        Else
            masterShape = fromDocument.SelectedMasterShape
        End If
        For i As Integer = 0 To selectedShapes.Length - 1
            shape = selectedShapes(i)
            ' This is a reference check. Skipping the master keeps it as the fixed reference
            ' point.
            If Not shape Is masterShape Then
                oldBounds = shape.Bounds
                AlignShapeToMaster(masterShape, shape, mode)
                newBounds = shape.Bounds
                ' Bounds are captured before and after the move so the command can restore either
                ' one. Shapes that were already aligned add no entry.
                If newBounds <> oldBounds Then
                    cmd.Commands.Add(New ChangeShapeProperty(New PropertyChangedEventArgs(shape, "Bounds", oldBounds, newBounds)))
                End If
            End If
        Next

        fromDocument.FinishBatchUpdate()
        ' An empty command is not added, so a step that changes nothing does not leave an undo
        ' entry.
        If cmd.Commands.Count > 0 Then
            fromDocument.Document.AddCommand(cmd)
        End If
    End Sub

    Public Sub AdjustShapeWidthToMaster(ByVal masterShape As IGraphicalObject, ByVal shapeToAlign As IGraphicalObject)
        ' Copies only Width. Position is left to the shape's own Width setter.
        shapeToAlign.Width = masterShape.Width
    End Sub

    Public Sub AdjustSelectedShapesWidth(ByVal fromDocument As DrawingDocumentController)
        Dim selectedShapes() As IGraphicalObject = fromDocument.SelectedShapes
        If selectedShapes.Length = 0 Then Exit Sub

        Dim cmd As New CompositeCommand
        fromDocument.BeginBatchUpdate()
        Dim oldBounds As Rectangle, newBounds As Rectangle
        Dim shape As IGraphicalObject

        Dim masterShape As IGraphicalObject
        If fromDocument.SelectedMasterShape Is Nothing Then
            masterShape = selectedShapes(0)
        Else
            masterShape = fromDocument.SelectedMasterShape
        End If
        For i As Integer = 0 To selectedShapes.Length - 1
            shape = selectedShapes(i)
            If Not shape Is masterShape Then
                oldBounds = shape.Bounds
                AdjustShapeWidthToMaster(masterShape, shape)
                newBounds = shape.Bounds
                If newBounds <> oldBounds Then
                    cmd.Commands.Add(New ChangeShapeProperty(New PropertyChangedEventArgs(shape, "Bounds", oldBounds, newBounds)))
                End If
            End If
        Next

        fromDocument.FinishBatchUpdate()
        If cmd.Commands.Count > 0 Then
            fromDocument.Document.AddCommand(cmd)
        End If
    End Sub

    Public Sub MakeHorizontalSpacingEqual(ByVal fromDocument As DrawingDocumentController)
        Dim selectedShapes() As IGraphicalObject = fromDocument.SelectedShapes
        If selectedShapes.Length = 0 Then Exit Sub

        Dim shapeCollection As New GraphicalObjectCollection
        shapeCollection.AddRange(selectedShapes)
        ' The code below treats element 0 as the leftmost shape and the last element as the
        ' rightmost one.
        shapeCollection.SortByHorizontalLocation(True)

        Dim cmd As New CompositeCommand

        Dim first As Integer = shapeCollection(0).Left
        Dim last As Integer = shapeCollection(shapeCollection.Count - 1).Bounds.Right
        Dim totalWidth As Integer = 0
        For Each shape As IGraphicalObject In shapeCollection
            totalWidth += shape.Bounds.Width
        Next
        ' The gap that remains between the fixed outer edges is shared evenly. For example, with
        ' Left 0, a right edge at 200 and widths 40, 40 and 60, the spacing is 30 and the lefts
        ' become 0, 70 and 140. Overlapping shapes give a negative spacing.
        Dim totalSpacing As Integer = last - first - totalWidth
        fromDocument.BeginBatchUpdate()
        ' With a single shape, this is 0/0 and gives NaN. That is harmless, because the only shape
        ' is placed back at its own Left before currentLocation is used again.
        Dim spacing As Double = totalSpacing / (shapeCollection.Count - 1)

        Dim currentLocation As Double = first

        Dim oldBounds As Rectangle, newBounds As Rectangle
        For Each shape As IGraphicalObject In shapeCollection
            oldBounds = shape.Bounds
            shape.Left = currentLocation
            ' currentLocation is a Double, so the fractional spacing carries over from shape to shape.
            currentLocation = currentLocation + (shape.Bounds.Width + spacing)
            newBounds = shape.Bounds
            If newBounds <> oldBounds Then
                cmd.Commands.Add(New ChangeShapeProperty(New PropertyChangedEventArgs(shape, "Bounds", oldBounds, newBounds)))
            End If
        Next

        fromDocument.FinishBatchUpdate()
        If cmd.Commands.Count > 0 Then
            fromDocument.Document.AddCommand(cmd)
        End If
    End Sub

    Public Sub MakeVerticalSpacingEqual(ByVal fromDocument As DrawingDocumentController)
        Dim selectedShapes() As IGraphicalObject = fromDocument.SelectedShapes
        If selectedShapes.Length = 0 Then Exit Sub

        Dim shapeCollection As New GraphicalObjectCollection
        shapeCollection.AddRange(selectedShapes)
        ' This mirrors MakeHorizontalSpacingEqual on the vertical axis, using Top, Bottom and
        ' heights. The topmost and bottommost edges stay fixed.
        shapeCollection.SortByVerticalLocation(True)

        Dim cmd As New CompositeCommand

        Dim first As Integer = shapeCollection(0).Top
        Dim last As Integer = shapeCollection(shapeCollection.Count - 1).Bounds.Bottom
        Dim totalHeight As Integer = 0
        For Each shape As IGraphicalObject In shapeCollection
            totalHeight += shape.Bounds.Height
        Next
        Dim totalSpacing As Integer = last - first - totalHeight
        fromDocument.BeginBatchUpdate()
        Dim spacing As Double = totalSpacing / (shapeCollection.Count - 1)

        Dim currentLocation As Double = first

        Dim oldBounds As Rectangle, newBounds As Rectangle
        For Each shape As IGraphicalObject In shapeCollection
            oldBounds = shape.Bounds
            shape.Top = currentLocation
            ' As in the horizontal case, the Double currentLocation carries fractional spacing
            ' forward instead of rounding it away at each shape.
            currentLocation = currentLocation + (shape.Bounds.Height + spacing)
            newBounds = shape.Bounds
            If newBounds <> oldBounds Then
                cmd.Commands.Add(New ChangeShapeProperty(New PropertyChangedEventArgs(shape, "Bounds", oldBounds, newBounds)))
            End If
        Next

        fromDocument.FinishBatchUpdate()
        If cmd.Commands.Count > 0 Then
            fromDocument.Document.AddCommand(cmd)
        End If
    End Sub
End Class
End Namespace
