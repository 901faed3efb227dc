' Keeps two lists of shapes: one that owns shapes and ties them to an editing manager, and one
' that holds selected shapes sorted by position. In ShapeCollection, the Inserted and Removed
' handlers do the manager bookkeeping unless m_IsManual is set. That bookkeeping subscribes or
' unsubscribes the manager's OnPropertyChanged, registers shapes in ShapeChangedBound and disposes
' removed shapes. BringToFront, SendToBack and Replace set the flag so that reordering or swapping
' shapes skips it. ShapeSelectCollection answers each outside insert by taking the new element out
' and reinserting it where Tool.CompareShapesOnLeftTop places it, with m_Manual keeping that
' reinsert from re-entering the handler.
Imports NLog
Imports Braretix.Shared.Collections
Imports Braretix.Gpl.Graphics.Utils

Namespace Shapes

    Public Class ShapeCollection
        Inherits PowerList(Of Shape)

#Region "Properties"
        Protected Property Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Shape)

        ''' <summary>
        ''' While True, the Inserted and Removed handlers leave subscriptions alone and Removed does
        ''' not dispose the shape; each method that sets it clears it at its end.
        ''' </summary>
        Private m_IsManual As Boolean = False
        Private m_Manager As Edit.GlobalManager
        Private m_Name As String

#End Region

        ''' <summary>
        ''' Moves the shape to the end of the list; a shape that is Nothing or not in this list is
        ''' ignored.
        ''' </summary>
        Public Sub BringToFront(ByVal shape As Shape)
            If shape Is Nothing OrElse Not Me.Contains(shape) Then
                Return
            End If

            m_IsManual = True
            Me.MoveItemToIndex(shape, Me.Count - 1)
            If Logger.IsTraceEnabled Then
                Logger.Trace("Shape {0} (Index {1}) is bringed to front.")
            End If
            m_IsManual = False
        End Sub

        ''' <summary>
        ''' Same as BringToFront, but moves the shape to index 0.
        ''' </summary>
        Public Sub SendToBack(ByVal shape As Shape)
            If shape Is Nothing OrElse Not Me.Contains(shape) Then
                Return
            End If

            m_IsManual = True
            Me.MoveItemToIndex(shape, 0)
            If Logger.IsTraceEnabled Then
                Logger.Trace("Shape {0} (Index {1}) is sent to back.")
            End If
            m_IsManual = False
        End Sub

        ''' <summary>
        ''' The Inserted and Removed handlers read m_Manager.Disposed, so manager must be set before
        ''' any shape is added or removed.
        ''' </summary>
        Public Sub New(manager As Edit.GlobalManager, ByVal name As String)
            m_Manager = manager
            m_Name = name
        End Sub

        Private Sub ShapeCollection_Inserted(sender As Object, e As PowerListEventArgs(Of Shape)) Handles MyClass.Inserted

            ' Skipped for manual moves and once the manager is disposed, so moving an existing
            ' shape does not subscribe it a second time.
            If Not m_IsManual AndAlso m_Manager.Disposed = False Then
                ' Manage eventual handles
                m_Manager.ShapeChangedBound.Add(e.Element)
                AddHandler e.Element.PropertyChanged, AddressOf m_Manager.OnPropertyChanged
            End If

            If Logger.IsTraceEnabled Then
                If e.Element IsNot Nothing Then
                    Logger.Trace(" Shape {0} as type {1} was added in the collection {2}.", e.Element.Name, TypeName(e.Element), m_Name)
                Else
                    Logger.Trace(" Nothing  was added in the collection {0}.", m_Name)
                End If
            End If
        End Sub

        Private Sub ShapeCollection_Removed(sender As Object, e As PowerListEventArgs(Of Shape)) Handles MyClass.Removed
            ' An ordinary removal ends the shape's life: its subscription is dropped and it is
            ' disposed, which is why manual moves must bypass this block.
            If Not m_IsManual AndAlso m_Manager.Disposed = False Then
                ' Manage eventual handles
                RemoveHandler e.Element.PropertyChanged, AddressOf m_Manager.OnPropertyChanged
                e.Element.Dispose()
            End If

            If Logger.IsTraceEnabled Then
                If e.Element IsNot Nothing Then
                    Logger.Trace(" Shape {0} as type {1} was removeed in the collection {2}.", e.Element.Name, TypeName(e.Element), m_Name)
                Else
                    Logger.Trace(" Nothing  was removeed in the collection {0}.", m_Name)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Replace a shape on not on another shape.
        ''' it's usefull when you change circle to smiley for exemple.
        ''' </summary>
        Public Sub Replace(shapeOff As Shape, shapeOn As Shape)
            ' With the flag set, the handlers neither dispose shapeOff nor subscribe shapeOn, so
            ' the subscription is moved by hand just below.
            m_IsManual = True

            Dim selectedOff As Boolean = shapeOff.Selected
            RemoveHandler shapeOff.PropertyChanged, AddressOf m_Manager.OnPropertyChanged

            AddHandler shapeOn.PropertyChanged, AddressOf m_Manager.OnPropertyChanged
            ' Inserting at shapeOff's index pushes shapeOff up by one, and removing it leaves
            ' shapeOn where shapeOff was; shapeOff at index 2 becomes shapeOn at index 2.
            Insert(Me.IndexOf(shapeOff), shapeOn)
            Remove(shapeOff)
            shapeOn.Selected = selectedOff

            ' The manager's SelectedShapes must follow the swap, or it would keep pointing at the
            ' replaced shape.
            If selectedOff Then
                ' We have to update selectedShape
                m_Manager.SelectedShapes.Remove(shapeOff)
                m_Manager.SelectedShapes.Add(shapeOn)
            End If

            m_IsManual = False
        End Sub

    End Class

    ''' <summary>
    ''' List of selected shapes, kept in the order that Tool.CompareShapesOnLeftTop gives.
    ''' </summary>
    Public Class ShapeSelectCollection
        Inherits PowerList(Of Shape)

