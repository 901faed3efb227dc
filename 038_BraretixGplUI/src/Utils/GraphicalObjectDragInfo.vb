Imports Braretix.Gpl.Model.Shapes


Namespace Utils

    ''' <summary>
    ''' Defines a drag operation which is managed by a .NET <see cref="DragDropEffects" />
    ''' </summary>
    ''' <remarks>This class is used to drag objects from GPL Plateform to GPL UI (Example: from GPL valueBlock
    ''' to GPL MVCWorksheet.</remarks>
    Public Class GraphicalObjectDragInfo

        ''' <summary>
        ''' The object carried through the drag operation. It is set once by the constructor and
        ''' never changes afterwards.
        ''' </summary>
        Public ReadOnly Property GraphicalObject As IGraphicalObject

        Public Sub New(graphicalObject As IGraphicalObject)
            Me.GraphicalObject = graphicalObject
        End Sub

    End Class

End Namespace
