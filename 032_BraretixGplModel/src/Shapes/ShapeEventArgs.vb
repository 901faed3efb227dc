Imports System.ComponentModel

Namespace Shapes
    ''' <summary>
    ''' Provides data for shape related events.
    ''' </summary>
    Public Class ShapeEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Fixed at construction; no setter exists. Nothing is not rejected.
        ''' </summary>
        Private m_Shape As Shape

        ''' <summary>
        ''' Gets the shape of the item concerned by the event.
        ''' </summary>
        Public ReadOnly Property Shape() As Shape
            Get
                Return m_Shape
            End Get
        End Property

        ''' <exclude />
        Public Sub New(ByVal shape As Shape)
            m_Shape = shape
        End Sub
    End Class
End Namespace
