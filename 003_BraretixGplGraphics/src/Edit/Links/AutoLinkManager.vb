Imports System.Drawing
Imports System.Windows.Forms
Imports Braretix.Gpl.Graphics.Shapes
Imports Braretix.Gpl.Graphics.Shapes.Blocks
Imports Braretix.Gpl.Graphics.Shapes.Ports

Namespace Edit.Links

    ''' <summary>
    ''' Pairs free ports into link candidates: those of the selected blocks, column by column from
    ''' left to right, and those of the blocks being moved, against the ports they are dropped on.
    ''' </summary>
    Public Class AutoLinkManager

#Region " Attributes "

        Private m_Manager As GlobalManager
        Private m_MouseMoveInputPortCoupling As New List(Of CouplingPortHolder(Of Port))
        Private m_MouseMoveOutputPortCoupling As New List(Of CouplingPortHolder(Of Port))

#End Region

#Region " Properties "

        ''' <summary>
        ''' Pairs whose owner is a free input port of a moving block.
        ''' </summary>
        Public ReadOnly Property MouseMoveInputPortCoupling As List(Of CouplingPortHolder(Of Port))
            Get
                Return m_MouseMoveInputPortCoupling
            End Get
        End Property

        ''' <summary>
        ''' Pairs whose owner is an output port of a moving block.
        ''' </summary>
        Public ReadOnly Property MouseMoveOutputPortCoupling As List(Of CouplingPortHolder(Of Port))
            Get
                Return m_MouseMoveOutputPortCoupling
            End Get
        End Property

#End Region

#Region " Constructor "

        Public Sub New(ByVal manager As GlobalManager)
            m_Manager = manager
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Orders the selected blocks into columns (a block overlapping a column's horizontal span
        ''' joins it) and pairs the free outputs of each column with the free inputs of the next.
        ''' Nothing when fewer than two columns are found.
        ''' </summary>
        Public Function GetCouplingByTopology() As List(Of CouplingPortHolder(Of Port))
            Dim blocks As New List(Of Shape)
            For Each item As Shape In m_Manager.SelectedShapes
                If TypeOf item Is Block Then blocks.Add(item)
            Next
            blocks.Sort(New Comparison(Of Shape)(AddressOf OnSortMembersHorizontal))

            Dim columns As New List(Of ShapeColumn)
            Dim column As ShapeColumn = Nothing
            For Each item As Shape In blocks
                Dim bounds As Rectangle = item.GetBounds()
                If column Is Nothing OrElse bounds.Left > column.Right Then
                    Dim previous As ShapeColumn = column
                    column = New ShapeColumn(columns, Me, bounds)
                    column.Previous = previous
                    If previous IsNot Nothing Then previous.Next = column
                Else
                    column.Bounds = Rectangle.Union(column.Bounds, bounds)
                End If
                column.Items.Add(item)
            Next
            If columns.Count < 2 Then Return Nothing

            columns(0).Sort()
            columns(0).InitializeGroup()
            Return columns(0).GetCoupling()
        End Function

        ''' <summary>
        ''' Pairs each free input and each output of the moving blocks with the port of another
        ''' block found under it at the mouse position.
        ''' </summary>
        Public Sub SelectingLinkCandidates(ByVal e As MouseEventArgs)
            ResetMovingPortCollections()
            If e Is Nothing Then Return

            Dim startPoint As Point = m_Manager.PointManager.WindowToPage(m_Manager.MousePoints(Enums.Points.MouseDown))
            Dim endPoint As Point = m_Manager.PointManager.WindowToPage(e)
            Dim offset As New Size(endPoint.X - startPoint.X, endPoint.Y - startPoint.Y)

            Dim inputs As New List(Of Port)
            Dim outputs As New List(Of Port)
            For Each item As Shape In m_Manager.Shapes
                Dim blk As Block = TryCast(item, Block)
                If blk Is Nothing OrElse m_Manager.SelectedShapes.Contains(item) Then Continue For
                inputs.AddRange(blk.InputPorts)
                outputs.AddRange(blk.OutputPorts)
            Next

            For Each item As Shape In m_Manager.SelectedShapes
                Dim blk As Block = TryCast(item, Block)
                If blk Is Nothing Then Continue For
                For Each port As Port In blk.InputPorts
                    If port.Links.Count = 0 Then AddCandidate(port, offset, outputs, m_MouseMoveInputPortCoupling)
                Next
                For Each port As Port In blk.OutputPorts
                    AddCandidate(port, offset, inputs, m_MouseMoveOutputPortCoupling)
                Next
            Next
        End Sub

        ''' <summary>
        ''' An input taken by a moving output is offered to no other port.
        ''' </summary>
        Private Sub AddCandidate(ByVal port As Port, ByVal offset As Size, ByVal targets As List(Of Port), ByVal couplings As List(Of CouplingPortHolder(Of Port)))
            Dim bounds As Rectangle = port.GetBounds()
            bounds.Offset(offset.Width, offset.Height)
            Dim holder As New CouplingPortHolder(Of Port)(port, bounds)
            If holder.SetTarget(targets) Then
                If Not holder.TargetMultipleLinkable() Then targets.Remove(holder.Target)
                couplings.Add(holder)
            Else
                holder.Owner = Nothing
            End If
        End Sub

        Public Function IsMovingPortSelected() As Boolean
            Return m_MouseMoveInputPortCoupling.Count > 0 OrElse m_MouseMoveOutputPortCoupling.Count > 0
        End Function

        ''' <summary>
        ''' Drops the moving pairs; their ports are enabled again.
        ''' </summary>
        Public Sub ResetMovingPortCollections()
            ResetCollection(m_MouseMoveInputPortCoupling)
            ResetCollection(m_MouseMoveOutputPortCoupling)
        End Sub

        Private Sub ResetCollection(ByVal items As List(Of CouplingPortHolder(Of Port)))
            For Each item As CouplingPortHolder(Of Port) In items
                item.Owner = Nothing
                item.Target = Nothing
            Next
            items.Clear()
        End Sub

        Public Function GetCouplingObject(ByVal owner As Port, ByVal target As Port) As CouplingPortHolder(Of Port)
            Dim result As New CouplingPortHolder(Of Port)(owner, owner.GetBounds())
            result.Target = target
            Return result
        End Function

        ''' <summary>
        ''' Sorts shapes (and ports) from top to bottom.
        ''' </summary>
        Public Function OnSortMembersVertical(ByVal element1 As Shape, ByVal element2 As Shape) As Integer
            Return element1.Location.Y.CompareTo(element2.Location.Y)
        End Function

        Private Function OnSortMembersHorizontal(ByVal element1 As Shape, ByVal element2 As Shape) As Integer
            Return element1.Location.X.CompareTo(element2.Location.X)
        End Function

#End Region

    End Class

End Namespace