#Region "Properties"
        Protected Property Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Shape)

        ''' <summary>
        ''' Determine Name of ItemClass
        ''' </summary>

        Public Property Name As String


        Private m_Manual As Boolean = False

#End Region

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub


        Private Sub ShapeSelectCollection_Inserted(sender As Object, e As PowerListEventArgs(Of Shape)) Handles MyClass.Inserted
            ' Only outside inserts are repositioned; the reinsert done by InsertToRightPlace runs
            ' with m_Manual set and stops here.
            If Not m_Manual Then
                If Logger.IsTraceEnabled Then
                    If e.Element IsNot Nothing Then
                        Logger.Trace(" Shape {0} (type {1}) was added in the collection {2}.", e.Element.Name, TypeName(e.Element), Me.Name)
                    Else
                        Logger.Trace(" Nothing  was added in the collection {0}.", Me.Name)
                    End If
                End If
                InsertToRightPlace(e.Element)
            End If
        End Sub

        Private Sub ShapeSelectCollection_Removed(sender As Object, e As PowerListEventArgs(Of Shape)) Handles MyClass.Removed
            If Logger.IsTraceEnabled Then
                If e.Element IsNot Nothing Then
                    Logger.Trace(" Shape {0} (type {1}) was removed from the collection {2}.", e.Element.Name, TypeName(e.Element), Me.Name)
                Else
                    Logger.Trace(" Nothing  was removed in the collection {0}.", Me.Name)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Scans from the higher bound down to the lower one and returns the slot just after the
        ''' first item whose comparison with x is not 1. With items compared as 1, 0, 1 at indexes
        ''' 2, 1, 0, the scan stops at index 1 and returns 2.
        ''' </summary>
        Private Function InsertWithSearch(ByVal x As Shape, ByVal startIndex As Integer, ByVal endIndex As Integer) As Long
            Dim i As Long
            Dim SuperiorOrEq As Integer
            For i = Math.Max(startIndex, endIndex) To Math.Min(startIndex, endIndex) Step -1
                SuperiorOrEq = Tool.CompareShapesOnLeftTop(Me.Item(CInt(i)), x)
                If SuperiorOrEq <> 1 Then
                    Return i + 1
                End If
            Next i
            ' Every item in range compared as 1, so x goes at the lower bound.
            Return Math.Min(startIndex, endIndex)
        End Function


        Private Sub InsertToRightPlace(ByVal shape As Shape)
            m_Manual = True

            Dim pos As Integer = 0
            Dim nbr As Integer = Me.Count
            ' With zero or one shape there is nothing to order; the flag is cleared before the
            ' early return.
            If nbr <= 1 Then
                m_Manual = False
                Return
            End If

            ' The shape is removed before searching so it is not compared with itself; the search
            ' then covers indexes 0 to Count-1 of the shortened list.
            If nbr < 5 Then
                Me.Remove(shape)
                pos = CInt(InsertWithSearch(shape, 0, Me.Count - 1))
                Me.Insert(pos, shape)
            Else 'It's a long list, we use a binary search
                Me.Remove(shape)
                pos = CInt(SearchLog(shape))
                Me.Insert(pos, shape)
            End If

            m_Manual = False
        End Sub

        ''' <summary>
        '''  Binary Search for the index place.
        ''' </summary>
        ''' <param name="x"></param>
        ''' <returns>Returns the index of the object to insert.</returns>
        ''' <remarks></remarks>
        Private Function SearchLog(ByVal x As Shape) As Long
            ' Start and End bound the segment still searched, and MidPoint is the item compared
            ' with x on each pass.
            Dim Start As Long = 0
            Dim [End] As Long = Me.Count - 1
            Dim MidPoint As Long = Me.Count \ 2
            Dim SuperiorOrEq As Integer
            ' Loop while list is segmented
            ' We consider that if the gap run below 5, we should make
            ' a greedy search
            While (Start - [End]) >= 5
                SuperiorOrEq = Tool.CompareShapesOnLeftTop(Me.Item(CInt(MidPoint)), x)
                If SuperiorOrEq = -1 Then
                    [End] = MidPoint
                ElseIf SuperiorOrEq = 1 Then
                    Start = MidPoint
                Else
                    ' An item comparing as equal gives its own index as the insert position.
                    Return MidPoint
                End If
                ' Recomputes the midpoint as End minus half the span; Start 0 and End 10 give 5.
                MidPoint = [End] - (([End] - Start) \ 2)
            End While

            ' InsertWithSearch orders its bounds with Max and Min, so End and Start may be passed
            ' in this order.
            Return InsertWithSearch(x, CInt([End]), CInt(Start))
        End Function

    End Class

End Namespace
