Imports System.ComponentModel

Namespace Shapes
    ''' <summary>
    ''' Provides data for the cancellable events raised before a shape is added to or removed from
    ''' a document.
    ''' </summary>
    Public Class CancelShapeEventArgs
        Inherits CancelEventArgs

        Private m_Shape As Shape
        Private m_Document As IDrawingDocument

        ''' <summary>
        ''' Gets the shape being added or removed.
        ''' </summary>
        Public ReadOnly Property Shape() As Shape
            Get
                Return m_Shape
            End Get
        End Property

        ''' <summary>
        ''' Gets the document (drawing document or composite block) the shape is added to or
        ''' removed from.
        ''' </summary>
        Public ReadOnly Property Document() As IDrawingDocument
            Get
                Return m_Document
            End Get
        End Property

        Public Sub New(ByVal shape As Shape, ByVal document As IDrawingDocument)
            m_Shape = shape
            m_Document = document
        End Sub
    End Class
End Namespace
